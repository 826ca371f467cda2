using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Threading;

using Meltazo.Tamhini.Remoting.Data;
using Meltazo.Tamhini.Remoting.Service;

namespace Meltazo.Tamhini.Remoting.v1
{
	/// <summary>
	/// Implementation of the WCF cartogenerate service.
	/// </summary>
	public class WcfCartoGenerateService : ICartoGenerateService
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="WcfCartoGenerateService"/> class.
		/// </summary>
		public WcfCartoGenerateService()
		{
			// Fixes number and date formatting per service instance, so generated code does not
			// follow the host machine's locale.
			Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture;
			Thread.CurrentThread.CurrentCulture   = CultureInfo.InvariantCulture;
		}

		/// <summary>
		/// Generates intermediate code.
		/// </summary>
		/// <param name="specification">A WCF object that provides part program specification information.</param>
		/// <returns>
		/// A string containing the intermediate code.
		/// </returns>
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
		public string GenerateIntermediateCode(WcfPartProgramInput specification)
		{
			// A null specification makes Converter throw ArgumentNullException here, outside the
			// Mediator's try block, so it does not come back as a WcfCartoGenerateFault.
			return Mediator.GenerateIntermediateCode(Converter.Convert(specification));
		}

		/// <summary>
		/// Generates the part program.
		/// </summary>
		/// <param name="specification">A WCF object that provides part program specification information.</param>
		/// <param name="controllerName">A WCF object that provides controller name for which the program would be generated.</param>
		/// <returns>
		/// A string containing the part program.
		/// </returns>
		public string GeneratePartProgram(WcfPartProgramInput specification, string controllerName)
		{
			// Same as GenerateIntermediateCode: conversion errors happen before the Mediator and
			// are not wrapped in the declared fault.
			return Mediator.GenerateProgram(Converter.Convert(specification), controllerName);
		}

		/// <summary>
		/// Translates the intermediate code.
		/// </summary>
		/// <param name="intermediateCode">A string containing the intermediate code.</param>
		/// <param name="controllerName">A string providing the controller name for which the part program will be generated.</param>
		/// <returns>
		/// A string containing the part program.
		/// </returns>
		public string TranslateIntermediateCode(string intermediateCode, string controllerName)
		{
			// No argument checks here; the Mediator turns any parse or mapping failure into a
			// WcfCartoGenerateFault.
			return Mediator.TranslateIntermediateCode(intermediateCode, controllerName);
		}

		/// <summary>
		/// Fetches the available controller names.
		/// </summary>
		/// <returns>A collection of controller names.</returns>
		public Collection<string> FetchAvailableControllerNames()
		{
			// Returns a new collection each call, so callers can change it without touching the
			// controller set.
			return Mediator.FetchAvailableControllers();
		}

		/// <summary>
		/// Gets the controller definition information.
		/// </summary>
		/// <param name="controllerName">A string providing the controller name for which information is sought.</param>
		/// <returns>
		/// A WCF object containing controller definition.
		/// </returns>
		public WcfControllerDefinition GetControllerDefinition(string controllerName)
		{
			// An unknown controller name comes back as a fault with the message "Controller name
			// not found.", never as null.
			return Mediator.GetControllerDefinition(controllerName);
		}

		/// <summary>
		/// Gets the invalid controllers warning.
		/// </summary>
		/// <returns>A string containing the warning</returns>
		public string GetInvalidControllersWarning()
		{
			// Passes through whatever message the controller set holds; it may be null or empty
			// when every controller is valid.
			return Mediator.GetInvalidControllerFoundMessage();
		}
	}
}
