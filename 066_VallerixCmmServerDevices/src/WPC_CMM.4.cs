namespace Vallerix.Cmm.Server.Devices
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Vallerix.Cmm.Driver;
    using Vallerix.Cmm.Driver.Interface;
    using Vallerix.Cmm.Driver.Interface.v400;
    using Vallerix.Diagnostics;
    using Vallerix.Cmm.Server.Devices.Interface;

    public partial class WPC_CMM : IWPC_CMM
    {
        /// <summary>
        /// Each event stays null until a component subscribes a handler. The names and delegate
        /// types are part of the IWPC_CMM contract, so changing either breaks implementers of that
        /// interface.
        /// </summary>
        public event d_Cmc_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection;
        public event d_Cmc_Probe_GetActualDeflection o_Probe_GetActualDeflection;
        public event d_Cmc_Probe_GetMaximumDeflection o_Probe_GetMaximumDeflection;
        /// <summary>
        /// For Func-typed events with several subscribers, invoking the event returns only the last
        /// handler's tResponse. The results from earlier handlers are discarded.
        /// </summary>
        public event Func<double, tResponse> o_Probe_SetDesiredDeflection;
        public event Func<tDeflection, tResponse> o_Probe_SetMaximumDeflection;
        public event Func<double, tResponse> o_Probe_SetMinimumDeflectionForMeas;
        public event Func<tMatrix, tResponse> o_Probe_SetCalibrationMatrix;
        public event d_Cmc_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix;
        public event Func<bool, tResponse> o_Probe_SetZeroDeflectionProbePointsEnabled;
        public event d_Cmc_Probe_GetZeroDeflectionOffset o_Probe_GetZeroDeflectionOffset;
        public event d_Cmc_Controller_Send o_Controller_Send;
        public event d_Cmc_SetMoves o_SetMoves;
        public event Func<bool, tResponse> o_SetMovesBufferLocked;
        public event Func<bool, tResponse> o_SetEndOfSequence;
        public event d_Cmc_GetProbePoints o_GetProbePoints;
        public event d_Cmc_OpticalGetProbePoints o_OpticalGetProbePoints;
        public event d_Cmc_OpticalGetStatus o_OpticalGetStatus;
        /// <summary>
        /// These take no arguments, so a handler can only report its outcome through the returned
        /// tResponse.
        /// </summary>
        public event Func<tResponse> o_OpticalClearBuffer;
        public event Func<tResponse> o_OpticalStartDataAcquisition;
    }

}
