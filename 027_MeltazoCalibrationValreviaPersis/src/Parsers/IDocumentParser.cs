using System;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
  /// <summary>
  /// Reads and writes test files in both the analysis document form and the test document form.
  /// </summary>
  internal interface IDocumentParser
  {
     /// <summary>
     /// Opens the specified file path.
     /// </summary>
     /// <param name="filePath">The file path.</param>
     /// <param name="machine">The machine.</param>
     /// <param name="unitService">The unit service.</param>
     /// <param name="macRepo">The mac repo.</param>
     /// <returns>Parsed document in AnalysisTestDocument format</returns>
     AnalysisTestDocument Open(string filePath, MachineInfo machine, IUnitService unitService, IMachineRepository macRepo);

     /// <summary>
     /// Opens the test.
     /// </summary>
     /// <param name="filePath">The file path.</param>
     /// <param name="machine">The machine.</param>
     /// <param name="unitService">The unit service.</param>
     /// <param name="macRepo">The mac repo.</param>
     /// <returns>Parsed document in AnalysisTestDocument format</returns>
     ITestDocument OpenTest(string filePath, MachineInfo machine, IUnitService unitService, IMachineRepository macRepo);

     /// <summary>
     /// Saves the test.
     /// </summary>
     /// <param name="analysisTestDocument">The analysis test document.</param>
     /// <param name="test">The test.</param>
     /// <param name="filePath">The file path.</param>
     /// <returns>Saves a new document with the contents of the AnalysisTestDocument and test info</returns>
     bool SaveTest(AnalysisTestDocument analysisTestDocument, ITestDocument test, string filePath);

     /// <summary>
     /// Saves the specified file name.
     /// </summary>
     /// <param name="fileName">Name of the file.</param>
     /// <param name="data">The data.</param>
     /// <returns>Boolean indicating file created</returns>
     bool Save(string fileName, AnalysisTestDocument data);
  }
}
