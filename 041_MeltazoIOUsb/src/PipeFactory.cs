/*
 * Builds the control, read and write pipes for a device path by handing each argument straight to
 * the matching pipe constructor, which does all of the validation, so bad paths, sizes or
 * addresses throw from there.
 */
using System;

namespace Meltazo.IO.Usb
{
    /// <exclude />
    public class PipeFactory : BasePipeFactory
    {
        /// <exclude />
        public override IControlPipe CreateControl(string path)
        {
            return new ControlPipe(path);
        }

        /// <exclude />
        public override IReadPipe CreateReader(string path, Int32 address, Int32 bufferSize)
        {
            return new ReadPipe(path, address, bufferSize);
        }

        /// <exclude />
        public override IWritePipe CreateWriter(string path, Int32 address, Int32 bufferSize)
        {
            return new WritePipe(path, address, bufferSize);
        }
    }
}
