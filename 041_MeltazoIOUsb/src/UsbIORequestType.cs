/*
 * Kinds of USB control request (standard, class, vendor), numbered as in the standard's type
 * field.
 */
using System;

namespace Meltazo.IO.Usb
{
    public enum UsbIORequestType : Int32
    {
        Standard = 0,
        Class    = 1,
        Vendor   = 2,
    }
}
