namespace Meltazo.IO.Usb
{
    /// <summary>
    /// The reader of a streaming bulk-IN endpoint: a ring of reads kept pending on the pipe.
    /// </summary>
    public class UsbTmcAsyncReader : AsyncEndpointReader
    {
        public UsbTmcAsyncReader(string path, int address, int numberOfBuffers, int bufferSize)
            : base(path, address, numberOfBuffers, bufferSize)
        {
        }
    }
}
