/*
 * Targets of a USB control request, numbered as in the standard's recipient field.
 */
using System;

namespace Meltazo.IO.Usb
{
    public enum UsbIORequestRecipient : Int32
    {
        Device    = 0,
        Interface = 1,
        Endpoint  = 2,
        Other     = 3
    }
}
