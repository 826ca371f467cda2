/*
 * Declares the front end that handles raw bytes, text and Responses. Bytes enter through i_DeqRx
 * and leave on o_EnqTx. Its o_Parse/i_Parse and o_Unparse/i_Unparse pairs mirror ICommandParser's
 * members with the types swapped. That lets a line go out as text and return as a Transaction, and
 * lets a Response go out and return as text. Transactions leave on o_EnqS or o_EnqF.
 */
using System;
using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IServerFrontEnd
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action o_Loaded;
        event Action<string, string> o_Unloaded;   

        // commands
        void i_Start();
        void i_Stop();
        // observers
        event Action o_Started;
        event Action o_Stopped;

        // manager events
        event Action o_Start;
        event Action o_Stop;
        event Action<string> o_Load;
        event Action o_Unload;
        void i_Unloaded(string name, string context);

        // infrastructure
        event Action< Transaction > o_EnqS;
        event Action< Transaction > o_EnqF;

        void i_Parse(Transaction ts);
        event Action<string> o_Parse; 

        void i_Unparse(string rs);
        event Action< Response > o_Unparse; 
        
        /// <summary>
        /// i_DeqRx takes received bytes, and o_EnqTx carries bytes going out.
        /// </summary>
        void i_DeqRx(byte[] data);
        event Action o_DeqRx; 

        event Action<byte[]> o_EnqTx; 

        void i_DeqR(Response rs);
        event Action o_DeqR;
   
        // commands for testing
        void i_CommandText(string cmd);
        /// <summary>
        /// Test entry points that accept a command as plain text or as XML instead of raw bytes.
        /// </summary>
        void i_CommandXml(string scmd);

        // events
        void i_Status(string sts);
        void i_Error(string err);
        void i_Message(string msg);
        void i_ActualPosition(double x, double y, double z);

        // observers
        event Action<string> o_Error;  
        event Action<string> o_Status; 
        event Action<string> o_Message; 
        event Action<double, double, double> o_ActualPosition;

        // responses
        event Action<string> o_ResponseText; 
        event Action<string> o_ResponseXml; 
    }
}
