namespace Meltazo.Utility { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Persistence.DataMappers { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Persistence.DataMappers.Model { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Persistence.Gateways { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Persistence.Readers { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Model.MachineData { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Model.Data { class TmpZ {} }
namespace Meltazo.Calibration.Valrevia.Bidirectional.Models { class TmpZ {} }
