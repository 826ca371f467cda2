/*
 * Response kind names with implicit values: Null is 0, Ack 1, Complete 2, and the rest follow in
 * order up to Error. Inserting a member mid-list shifts the number of every member after it.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum responseNameType
	{
		Null,
		Ack,
		Complete,
		DataAlign,
		DataCenterPart,
		DataChangeToolE,
		DataEnumProp,
		DataGetChangeToolAction,
		DataGetCoordSystem,
		DataGetCsyTransformation,
		DataGetDMEVersion,
		DataGetErrStatusE,
		DataGetMachineClass,
		DataGetProp,
		DataGoToE,
		DataIsAlignable,
		DataIsHomed,
		DataIsUserEnabled,
		DataKeyPressE,
		DataOnMoveReportE,
		DataPtMeasOrGet,
		DataPtMeasE,
		DataScan,
		DataSetPropE,
		DataString,
		DataTiltCenterPart,
		DataTiltPart,
		DataTool,
		DataGetRawDataFile,
		DataCsyTransform,
		DataCalibrate,
		DataQualify,
		DataGetErrStatus,
		DataError,
		DataControllerSendQuery,
		Error
	}
}
