/*
 * Indexable automatic head axes form a chain: IKheadA has axis A and a settable Step, IKheadAB
 * adds B, and IKheadABC adds C.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable
{
    #region interface IKheadA

    public interface IKheadA
    {
        Khead.A A { get; }
        double Step { get;set; }
    }

    #endregion

    #region IKheadAB

    public interface IKheadAB : IKheadA
    {
        B B { get; }
    }

    #endregion

    #region IKheadABC

    public interface IKheadABC : IKheadAB
    {
        C C { get; }
    }

    #endregion
}
