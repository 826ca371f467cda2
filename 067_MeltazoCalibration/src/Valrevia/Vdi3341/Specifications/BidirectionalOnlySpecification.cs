using System.Collections.Generic;
using System.Globalization;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Vdi3341.Specifications
{
   /// <summary>
   /// Acts as a clss responsible for checking that the axis under test is a bidirectional axis.
   /// </summary>
   public class BidirectionalOnlySpecification : IAnalysisSpecification
   {
      #region Private fields

      private readonly IStringService m_stringService;

      #endregion Private fields

      #region Public constructors

      /// <summary>
      /// Initializes a new instance of the BidirectionalOnlySpecification class.
      /// </summary>
      /// <param name="stringService">Instance of the StringService class.</param>
      public BidirectionalOnlySpecification(IStringService stringService)
      {
         // The string service supplies the localized display name; it is read each time Name is
         // asked for, so a culture change shows on the next read.
         m_stringService = stringService;
      }

      #endregion Public constructors

      #region Public properties

      /// <summary>
      /// Gets or sets a list of analysis results for the given inputs.
      /// </summary>
      public IList<AnalysisInput> Inputs
      {
         get;
         set;
      }

      /// <summary>
      /// Gets the name of the test specification.
      /// </summary>
      public string Name
      {
         get
         {
            // The localized format string receives the standard name as its single argument, so
            // the resource text must contain a {0} placeholder.
            return string.Format(CultureInfo.InvariantCulture, m_stringService.GetSettingsCultureString("SpecBidirectionalFiles"), "VDI 3441");
         }
      }

      #endregion Public properties

      #region Public methods

      /// <summary>
      /// Determine whether the given criteria are statisfied.
      /// </summary>
      /// <returns>Criteria satisfaction status.</returns>
      public SpecificationConformance IsStatisfied()
      {
         SpecificationConformance returnValue = SpecificationConformance.NotApplicable;

         // Conformance needs exactly one input whose test method is bidirectional; no inputs,
         // several inputs or a one-way test all leave the result NotApplicable rather than failing.
         if (Inputs != null && Inputs.Count == 1 && Inputs[0].Test.Method.TargetInfo.IsBidirectional)
         {
            returnValue = SpecificationConformance.Satisfied;
         }
         return returnValue;
      }
      #endregion Public methods
   }
}
