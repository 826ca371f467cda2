using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.ServiceModel;

using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using Meltazo.Calibration.Tamhini.Parser;
using Meltazo.Tamhini.Remoting.Data;

namespace Meltazo.Tamhini.Remoting.Service
{
	/// <summary>
	/// Mediates communication between the service and the internal operation calling for code generation.
	/// </summary>
	public static class Mediator
	{
		/// <summary>
		/// Fetches the available controllers.
		/// </summary>
		/// <returns>A list containing the available controller names</returns>
		public static Collection<string> FetchAvailableControllers()
		{
			var availableControllers = new Collection<string>();

			// Copies names in the order the controller set lists them; no sorting or duplicate
			// removal is done here.
			foreach (string controllerName in ControllerSet.Instance.Controllers)
			{
				availableControllers.Add(controllerName);
			}
			
			return availableControllers;
		}

		/// <summary>
		/// Generates the intermediate code.
		/// </summary>
		/// <param name="specifications">The specifications used to generate the code.</param>
		/// <returns>A string containing the intermediate code.</returns>
		public static string GenerateIntermediateCode(PartProgramInput specifications)
		{
			// Every failure, including validation, is sent as a WcfCartoGenerateFault that keeps
			// only the exception message; the stack trace and exception type do not reach the
			// client.
			try
			{
				Validation.NotNull(specifications, "specifications");

				// Intermediate code is always produced through this one fixed instruction set,
				// whatever controller the caller will translate for later.
				var mapper = new InstructionSetMapper("Fanuc 30i"); // specific set required to generate intermediate. 
				var generationOperation = new CartoModule.CartoPartProgramGenerationService();
				// The returned program is thrown away; only the IntermediateCode left on the
				// service object after this call is returned.
				generationOperation.GenerateProgram(specifications, mapper);

				return generationOperation.IntermediateCode;
			}
			catch (Exception exception)
			{
				throw new FaultException<WcfCartoGenerateFault>(new WcfCartoGenerateFault
				{
					Message = exception.Message
				});
			}
		}

		/// <summary>
		/// Generates the part program.
		/// </summary>
		/// <param name="specifications">The specifications used to generate the code.</param>
		/// <param name="controllerName">A string providing the controller name for which the part program will be generated.</param>
		/// <returns>A string containing the part program</returns>
		public static string GenerateProgram(PartProgramInput specifications, string controllerName)
		{
			try
			{
				Validation.NotNull(specifications, "specifications");
				// Rejects null or empty names before a mapper is built for them.
				Validation.StringNotEmptyOrNull(controllerName, "controllerName");

				var mapper = new InstructionSetMapper(controllerName); 
				var generationOperation = new CartoModule.CartoPartProgramGenerationService();

				return generationOperation.GenerateProgram(specifications, mapper);
			}
			catch (Exception exception)
			{
				throw new FaultException<WcfCartoGenerateFault>(new WcfCartoGenerateFault
				{
					Message = exception.Message
				});
			}
		}

		/// <summary>
		/// Gets the controller definition.
		/// </summary>
		/// <param name="controllerName">A string containing the controller name.</param>
		/// <returns>A WCF object containing controller definition.</returns>
		public static WcfControllerDefinition GetControllerDefinition(string controllerName)
		{
			try
			{
				Validation.StringNotEmptyOrNull(controllerName, "controllerName");

				// An unknown name gives a null Current instead of throwing, so it is checked
				// explicitly below.
				InstructionSet result = new InstructionSetMapper(controllerName).Current;
				if (result == null)
				{
					// Caught just below and turned into a fault carrying this message.
					throw new ArgumentException("Controller name not found.");
				}

				return new WcfControllerDefinition
				       {
						   ControllerName = result.Controller,
						   FileExtension = result.FileExtension,
						   PreferredEncoding = result.PreferredEncoding
				       };
			}
			catch (Exception e)
			{
				throw new FaultException<WcfCartoGenerateFault>(new WcfCartoGenerateFault
				{
					Message = e.Message
				});
			}
		}

		/// <summary>
		/// Translates the intermediate code.
		/// </summary>
		/// <param name="intermediateCode">A string containing the intermediate code.</param>
		/// <param name="controllerName">A string providing the controller name for which the part program will be generated.</param>
		/// <returns>A string containing the part program</returns>
		public static string TranslateIntermediateCode(string intermediateCode, string controllerName)
		{
			try
			{
				// Neither argument is checked first; null or bad input fails in the parser or
				// mapper and comes back as a fault with that component's message.
				var parser = new IntermediateCodeParser();
				IntermediatePartProgram partProgram = parser.Parse(intermediateCode);
				var mapper = new InstructionSetMapper(controllerName);
				return ControllerTranslationService.MapInstructionSet(partProgram.IntermediateCode, mapper);
			}
			catch (Exception exception)
			{
				throw new FaultException<WcfCartoGenerateFault>(new WcfCartoGenerateFault
				{
					Message = exception.Message
				});
			}
		}

		/// <summary>
		/// Gets the invalid controllers warning.
		/// </summary>
		/// <returns>A string containing the warning</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		public static string GetInvalidControllerFoundMessage()
		{
			try
			{
				return ControllerSet.Instance.InvalidControllerFoundMessage;
			}
			catch (Exception exception)
			{
				throw new FaultException<WcfCartoGenerateFault>(new WcfCartoGenerateFault
				{
					Message = exception.Message
				});
			}
		}
	}
}
