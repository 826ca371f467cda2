/*
 * Turns raw channel readings into a validation code and message. GetValue matches a single reading
 * against four sentinel values, and ValidateChannel walks the environmental log of a test channel,
 * applying GetValue to each reading until one of them fails.
 */
using System;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class ChannelValidator
    {
        /// <summary>
        /// Only readings exactly equal to -1, -10, -50 or -51 are flagged. For example, -10 gives
        /// Error with the not-connected message, while -9.9 or any ordinary value gives Okay with
        /// "OK".
        /// </summary>
        public static ChannelValidationCode GetValue(double reading, out string errorMsg)
        {
            var result = ChannelValidationCode.Okay;
            errorMsg = "OK";
            if (Math.Abs(reading - (-1)) < Double.Epsilon)
                {
                result  = ChannelValidationCode.Warning;
                errorMsg = Properties.Resources.SensorFaultMessage;
            }
            else if (Math.Abs(reading - (-10)) < Double.Epsilon)
            {
                result = ChannelValidationCode.Error;
                errorMsg = Properties.Resources.SensorNotConnectedMessage;
            }
            else if (Math.Abs(reading - (-50)) < Double.Epsilon)
            {
                result = ChannelValidationCode.Warning;
                errorMsg = Properties.Resources.SensorFault2Message;
            }
            else if (Math.Abs(reading - (-51)) < Double.Epsilon)
            {
                result = ChannelValidationCode.Error;
                errorMsg = Properties.Resources.SensorNotConnected2Message;
            }
            return result;
        }

        /// <summary>
        /// The channel is found by its key in Channels, but the log is searched by the channel's
        /// Name, so the two may differ.
        /// </summary>
        public static ChannelValidationCode ValidateChannel(ITestDocument test, string channelKey, out string errorMsg)
        {
            var chan = test.Channels[channelKey];
            var validationResult = ChannelValidationCode.Okay;
            errorMsg = "OK";

            // A channel with no log entry, or an empty log, counts as Okay with the message "OK".
            if (test.Result.EnvironmentalLog.ContainsKey(chan.Name))
            {
                foreach (ChannelReading reading in test.Result.EnvironmentalLog[chan.Name])
                {
                    validationResult = GetValue(reading.Value.ValueOf.Quantity, out errorMsg);
                    // Stops at the first reading that is not Okay, so the message and code
                    // returned come from that reading.
                    if (validationResult != ChannelValidationCode.Okay)
                        break;
                }
            }
            return validationResult;
        }
    }
}
