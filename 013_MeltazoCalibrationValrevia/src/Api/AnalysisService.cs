/*
 * Runs named analyses on a calibration test and returns their results as AnalysisFeature values
 * converted to a unit the caller chooses. The overloads that take a long or Guid id fetch a test
 * from the current repository. They pass through the private overload into the ITestDocument
 * overload, which does every check and the analysis itself. An analysis name resolves to the first
 * injected module whose AnalysisServices dictionary holds that name. Analyse and BrowseFeatures
 * both store the chosen service in a shared field and read it back later in the same call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
//using Meltazo.Calibration.Valrevia.Infrastructure.Library.Exceptions;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;



namespace Meltazo.Calibration.Valrevia.Api
{
  /// <summary>
  /// Exposes the methods of the system for browsing tests
  /// and analysing their data. 
  /// </summary>
  public class AnalysisService
  {
    private readonly IEnumerable<IAnalysisModule> m_analysisModules;
    private readonly ITestRepositoryProvider m_testRepositoryProvider;
    private readonly IStringService m_stringService;
    /// <summary>
    /// Holds the service chosen by the latest Analyse or BrowseFeatures call. Each such call
    /// overwrites it, then reads it back within that call.
    /// </summary>
    private IAnalysisService m_analysisService;

    /// <summary>
    /// Names returned by BrowseAnalyses: the straightness set for ATB and ATC channels, and the
    /// rest for any other channel.
    /// </summary>
    public const string AsmeB554 = "ASME B5.54";
    public const string Iso230Part2 = "ISO 230-2";
    public const string Iso230Part2V1988 = "ISO 230-2 1988";
    public const string Meltazo = "Meltazo Analysis";
    public const string MeltazoEndPointFit = "EndPointStraightnessAnalysisService";
    public const string MeltazoLeastSquaresFit = "LeastSquaresStraightnessAnalysisService";
    public const string MeltazoStraightness = "Meltazo Straightness Analysis";
    public const string Vdi2617 = "VDI 2617";
    public const string Vdi3441 = "VDI 3441";

    /// <summary>
    /// All three dependencies are required, and Guard rejects a null for any of them before any
    /// field is assigned.
    /// </summary>
    public AnalysisService(
        ITestRepositoryProvider testRepositoryProvider,
        IEnumerable<IAnalysisModule> analysisModules,
        IStringService stringService)
    {
      Guard.ArgumentNotNull(testRepositoryProvider, "testRepositoryProvider");
      Guard.ArgumentNotNull(analysisModules, "analysisModules");
      Guard.ArgumentNotNull(stringService, "stringService");

      m_testRepositoryProvider = testRepositoryProvider;
      m_analysisModules = analysisModules;
      m_stringService = stringService;
    }

    public IStringService StringService
    {
      get
      {
        return m_stringService;
      }
    }

    /// <summary>
    /// Static, so it can be read without constructing an AnalysisService.
    /// </summary>
    public static string GetXCalVersion()
    {
      return AssemblyInformationProvider.GetLonsbroughVersion();
    }

    /// <summary>
    /// Analyse the speecifed test
    /// </summary>
    /// <param name="analysisName">Name of the requested analysis</param>
    /// <param name="test"></param>
    /// <param name="channel">Name of the channel within the test to be analysed</param>
    /// <param name="errorUnit">The error unit for error results</param>
    /// <returns></returns>
    public List<AnalysisFeature> Analyse(string analysisName, ITestDocument test,
        string channel, string errorUnit)
    {
      // Checks run in a fixed order: null test, Incomplete tag, unknown analysis, unknown channel,
      // then each module specification. The first failure throws ArgumentException and nothing is
      // analysed.
      if (test == null)
      {
        throw new ArgumentException(m_stringService.GetString( 
          "TestNotFoundException"));
      }

      // Can't analyse tests that are not complete, throw exception
      if (!string.IsNullOrEmpty(test.SystemTags.FirstOrDefault(
        c => c.Equals("Incomplete"))))
      {
        // The tag match uses string.Equals, so it is exact and case-sensitive; a tag spelled
        // "incomplete" does not block the analysis.
        throw new ArgumentException("Test data incomplete");
      }
      
      // Modules are scanned in enumeration order and the first whose AnalysisServices contains the
      // exact name wins. If two modules register the same name, the later one is never reached.
      IAnalysisModule selectedAnalysisModule =
          m_analysisModules.Where(analysisModule =>
              analysisModule.AnalysisServices.ContainsKey(analysisName)).FirstOrDefault();
      if (selectedAnalysisModule == null)
      {
        throw new ArgumentException(m_stringService.GetString(
          "AnalysisNotFoundException"));
      }

      // Matching follows the comparer of the test's Channels dictionary.
      if (!test.Channels.ContainsKey(channel))
      {
        throw new ArgumentException(m_stringService.GetString(
            "ChannelNotFoundException"));
      }

      // Stored in the field so that AnalysisResult can be read from it after Analyse below.
      m_analysisService = selectedAnalysisModule.AnalysisServices[analysisName];

      // currently only support one input file
      AnalysisInput input = new AnalysisInput(test,channel);
      List<AnalysisInput> inputs = new List<AnalysisInput>();
      inputs.Add(input);

      // Every specification of the module sees the same single-input list. Any result other than
      // Satisfied or Warning aborts the analysis, and the spec name becomes the exception
      // message.
      foreach (Valrevia.Infrastructure.Interfaces.IAnalysisSpecification spec in selectedAnalysisModule.Specifications)
      {
        spec.Inputs = inputs;
        SpecificationConformance conformance = spec.IsStatisfied();
        if (conformance != SpecificationConformance.Satisfied && conformance != SpecificationConformance.Warning)
        {
          throw new ArgumentException(spec.Name);
        }
      }

      // The analysis service receives a new wrapper with an empty Guid, and the test is attached
      // through an as-cast to CalibrationTestDocument.
      AnalysisTestDocument analysisTestDoc = new AnalysisTestDocument()
      {
        Id = Guid.Empty,
        TestDoc = test as CalibrationTestDocument,
      };

      // Analyse returns nothing; the results are read afterwards from this service's
      // AnalysisResult.Results.
      m_analysisService.Analyse(analysisTestDoc, channel);

      List<AnalysisFeature> analysisResults = new List<AnalysisFeature>();
      // One feature per result entry, in the collection's enumeration order, so three entries give
      // a three-item list. Each value is converted with ToUnit(errorUnit) and its Quantity stored,
      // and Unit repeats the requested unit string.
      for (int i = 0; i < m_analysisService.AnalysisResult.Results.Count; i++)
      {
        string key = m_analysisService.AnalysisResult.Results.ElementAt(i).Key;
        analysisResults.Add(new AnalysisFeature
        {
          Name = key,
          Value = m_analysisService.AnalysisResult.Results.ElementAt(i).Value.Value.ToUnit(errorUnit).Quantity,
          Unit = errorUnit,
        }); 
      }

      return analysisResults;
    }

    /// <summary>
    /// Analyse the speecifed test
    /// </summary>
    /// <param name="analysisName">Name of the requested analysis</param>
    /// <param name="testId">ID of the requested test</param>
    /// <param name="channel">Name of the channel within the test to be analysed</param>
    /// <param name="errorUnit">The error unit for error results</param>
    /// <returns></returns>
    public List<AnalysisFeature> Analyse(string analysisName, long testId, string channel,
        string errorUnit)
    {

      // Prior to the real implementation of Ids in tests, we pass in 0 for the Test Id
      // and then ignore it and take the current test
      if (testId >= 0)
      {

        // GetTestAsync is waited on through Result. A returned value that is not an
        // AnalysisTestDocument becomes null, which ends in the TestNotFoundException message.
        AnalysisTestDocument analysisTestDoc =
            m_testRepositoryProvider.Current.GetTestAsync(Guid.Empty).Result as AnalysisTestDocument;
        return Analyse(analysisName, channel, errorUnit, analysisTestDoc);
      }
      else
      {
        // A negative id skips the lookup entirely. The null reaches the ITestDocument overload,
        // which throws the TestNotFoundException message.
        return Analyse(analysisName, channel, errorUnit, null);
      }


    }

    /// <summary>
    /// Fetches the test with this id from the current repository, blocking on the task, and
    /// analyses it. A missing result, or one of another type, is reported as not found.
    /// </summary>
    public List<AnalysisFeature> Analyse(string analysisName, Guid testId, string channel,
        string errorUnit)
    {
      AnalysisTestDocument analysisTestDoc =
            m_testRepositoryProvider.Current.GetTestAsync(testId).Result as AnalysisTestDocument;
      return Analyse(analysisName, channel, errorUnit, analysisTestDoc);
    }

    /// <summary>
    /// The channel name is trimmed and lower-cased before matching, so " ATC " selects the three
    /// straightness analyses and every other name gets the six others. A null name throws from
    /// Trim.
    /// </summary>
    public List<string> BrowseAnalyses(string channelName)
    {
      channelName = channelName.Trim().ToLower();

      List<string> strings = new List<string>();
      if (channelName.Equals("atb") || channelName.Equals("atc"))
      {
        strings.Add(MeltazoStraightness);
        strings.Add(MeltazoLeastSquaresFit);
        strings.Add(MeltazoEndPointFit);
      }
      else
      {
        strings.Add(Meltazo);
        strings.Add(Iso230Part2V1988);
        strings.Add(Iso230Part2);
        strings.Add(Vdi3441);
        strings.Add(Vdi2617);
        strings.Add(AsmeB554);
      }
      return strings;
    }

    /// <summary>
    /// Resolves the analysis the same way Analyse does and throws the same message for an unknown
    /// name. A service that does not implement ISupportFeatureBrowsing yields an empty list rather
    /// than an error.
    /// </summary>
    public List<string> BrowseFeatures(string analysisName)
    {
      List<string> analysisFeatures = new List<string>();
      IAnalysisModule selectedAnalysisModule =
          m_analysisModules.Where(analysisModule =>
              analysisModule.AnalysisServices.ContainsKey(analysisName)).FirstOrDefault();
      if (selectedAnalysisModule == null)
      {
        throw new ArgumentException(m_stringService.GetString( 
          "AnalysisNotFoundException"));
      }

      m_analysisService = selectedAnalysisModule.AnalysisServices[analysisName];

      if (m_analysisService is ISupportFeatureBrowsing)
      {
        ISupportFeatureBrowsing featureBrowsable =
            (ISupportFeatureBrowsing)m_analysisService;
        analysisFeatures.AddRange(featureBrowsable.AnalysisFeatureList);
      }

      return analysisFeatures;
    }

    /// <summary>
    /// Bridges the id-based overloads to the ITestDocument overload by unwrapping TestDoc. A null
    /// wrapper is passed on as null so that the null check there raises the not-found error.
    /// </summary>
    private List<AnalysisFeature> Analyse(string analysisName, string channel,
        string errorUnit, AnalysisTestDocument test)
    {
      if (test == null)
      {
        // The cast makes the null argument select the public ITestDocument overload.
        return Analyse(analysisName, (ITestDocument)null, channel, errorUnit);
      }
      else
      {
        return Analyse(analysisName, test.TestDoc, channel, errorUnit);
      }
    }
  }
}
