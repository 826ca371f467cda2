/*
 * Offline connection settings: an integer controller type, 4 by default, and an option value that
 * ToString does not use.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.OffLine
{
  public class OffLine : Property
  {
    private int controller_type = 4;
    /// <summary>
    /// Controller_Opt has no initializer and starts at 0.
    /// </summary>
    private int controller_opt;
    public OffLine()
    {

    }

    public int Controller_Type {
      get { return controller_type; }
      set { controller_type = value; }
    }

    public int Controller_Opt {
      get { return controller_opt; }
      set { controller_opt = value; }
    }

    public override string ToString()
    {			    
      string s = "OffLine: ";
        		
      // Types 0 to 6 append R followed by the same digit, so the default 4 gives "OffLine: R4".
      // Any other value, including negatives, appends "Unknow".
      switch (controller_type) {
        		
        case 0:
          s += "R0";
          break;
					
        case 1:
          s += "R1";
          break;

        case 2:
          s += "R2";
          break;
					
        case 3:
          s += "R3";
          break;

        case 4:
          s += "R4";
          break;

        case 5:
          s += "R5";
          break;

        case 6:
          s += "R6";
          break;

        default:
          s += "Unknow";
          break;
      }

      return s;
    }	    		
  }
}
