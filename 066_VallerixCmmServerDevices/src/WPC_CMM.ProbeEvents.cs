/*
 * Exposes WPC_CMM's probe, move-buffer and optical acquisition events through custom add and
 * remove accessors. Each accessor adds or removes the handler on a cmc-prefixed delegate field of
 * the class. Code in the class raises an event by invoking that field, so a subscriber is called
 * only for raises that happen after it has subscribed. No accessor checks or filters the handler
 * it receives.
 */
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
        public event d_Cmc_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection { add { cmcProbeGetDesiredDeflection += value; } remove { cmcProbeGetDesiredDeflection -= value; } }
        /// <summary>
        /// Delegate += appends to the invocation list, so subscribing the same handler twice makes
        /// it run twice. Delegate -= removes only its last occurrence and does nothing if the
        /// handler was never added.
        /// </summary>
        public event d_Cmc_Probe_GetActualDeflection o_Probe_GetActualDeflection { add { cmcProbeGetActualDeflection += value; } remove { cmcProbeGetActualDeflection -= value; } }
        public event d_Cmc_Probe_GetMaximumDeflection o_Probe_GetMaximumDeflection { add { cmcProbeGetMaximumDeflection += value; } remove { cmcProbeGetMaximumDeflection -= value; } }
        /// <summary>
        /// For Func-typed events with several subscribers, invoking the event returns only the last
        /// handler's tResponse. The results from earlier handlers are discarded.
        /// </summary>
        public event Func<double, tResponse> o_Probe_SetDesiredDeflection { add { cmcProbeSetDesiredDeflection += value; } remove { cmcProbeSetDesiredDeflection -= value; } }
        /// <summary>
        /// Handlers for this event go into cmcProbeSetDeflection, so that is the field to invoke
        /// when raising o_Probe_SetMaximumDeflection.
        /// </summary>
        public event Func<tDeflection, tResponse> o_Probe_SetMaximumDeflection { add { cmcProbeSetDeflection += value; } remove { cmcProbeSetDeflection -= value; } }
        public event Func<double, tResponse> o_Probe_SetMinimumDeflectionForMeas { add { cmcProbeSetMinimumDeflectionForMeas += value; } remove { cmcProbeSetMinimumDeflectionForMeas -= value; } }
        public event Func<tMatrix, tResponse> o_Probe_SetCalibrationMatrix { add { cmcProbeSetCalibrationMatrix += value; } remove { cmcProbeSetCalibrationMatrix -= value; } }
        public event d_Cmc_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix { add { cmcProbeGetCalibrationMatrix += value; } remove { cmcProbeGetCalibrationMatrix -= value; } }
        /// <summary>
        /// Like the other Func&lt;bool, tResponse&gt; events, the bool argument is the only input a
        /// handler receives.
        /// </summary>
        public event Func<bool, tResponse> o_Probe_SetZeroDeflectionProbePointsEnabled { add { cmcProbeSetZeroDeflectionProbePointsEnabled += value; } remove { cmcProbeSetZeroDeflectionProbePointsEnabled -= value; } }
        public event d_Cmc_Probe_GetZeroDeflectionOffset o_Probe_GetZeroDeflectionOffset { add { cmcProbeGetZeroDeflectionOffset += value; } remove { cmcProbeGetZeroDeflectionOffset -= value; } }
        /// <summary>
        /// Event names must match the IWPC_CMM declarations exactly, because the class implements
        /// that interface.
        /// </summary>
        public event d_Cmc_Controller_Send o_Controller_Send { add { cmcControllerSend += value; } remove { cmcControllerSend -= value; } }
        public event d_Cmc_SetMoves o_SetMoves { add { cmcSetMoves += value; } remove { cmcSetMoves -= value; } }
        public event Func<bool, tResponse> o_SetMovesBufferLocked { add { cmcSetMovesBufferLocked += value; } remove { cmcSetMovesBufferLocked -= value; } }
        public event Func<bool, tResponse> o_SetEndOfSequence { add { cmcSetEndOfSequence += value; } remove { cmcSetEndOfSequence -= value; } }
        public event d_Cmc_GetProbePoints o_GetProbePoints { add { cmcGetProbePoints += value; } remove { cmcGetProbePoints -= value; } }
        public event d_Cmc_OpticalGetProbePoints o_OpticalGetProbePoints { add { cmcOpticalGetProbePoints += value; } remove { cmcOpticalGetProbePoints -= value; } }
        public event d_Cmc_OpticalGetStatus o_OpticalGetStatus { add { cmcOpticalGetStatus += value; } remove { cmcOpticalGetStatus -= value; } }
        /// <summary>
        /// These take no arguments, so a handler can only report its outcome through the returned
        /// tResponse.
        /// </summary>
        public event Func<tResponse> o_OpticalClearBuffer { add { cmcOpticalClearBuffer += value; } remove { cmcOpticalClearBuffer -= value; } }
        /// <summary>
        /// With no subscriber the backing field is null, so raising this event needs a null check
        /// first.
        /// </summary>
        public event Func<tResponse> o_OpticalStartDataAcquisition { add { cmcOpticalStartDataAcquisition += value; } remove { cmcOpticalStartDataAcquisition -= value; } }
    }

}
