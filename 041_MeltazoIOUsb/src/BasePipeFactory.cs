namespace Meltazo.IO.Usb
{
    /// <exclude />
    public abstract class BasePipeFactory
    {
        /// <exclude />
        public abstract IControlPipe CreateControl(string path);

        /// <exclude />
        public abstract IReadPipe CreateReader(string path, int address, int bufferSize);

        /// <exclude />
        public abstract IWritePipe CreateWriter(string path, int address, int bufferSize);

        /// <exclude />
        public BasePipeFactory()
        {
        }
    }
}
