/*
 * Writes the numeric data of a write-raw-data command as ASCII text to the command's acquisition
 * path plus ".txt", one tab-separated row per value triple. It reports through the callback, and
 * every outcome ends with transaction-completed.
 */
using System;
using System.IO;
using System.Globalization;
using System.Text;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public class RawDataAsciiWriter : IRawDataWriter
    {
        public event Action<string> o_Error;

        public void i_WriteRawDataFile(Command cmd, Action<Response> rd)
        {
            WriteRawDataFileCommand cmd2 = cmd as WriteRawDataFileCommand;
            // Any other command type gets an error and completion, and no file is written.
            if (cmd2 == null)
            {
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), Constants.ERROR_INVALID_XSD, "ServerIpp.Server.RawDataAsciiWriter.WriteRawDataFile"));
                    rd(new Response(cmd.getTag(), Constants.RESPONSE_TRANSACTION_COMPLETED));
                }
                return;
            }
            try
            {
                // Creates the parent folder so the writer can open the file. Existing folders are
                // left alone.
                Directory.CreateDirectory(Path.GetDirectoryName(cmd2.getAcqUrl() + ".txt"));

                // Passing false overwrites any existing file instead of appending.
                using (StreamWriter xs = new StreamWriter(cmd2.getAcqUrl() + ".txt", false, Encoding.ASCII))
                {
                    double[] data = cmd2.getData();
                    // Each row consumes three values: for 6 values, i is 0 then 3, giving two
                    // rows. A trailing partial triple throws on indexing. Rows already written
                    // stay in the file, and the catch reports the error.
                    for (int i = 0; i < data.Length; i += 3)
                        xs.WriteLine(String.Format(NumberFormatInfo.InvariantInfo, "{0:f6}\t{1:f6}\t{2:f6}", data[i], data[i + 1], data[i + 2]));
                }

                if (rd != null)
                {
                    // Reports the path actually written, including the ".txt" suffix.
                    rd(new GetRawDataFileResponse(cmd.getTag().getTagNumber(), cmd2.getAcqUrl() + ".txt"));
                    rd(new Response(cmd.getTag(), Constants.RESPONSE_TRANSACTION_COMPLETED));
                }
            }
            catch (Exception ex)
            {
                // Any I/O or indexing failure becomes an error response carrying the exception
                // message.
                if (rd != null)
                {
                    rd(new ErrorResponse(cmd.getTag(), Constants.ERROR_INVALID_XSD, "ServerIpp.Server.RawDataAsciiWriter.WriteRawDataFile: " + ex.Message));
                    rd(new Response(cmd.getTag(), Constants.RESPONSE_TRANSACTION_COMPLETED));
                }
            }
        }
    }
}
