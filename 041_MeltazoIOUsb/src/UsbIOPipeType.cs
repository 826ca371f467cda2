/*
 * The four USB transfer types, numbered as the standard numbers endpoint types.
 */
using System;

namespace Meltazo.IO.Usb
{
    public enum UsbIOPipeType : Int32
    {
        Control     = 0,
        Isochronous = 1,
        Bulk        = 2,
        Interrupt   = 3
    }
}
