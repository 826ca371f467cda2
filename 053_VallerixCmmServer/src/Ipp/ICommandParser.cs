/*
 * Converts between text and objects. i_Parse takes a line, and o_Parse publishes the resulting
 * Transaction. i_Unparse takes a Response, and o_Unparse publishes the resulting text. o_Error
 * carries any error text.
 */
using System;
using System.Xml.Serialization;
 
using Vallerix.Diagnostics;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface ICommandParser
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action<string, string> o_Unloaded;   

        void i_Parse(string line);
        event Action<Transaction> o_Parse; 
        event Action<string> o_Error; 

        void i_Unparse(Response r);
        event Action <string> o_Unparse;
    }
}
