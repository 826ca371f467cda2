namespace Meltazo.Calibration.Messaging { class X1{} }
namespace Meltazo.Calibration.Data { class X2{} }
namespace Meltazo.Calibration.Compensation { public abstract class EnvironmentalSensor {public virtual void UpdateSensor(Meltazo.Calibration.Command c){} public virtual void MakeSensorUnavailable(){} } }
namespace Meltazo.Calibration.XLLaserSystem.Laser { public class LambdaReading {} public class XLChannelStatistics {} }
namespace Meltazo.Calibration.Instrumentation { public class EwmaDecorator : Meltazo.IO.ChannelDecorators.ChannelDecorator { public EwmaDecorator():base(null){} } public class InstrumentReading {public virtual bool IsRestartRequired=>false;public virtual bool IsResetPositionRequired=>false;public virtual bool IsClearErrorRequired=>false;} }
