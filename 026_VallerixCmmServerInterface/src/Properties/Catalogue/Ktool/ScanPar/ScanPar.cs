/*
 * Bundles a Speed and an Accel parameter, both created with the object and exposed through getters
 * without setters.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar
{
  public class ScanPar : Property
  {
    private Speed.Speed _speed = new Speed.Speed();
    private Accel.Accel _accel = new Accel.Accel();

    public ScanPar()
    {
    }

    public Speed.Speed Speed
    {
      get { return _speed; }
    }

    public Accel.Accel Accel
    {
      get { return _accel; }
    }
  }
}
