/*
 * Declares argItemType, an enum of eight argument item kinds.
 */
namespace Vallerix.Cmm.Server.Ipp

{
   /// <summary>
   /// Values take default integers zero through seven in listed order.
   /// </summary>
   public enum argItemType {ARGCOMMA, ARGDOT, ARGDOUBLE, ARGETAG, ARGKEYWORD, ARGPARENOPN, ARGPARENCLS, ARGSTRING};

}
