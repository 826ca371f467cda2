/*
 * Recorder whose write methods discard their bytes, so callers can record unconditionally while no
 * recording file is open.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class NullRecorder : Recorder
    {
        public NullRecorder()
            : base()
        {
        }

        public override void RecordLaunch(byte[] rawBuffer, int offset, int count)
        {
        }

        public override void RecordReceiver(byte[] rawBuffer, int offset, int count)
        {
        }
    }
}
