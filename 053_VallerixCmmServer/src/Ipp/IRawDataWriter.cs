/*
 * Declares a writer that takes a raw-data-file command with a reply callback and reports errors as
 * text.
 */
using System;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IRawDataWriter
    {
        void i_WriteRawDataFile( Command cmd, Action<Response> rd );  
        // observers
        event Action< string > o_Error;
    }
}
