/*
 * Declares the stage that runs transactions. It takes a Transaction through i_Execute and passes
 * it on through o_Execute. It exchanges Transactions and Responses through the paired i_Deq and
 * o_Deq members and o_EnqR, and it reports errors as text.
 */
using System;

using Vallerix.Diagnostics;

using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public interface IExecutor
    {
        void i_Load(string context);
        void i_Unload();
        // observers
        event Action<string, string> o_Unloaded;   

        // commands
        void i_Start();
        void i_Stop();

        // observers
        event Action o_DeqS;
        event Action o_DeqF;
        event Action<Response> o_EnqR; 

        // commands
        void i_Execute(Transaction t);
        event Action< Transaction > o_Execute;
        void i_DeqE(Response r);

        // observers
        event Action o_DeqE;
        event Action< string > o_Error; 

        // other
        void i_DeqS(Transaction t);
        void i_DeqF(Transaction t);
    }
}
