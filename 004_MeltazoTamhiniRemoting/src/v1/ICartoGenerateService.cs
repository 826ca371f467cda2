using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.ServiceModel;

using Meltazo.Tamhini.Remoting.Data;

namespace Meltazo.Tamhini.Remoting.v1
{
	/// <summary>
	/// Definition of the WCF cartogenerate service interface.
	/// </summary>
    [ServiceContract]
	public interface ICartoGenerateService
	{
		/// <summary>
		/// Generates intermediate code.
		/// </summary>
		/// <param name="specification">A WCF object that provides part program specification information.</param>
		/// <returns>A string containing the intermediate code.</returns>
	    [OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
	    string GenerateIntermediateCode(WcfPartProgramInput specification);

		/// <summary>
		/// Generates the part program.
		/// </summary>
		/// <param name="specification">A WCF object that provides part program specification information.</param>
		/// <param name="controllerName">A WCF object that provides controller name for which the program would be generated.</param>
		/// <returns>A string containing the part program.</returns>
	    [OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
	    string GeneratePartProgram(WcfPartProgramInput specification, string controllerName);

		/// <summary>
		/// Translates the intermediate code.
		/// </summary>
		/// <param name="intermediateCode">A string containing the intermediate code.</param>
		/// <param name="controllerName">A string providing the controller name for which the part program will be generated.</param>
		/// <returns>A string containing the part program</returns>
	    [OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
	    string TranslateIntermediateCode(string intermediateCode, string controllerName);

		/// <summary>
		/// Fetches the available controller names.
		/// </summary>
		/// <returns>A collection of controller names</returns>
	    [OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
	    Collection<string> FetchAvailableControllerNames();

		/// <summary>
		/// Gets the controller definition information.
		/// </summary>
		/// <param name="controllerName">
		/// A string providing the controller name for which information is sought.
		/// </param>
		/// <returns>A WCF object containing controller definition.</returns>
		[OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
	    WcfControllerDefinition GetControllerDefinition(string controllerName);

		/// <summary>
		/// Gets the invalid controllers warning.
		/// </summary>
		/// <returns>A string containing the warning</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		[OperationContract]
		[FaultContract(typeof(WcfCartoGenerateFault))]
		string GetInvalidControllersWarning();
	}
}
