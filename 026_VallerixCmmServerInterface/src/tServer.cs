using System.Runtime.InteropServices;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Interface
{
    public enum DataAcquireType
    {
        SingleShot = 0, 
        MultiShot = 1, 
        Sweep = 2
    };
    public interface IProperty
    {
        /// <summary>
        /// Property access by root and name; each call returns a tResponse that carries the status.
        /// </summary>
        tResponse GetProp(string root, string name, ref string value);
        tResponse SetProp(string root, string name, string value);
        tResponse EnumAllProp(string root, string name, System.Collections.Generic.List<tProperty> lprops);
        tResponse EnumProp(string root, string name, System.Collections.Generic.List<tProperty> lprops);
        tResponse FindProp(string root, string name, ref System.Reflection.PropertyInfo prop, ref Property obj);
        tResponse GetProp(string root, string name, ref object value);
        tResponse SetProp(string root, string name, object value);
    }
    //////////////////////////////////////////////
    //
    // Class: IServer
    // Description:
    //      Called from Server.cs to pass data from the
    //		transaction server to the driver.
    //
    //////////////////////////////////////////////

    [Guid("40C1CD8B-E7A6-4F74-8D35-864058B58965"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IServer
    {
        //
		// Public Members
		//////////////////////////////////////////////
		// Function:    i_Server_Load
		// Description:
		//		Entry point for Loading all the classes and properties defined in the Xml file
        //      given to the driver COM.
		//////////////////////////////////////////////
		void i_Server_Load(string context);

		//////////////////////////////////////////////
		// Function:    i_Server_Unload
		// Description:
		//		Entry point for unloading all the classes but
		//      not the properties. Once this is called the "Load" function would need
        //      to be called again.
		//////////////////////////////////////////////
		void i_Server_Unload();

		//////////////////////////////////////////////
		// Function:    i_Server_Start
		// Description:
		//		Entry point for starting the transaction server processing thread.
		//////////////////////////////////////////////
		void i_Server_Start();

		//////////////////////////////////////////////
		// Function:    i_Server_Stop
		// Description:
		//		Entry point for stopping the transaction server processing thread.
		//////////////////////////////////////////////
		void i_Server_Stop();

		//////////////////////////////////////////////
		// Function:    i_Server_CommandText
		// Description:
		//		Entry point for passing a command text to the server.
		//////////////////////////////////////////////
		void i_Server_CommandText(string cmd);
	}
	//////////////////////////////////////////////
	//
	// Class: IServerEvents
	// Description:
	//		Events being sent from the driver to the application.
	//
	//////////////////////////////////////////////

    [Guid("DA60C02F-DF3C-4923-9067-5F8F4497E830"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IServerEvents
    {
		//////////////////////////////////////////////
		// Function:    o_Server_Error
		// Description:
		//      This method will pass a string that has the
		//		tag number "I000" at the beginning of it.  This
		//		will be passed back to the host through the Driver.cs
		//		class and is then redicted to the to the xx_ccec message
		// Preconditions:
		// o_server_response and o_server_status must
		//		set before calling
		// Postconditions:
		// o_server_response gets cleared and
		// o_server_status gets cleared
		//////////////////////////////////////////////
		void o_Server_Error(string err);

		//////////////////////////////////////////////
		// Function:    o_Server_Status
		// Description:
		//      This method will pass a string that has the
		//		tag number "S000" at the beginning of it.  This
		//		will be passed back to the host through the Driver.cs
		//		class and is then redicted to the to the xx_ccec message
		// Preconditions:
		// o_server_response and o_server_status must
		//		set before calling
		// Postconditions:
		// o_server_response gets cleared and
		// o_server_status gets cleared
		//////////////////////////////////////////////
		void o_Server_Status(string sts);

        /// <summary>
        /// Free-text message event.
        /// </summary>
        void o_Server_Message(string msg);

		//////////////////////////////////////////////
		// Function:    o_Server_ActualPosition
		// Description:
		//      This method will pass the position of the X, Y and Z axes
		//////////////////////////////////////////////
        void o_Server_ActualPosition(double x, double y, double z);

		//////////////////////////////////////////////
		// Function:    o_Server_Loaded
		// Description:
		//		Called when the server classes and properties have been loaded
		//      from the configuration xml file.
		//////////////////////////////////////////////
		void o_Server_Loaded();

		//////////////////////////////////////////////
		// Function:    o_Server_Unloaded
		// Description:
		//		Called when the processing thread has been stopped and has
		//      been disposed off.
		//////////////////////////////////////////////
        void o_Server_Unloaded(string context);

		//////////////////////////////////////////////
		// Function:    o_Server_Started
		// Description:
		//		Called when the processing thread has been started. This is when
		//		all commands get executed.
		//////////////////////////////////////////////
		void o_Server_Started();

		//////////////////////////////////////////////
		// Function:    o_Server_Stopped
		// Description:
		//		Called when the processing thread has been stopped.
		//////////////////////////////////////////////
		void o_Server_Stopped();

		//////////////////////////////////////////////
		// Function:    o_Server_ResponseText
		// Description:
		//      This method will pass a string that has the
		//		tag number either "E00XX" or "XXXXY" (where XXXX are numerals) at the beginning of it.  This
		//		will be passed back to the host through the Driver.cs
		//		class and is then redicted to the to the xx_ccec message
		// Preconditions:
		// o_server_response and o_server_status must
		//		set before calling
		// Postconditions:
		// o_server_response gets cleared and
		// o_server_status gets cleared
		//////////////////////////////////////////////
		void o_Server_ResponseText(string res);
	}
}
