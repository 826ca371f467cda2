/*
 * Writes a compensation table from a CompensationCalculator to a text file in one of two layouts,
 * picked by CurrentFileFormat: "LEC.REN" puts values side by side in aligned columns, and
 * "LEC2.REN" stacks them as separate lists. Export asks the save dialog for a path, builds the
 * shared header and title into fields, and then dispatches to one of four writers, chosen by
 * combined versus separate forward/reverse tables and by incremental versus absolute values. Each
 * writer reads the calculator's Positions and error lists and writes the whole file at the chosen
 * path. CurrentFileFormat must be set before Export, because the writers only act on the two exact
 * format strings.
 */
using System;
using System.IO;
using System.Text;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;

namespace ErrorCompensation.Compensation
{
  /// <summary>
  /// The fields hold state for one Export call. Export fills the header, title and path, and the
  /// private writers read them, so a writer can only run after those steps in Export.
  /// </summary>
  public class LecFileExporter
  {
    private readonly CompensationCalculator m_compCal;
    /// <summary>
    /// Unit of the error values. The header shows its Symbol, but the writers concatenate the unit
    /// object itself, so its ToString output goes into the file there.
    /// </summary>
    private readonly IUnit m_errUnit;
    private readonly IModalDialogService m_modalDialogService;
    private readonly ISaveFileDialogService m_saveDlgService;
    private readonly IUnit m_targUnit;
    private readonly ITestDocument m_test;
    /// <summary>
    /// Test name without its extension, with a trailing dash. It is the prefix of the suggested
    /// file name.
    /// </summary>
    private string m_fileName;
    /// <summary>
    /// Full file path returned by the save dialog. Each writer opens its StreamWriter directly on
    /// this path.
    /// </summary>
    private string m_folderPath;
    private string m_headerInfo;
    private string m_signConvention;
    private string m_tableType;
    /// <summary>
    /// Number of decimal places used to round positions and the reference, start, end and spacing
    /// values. Error values are written with their own ToString and are not rounded.
    /// </summary>
    private int m_targetRes;
    private string m_title;
    private IStringService m_stringService;

    /// <summary>
    /// Only stores the collaborators. The calculator and test are read when Export runs, so their
    /// state at that moment is what gets written.
    /// </summary>
    public LecFileExporter(ISaveFileDialogService dlgService, CompensationCalculator compCal, ITestDocument testDoc, IUnit errUnit, IModalDialogService modalDialogService, IUnit targUnit, int targetRes, IStringService stringService)
    {
      m_compCal = compCal;
      m_test = testDoc;
      m_errUnit = errUnit;
      m_saveDlgService = dlgService;
      m_modalDialogService = modalDialogService;
      m_targUnit = targUnit;
      m_targetRes = targetRes;
      m_stringService = stringService;
    }

    /// <summary>
    /// Expected to be exactly "LEC.REN" or "LEC2.REN". It is added to the suggested file name and
    /// then compared with case-sensitive Equals in the writers, so any other value writes no file.
    /// A null value throws once a writer compares it.
    /// </summary>
    public string CurrentFileFormat { get; set; }

    public void Export()
    {
      // The extension is measured on the sanitized name but cut from the raw name. Each
      // replacement swaps one character for one underscore, so the lengths match and the Substring
      // cut lines up; for example, "Axis X.rtb" yields "Axis X".
      string testExtension = Path.GetExtension(ValidatePathForInvalidChars(m_test.Name));
      m_fileName = m_test.Name.Substring(0, m_test.Name.Length - testExtension.Length);
      m_fileName += "-";
      // Both filter entries use *.REN. The layout that gets written depends on CurrentFileFormat,
      // not on which filter entry the user picks.
      m_saveDlgService.Filter = "LEC File|*.REN|LEC2 File|*.REN";
      // For example, "Axis X-" plus "LEC.REN" suggests "Axis X-LEC.REN". The name is sanitized
      // again because CurrentFileFormat is not checked.
      string titleName = m_fileName + CurrentFileFormat;
      titleName = ValidatePathForInvalidChars(titleName);
      m_folderPath = m_saveDlgService.ShowSaveFileDialog(titleName);
      // An empty path means the dialog was cancelled, so Export returns before building any text
      // and no file is written.
      if (m_folderPath.Equals(""))
        return;

      if (m_compCal.CombinedTable)
      {
        m_tableType = m_stringService.GetString("CombinedTableWithBacklashErr");
      }
      else
      {
        m_tableType = m_stringService.GetString("SeprateFwdRevTable");
      }

      m_signConvention = string.Empty;

      // This only chooses the header label. The numbers written below are the same either way.
      if (m_compCal.SignConventionError)
      {
        m_signConvention = m_stringService.GetString("LblAsErrors");
      }
      else
      {
        m_signConvention = m_stringService.GetString("LblAsCompensation");
      }
      // Any CompensationType string other than exactly "Incremental" is labelled Absolute in the
      // header. The dispatch, however, only acts on an exact "Absolute".
      bool type = false;
      if (m_compCal.CompensationType.Equals("Incremental"))
      {
        type = true;
      }
      // Each row pads its label and its value to 30 characters each, left-aligned, so values start
      // at column 31 unless a label is longer. The test name row is followed by a blank line, and
      // the last row ends without a line break.
      m_headerInfo = String.Format("{0,-30}{1,-30}", 
        m_stringService.GetString("UI_TestName"),
        m_test.Name) + "\r\n\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("Tabletype"),
                     m_tableType) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("Compensationtype"),
                     type ? m_stringService.GetString("LblIncremental") : m_stringService.GetString("LblAbsolute")) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("UI_Analysis_CompensationResolution"),
                     m_compCal.CompensationResolution + " " + m_errUnit.Symbol) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("Signconvention"),
                     m_signConvention) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("UI_Analysis_ReferencePosition"),
                     Math.Round(m_compCal.ReferencePosition, m_targetRes) + " " + m_targUnit.Symbol) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("Compensationstart"),
                     Math.Round(m_compCal.StartPosition, m_targetRes) + " " + m_targUnit.Symbol) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("UI_Analysis_CompensationEnd"),
                     Math.Round(m_compCal.EndPosition, m_targetRes) + " " + m_targUnit.Symbol) + "\r\n" +

                     String.Format("{0,-30}{1,-30}", 
                     m_stringService.GetString("UI_Analysis_CompensationSpacing"),
                     Math.Round(m_compCal.CompensationInterval, m_targetRes) + " " + m_targUnit.Symbol);

      // Only the LEC.REN layouts insert this title. The LEC2.REN layouts put extra blank lines or
      // the backlash row there instead.
      m_title = "\r\n\r\n" + "\t\t\t" + m_stringService.GetString("UI_CompensationOutput") + "\r\n\r\n";
      // Must run after the header and title are built, because every writer reads m_headerInfo,
      // and the LEC.REN writers also read m_title.
      GenerateSeperateDateForCompensationType();
    }

    /// <summary>
    /// The four checks are separate ifs, but their conditions exclude each other, so at most one
    /// writer runs. A CompensationType other than exactly "Incremental" or "Absolute" matches none
    /// of them, and Export then ends without writing a file.
    /// </summary>
    private void GenerateSeperateDateForCompensationType()
    {
      if (!m_compCal.CombinedTable && m_compCal.CompensationType.Equals("Incremental"))
      {
        GenerateSeperateIncrementalData();
      }

      if (!m_compCal.CombinedTable && m_compCal.CompensationType.Equals("Absolute"))
      {
        GenerateSeperateAbsoluteData();
      }

      if (m_compCal.CombinedTable && m_compCal.CompensationType.Equals("Incremental"))
      {
        GenerateCombinedIncrementalData();
      }

      if (m_compCal.CombinedTable && m_compCal.CompensationType.Equals("Absolute"))
      {
        GenerateCombinedAbsoluteData();
      }
    }


    /// <summary>
    /// A combined table has one error column, taken from AbsError1, plus a backlash row. AbsError2
    /// is not read here.
    /// </summary>
    private void GenerateCombinedAbsoluteData()
    {
      // The backlash row sits between blank lines after the header. Only the combined layouts
      // include it.
      string backLash = "\r\n\r\n" + String.Format("{0,-30}{1,-30}", 
          m_stringService.GetString("BacklashError"),
        m_compCal.BacklashError + " " + m_errUnit) + "\r\n\r\n";

      if (CurrentFileFormat.Equals("LEC.REN"))
      {
        // Column widths 12, 20 and 20 match the data rows. The unit line is right-aligned to width
        // 32 (12 + 20), so the position unit sits under the position column and the error unit
        // under the error column.
        string itemHeader = 
          String.Format("{0,-12}{1,20}{2,20}", 
            m_stringService.GetString("LblTargetNumber"),
            m_stringService.GetString("AxisPosition"),
            m_stringService.GetString("Combined")) + "\r\n" +
        String.Format("{0,32}{1,20}", ("(" + m_targUnit.Symbol + ")"), "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")") + "\r\n";

        StringBuilder data = new StringBuilder();
        
        // AbsError1 is indexed by each position index, so it needs at least Positions.Count
        // entries. Row i = 0 prints target number 1, Positions[0] rounded, and AbsError1[0].
        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.AppendFormat("{0,-12}{1,20}{2,20}", (i + 1), Math.Round(m_compCal.Positions[i].Quantity, m_targetRes), m_compCal.AbsError1[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + backLash + m_title + itemHeader + data;

        // The default StreamWriter replaces any existing file at the path and writes UTF-8.
        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }

      // This layout lists all rounded positions first and then all error values under their own
      // heading. The error loop runs over AbsError1.Count on its own, so the two lists may differ
      // in length.
      if (CurrentFileFormat.Equals("LEC2.REN"))
      {
        string itemHeader = (m_stringService.GetString("AxisPosition") + "(" + m_targUnit.Symbol + ")\r\n");

        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.Append(Math.Round(m_compCal.Positions[i].Quantity, m_targetRes)).Append("\r\n");
        }

        string cpensationOutput = "\r\n" + m_stringService.GetString("UI_CompensationOutput") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder absError = new StringBuilder();

        for (int i = 0; i < m_compCal.AbsError1.Count; i++)
        {
          absError.Append(m_compCal.AbsError1[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + backLash + itemHeader + data.ToString() + cpensationOutput + absError.ToString();

        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }
    }

    /// <summary>
    /// Same two layouts as GenerateCombinedAbsoluteData, but the single error column comes from
    /// IncrError1.
    /// </summary>
    private void GenerateCombinedIncrementalData()
    {
      string backLash = "\r\n\r\n" + String.Format("{0,-30}{1,-30}", 
          m_stringService.GetString("BacklashError"),
        m_compCal.BacklashError + " " + m_errUnit) + "\r\n\r\n";

      if (CurrentFileFormat.Equals("LEC.REN"))
      {
        string itemHeader = 
          String.Format("{0,-12}{1,20}{2,20}",
          m_stringService.GetString("LblTargetNumber"), 
            m_stringService.GetString("AxisPosition"),
            m_stringService.GetString("Combined")) + "\r\n" + 
            
            String.Format("{0,32}{1,20}", ("(" + m_targUnit.Symbol + ")"), 
            "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")") + "\r\n";

        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          // IncrError1 needs at least Positions.Count entries, because it is indexed by the same
          // i.
          data.AppendFormat("{0,-12}{1,20}{2,20}", (i + 1), Math.Round(m_compCal.Positions[i].Quantity, m_targetRes), m_compCal.IncrError1[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + backLash + m_title + itemHeader + data;

        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }

      // Stacked layout: positions first, then incremental errors, each loop bounded by its own
      // list's Count.
      if (CurrentFileFormat.Equals("LEC2.REN"))
      {
        string itemHeader = (m_stringService.GetString("AxisPosition") + "(" + m_targUnit.Symbol + ")\r\n");

        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.Append(Math.Round(m_compCal.Positions[i].Quantity, m_targetRes)).Append("\r\n");
        }

        string compensationOutput = "\r\n" + m_stringService.GetString("UI_CompensationOutput") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder incrError = new StringBuilder();

        for (int i = 0; i < m_compCal.IncrError1.Count; i++)
        {
          incrError.Append(m_compCal.IncrError1[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + backLash + itemHeader + data.ToString() + compensationOutput + incrError.ToString();

        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }
    }

    /// <summary>
    /// Writes forward values from AbsError1 and reverse values from AbsError2. Separate tables
    /// carry no backlash row.
    /// </summary>
    private void GenerateSeperateAbsoluteData()
    {
      if (CurrentFileFormat.Equals("LEC.REN"))
      {
        // Four columns with widths 12, 20, 20 and 20. The unit line again starts at width 32 and
        // repeats the error unit under both direction columns.
        string itemHeader = 
          String.Format("{0,-12}{1,20}{2,20}{3,20}", 
            m_stringService.GetString("LblTargetNumber"),
            m_stringService.GetString("AxisPosition"),
            m_stringService.GetString("FwDirection"),
            m_stringService.GetString("BwDirection")) + "\r\n" +
        String.Format("{0,32}{1,20}{2,20}", ("(" + m_targUnit.Symbol + ")"), 
        "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")", "(" + m_compCal.CompensationResolution + 
        " " + m_errUnit + ")") + "\r\n";

        StringBuilder data = new StringBuilder();

        // AbsError1 and AbsError2 are both indexed by each position index, so each needs at least
        // Positions.Count entries.
        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.AppendFormat("{0,-12}{1,20}{2,20}{3,20}", (i + 1), 
            Math.Round(m_compCal.Positions[i].Quantity,m_targetRes), m_compCal.AbsError1[i].ToString(), m_compCal.AbsError2[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + m_title + itemHeader + data;

        StreamWriter outfile = new StreamWriter(m_folderPath);

        outfile.Write(finalData);
        outfile.Close();
      }

      // Writes three stacked lists: positions, forward errors and reverse errors, each under its
      // own heading. Three line breaks take the place of the title.
      if (CurrentFileFormat.Equals("LEC2.REN"))
      {
        string itemHeader = m_stringService.GetString("AxisPosition") + "(" + m_targUnit.Symbol + ")\r\n";
        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.Append(Math.Round(m_compCal.Positions[i].Quantity, m_targetRes)).Append("\r\n");
        }

        string forwardDataHeader = "\r\n" + m_stringService.GetString("FwDirection") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder fwError = new StringBuilder();

        for (int i = 0; i < m_compCal.AbsError1.Count; i++)
        {
          fwError.Append(m_compCal.AbsError1[i].ToString()).Append("\r\n");
        }

        string revDataHeader = "\r\n" + m_stringService.GetString("BwDirection") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder revError = new StringBuilder();

        for (int i = 0; i < m_compCal.AbsError2.Count; i++)
        {
          revError.Append(m_compCal.AbsError2[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + "\r\n\r\n\r\n" + itemHeader + data.ToString() + forwardDataHeader 
          + fwError.ToString() + revDataHeader + revError.ToString();

        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }
    }

    /// <summary>
    /// Mirrors GenerateSeperateAbsoluteData, with IncrError1 as the forward values and IncrError2
    /// as the reverse values.
    /// </summary>
    private void GenerateSeperateIncrementalData()
    {
      if (CurrentFileFormat.Equals("LEC.REN"))
      {
        string itemHeader = String.Format("{0,-12}{1,20}{2,20}{3,20}", 
          m_stringService.GetString("LblTargetNumber"), 
          m_stringService.GetString("AxisPosition"), 
          m_stringService.GetString("FwDirection"),
          m_stringService.GetString("BwDirection")) + "\r\n" +
        String.Format("{0,32}{1,20}{2,20}", ("(" + m_targUnit.Symbol + ")"), 
          "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")", 
          "(" + m_compCal.CompensationResolution + 
        " " + m_errUnit + ")") + "\r\n";

        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          // Needs both IncrError lists to have at least as many entries as Positions.
          data.AppendFormat("{0,-12}{1,20}{2,20}{3,20}", 
            (i + 1), 
            Math.Round(m_compCal.Positions[i].Quantity, m_targetRes), 
            m_compCal.IncrError1[i].ToString(), 
            m_compCal.IncrError2[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + m_title + itemHeader + data;

        StreamWriter outfile = new StreamWriter(m_folderPath);

        outfile.Write(finalData);
        outfile.Close();
      }

      if (CurrentFileFormat.Equals("LEC2.REN"))
      {
        string itemHeader = m_stringService.GetString("AxisPosition") + "(" + m_targUnit.Symbol + ")\r\n";

        StringBuilder data = new StringBuilder();

        for (int i = 0; i < m_compCal.Positions.Count; i++)
        {
          data.Append(Math.Round(m_compCal.Positions[i].Quantity, m_targetRes)).Append("\r\n");
        }

        string forwardDataHeader = "\r\n" + m_stringService.GetString("FwDirection") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder fwError = new StringBuilder();

        for (int i = 0; i < m_compCal.IncrError1.Count; i++)
        {
          fwError.Append(m_compCal.IncrError1[i].ToString()).Append("\r\n");
        }

        string revDataHeader = "\r\n" + m_stringService.GetString("BwDirection") + "(" + m_compCal.CompensationResolution + " " + m_errUnit + ")\r\n";
        StringBuilder revError = new StringBuilder();

        for (int i = 0; i < m_compCal.IncrError2.Count; i++)
        {
          revError.Append(m_compCal.IncrError2[i].ToString()).Append("\r\n");
        }

        string finalData = m_headerInfo + "\r\n\r\n\r\n" + itemHeader + data.ToString() + forwardDataHeader 
          + fwError.ToString() + revDataHeader + revError.ToString();

        StreamWriter outfile = new StreamWriter(m_folderPath);
        outfile.Write(finalData);
        outfile.Close();
      }
    }

    /// <summary>
    /// Replaces each character that Path.GetInvalidFileNameChars reports with an underscore, one
    /// for one, so the length stays the same. On Windows, "A/B:C" becomes "A_B_C".
    /// </summary>
    private string ValidatePathForInvalidChars(string testDocName)
    {
      foreach (char c in Path.GetInvalidFileNameChars())
      {
        testDocName = testDocName.Replace(c.ToString(), "_");
      }

      return testDocName;
    }
  }
}
