/*
 * Generates DMIS measurement programs for ISO 10360 tests by filling in template files. Each
 * Create method reads values from a test object and turns each value into one or more
 * "NAME=ASSIGN/value" lines through DMISAssignFromVariable. It then passes those lines, with a
 * template name, to DMISFileAssignParams. That method copies the template from a folder beside the
 * assembly, replaces whatever lies between its two parameter marker lines with the generated
 * assignments, and writes the result to the programs folder. Failed input checks and any failure
 * while reading or writing files come back as errGeneric; success comes back as ok.
 */
using System;
using System.IO;
using System.Text;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Globalization;

namespace MT
{
	/// <summary>
	/// Holds no state besides the two folder paths, so one instance can build any number of
	/// programs; each call reads its template afresh and writes a complete new output file.
	/// </summary>
	internal class ClassDMISMgr
	{
		#region Constants
		// Pattern to match the Section of Template File which contains ponts definition
		private const string _ParameterSection = @"(?<start>\$\$(?:.*?)Start program parameters assignment(?:.*)\s*)|(?<end>\$\$(?:.*?)End program parameters assignment(?:.*)\s*)";
		#endregion

		#region Public members
		/// <summary>
		/// Folder of the .dmi templates, relative to the assembly directory. It is concatenated as
		/// plain text between that directory and the file name, so it must begin and end with a
		/// path separator, as the default \Templates\ does.
		/// </summary>
		public string TemplatesDirPath
		{
			get { return _TemplatesDirPath; }
			set { _TemplatesDirPath = value; }
		}

		/// <summary>
		/// Output folder for generated programs, joined the same way as TemplatesDirPath. If the
		/// folder does not exist, the write throws and the call returns errGeneric.
		/// </summary>
		public string ProgramsDirPath
		{
			get { return _ProgramsDirPath; }
			set { _ProgramsDirPath = value; }
		}
		#endregion

		#region Methods

		///<summary>Instantiates the DMIS Manager</summary>
		public ClassDMISMgr() { }

		///<summary>Creates ISO10360_2 DMIS program for Manual  Reference Measurements to reference gauge</summary>
		///<param name="ISOObj">An ISO 10360-2 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<param name="FirstPlane">If true creates a DMIS program for the first reference plane</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		public ClassMT.MTResults CreateDMISProgramISO10360_2_RefM(ClassMT.ISO10360_2 ISOObj, string FileName, bool FirstPlane)
		{
			// A reference plane needs more than two points; with two or fewer, nothing is written
			// and errGeneric is returned.
			if(ISOObj.NPointsRef > 2.0)
			{
				List<string> DMISParams = new List<string>();
			
				// Lines are appended in call order, and that is the order they take inside the
				// parameter section of the generated program.
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.NPointsRef, "T_N_POINTS"));
				// FirstPlane only selects which tool name goes into T_TOOLNAME; every other
				// assignment is the same for both planes.
				if (FirstPlane)
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolNamePln1, "T_TOOLNAME"));
				else
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolNamePln2, "T_TOOLNAME"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ManualRefMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));

				// The ten motion settings from MeasurementParameters follow: four distances, then
				// three speeds and three accelerations. Every Create method ends with this same
				// block.
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));
			

				// The result code of the template step is passed straight back to the caller.
				return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2_RefM);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		///<summary>Creates ISO10360_2 DMIS program for Automatic Reference Measurements  to reference gauge</summary>
		///<param name="ISOObj">An ISO 10360-2 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<param name="FirstPlane">If true creates a DMIS program for the first reference plane</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		public ClassMT.MTResults CreateDMISProgramISO10360_2_RefA(ClassMT.ISO10360_2 ISOObj, string FileName, bool FirstPlane)
		{
			// Same point-count rule as the manual variant: more than two, or errGeneric with no
			// file written.
			if (ISOObj.NPointsRef > 2.0)
			{
				List<string> DMISParams = new List<string>();

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.NPointsRef, "T_N_POINTS"));
				// How RefPlnPnts expands depends on its runtime type in DMISAssignFromVariable; a
				// List<Point3D> of two points, for instance, gives six lines, T_POINT_X[1] through
				// T_POINT_Z[2].
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.RefPlnPnts, "T_POINT"));
				// The first plane takes the primary reference axis as T_MANPLDIR and the
				// first-plane tool; the second plane takes the secondary axis and the second-plane
				// tool.
				if (FirstPlane)
				{
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.RefPrimAxis, "T_MANPLDIR"));
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolNamePln1, "T_TOOLNAME"));
				}
				else
				{
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.RefSecondAxis, "T_MANPLDIR"));
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolNamePln2, "T_TOOLNAME"));
				}
				
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.AutoRefMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));
				
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));


				return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2_RefA);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		///<summary>Creates a DMIS Program fro ISO 10360 Test</summary>
		///<param name="ISOObj">An ISO 10360-2 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		public ClassMT.MTResults CreateDMISProgram(ClassMT.ISO10360 ISOObj, string FileName)
		{
			// The type tests run in this order and the first match wins; a null object or any
			// other type falls through to errGeneric.
			if (ISOObj is ClassMT.ISO10360_2)
				return CreateDMISProgramISO10360_2((ClassMT.ISO10360_2)ISOObj, FileName);
			else if (ISOObj is ClassMT.ISO10360_2Probe)
				return CreateDMISProgramISO10360_2Probe((ClassMT.ISO10360_2Probe)ISOObj, FileName);
			else if (ISOObj is ClassMT.ISO10360_4)
				return CreateDMISProgramISO10360_4((ClassMT.ISO10360_4)ISOObj, FileName);
			else if (ISOObj is ClassMT.ISO10360_5)
				return CreateDMISProgramISO10360_5((ClassMT.ISO10360_5)ISOObj, FileName);
		
			return ClassMT.MTResults.errGeneric;
		}

		///<summary>Gets the directory of the Class library</summary>
		///<returns>A string with Class library directory</returns>
		public string AssemblyDirectory()
		{
			// CodeBase is a file URI, so it is parsed with UriBuilder and its path unescaped (for
			// example %20 back to a space) before the directory name is taken.
			string codeBase = Assembly.GetExecutingAssembly().CodeBase;
			UriBuilder uri = new UriBuilder(codeBase);
			string path = Uri.UnescapeDataString(uri.Path);
			return Path.GetDirectoryName(path);
		}

		#endregion

		#region Local Methods

		///<summary>Imports a DMIS Template assigning parameters obtained from parameters array</summary>
		///<param name="Params">An array of strings with assigning parameters</param>
		///<param name="TempFileName">A atring containing the name of the template file</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		private ClassMT.MTResults DMISFileAssignParams(string[] Params, string FileName, string TempFileName)
		{
			// Any exception from reading the template or writing the program, such as a missing
			// file or folder, is caught below and turned into errGeneric.
			try
			{
				StringBuilder fileText = new StringBuilder();
				// The template path is the assembly directory, the templates folder and the
				// template name joined as plain strings.
				string[] DMISTemplate = File.ReadAllLines(AssemblyDirectory() + _TemplatesDirPath + TempFileName);
				string line = "";
				int ParamsStart = -1;
				int ParamsEnd = -1;
				int i;
				// Single pass over the template. Lines before the first marker are copied, then
				// the first marker is copied and followed by a separator comment. Lines after it
				// are skipped, and the loop stops at the second marker.
				for (i= 0; i < DMISTemplate.Length; i++)
				{
					line = DMISTemplate[i];
					// The pattern is not anchored and is applied case-insensitively, so a $$ line
					// containing Start or End program parameters assignment anywhere counts. Which
					// alternative matched is not checked, only whether this is the first or second
					// match.
					Match PtsMatch = Regex.Match(line, _ParameterSection, RegexOptions.IgnoreCase);
					if (PtsMatch.Success)
					{
						// A match after the opening one closes the section. The break leaves
						// ParamsEnd on that line, so the copy below starts with the closing marker
						// itself.
						if (ParamsStart > -1)
						{
							ParamsEnd = i;
							break;
						}
						if (ParamsStart == -1)
						{
							ParamsStart = i;
							// The opening marker is written here only once; the test at the bottom
							// of the loop no longer copies lines because ParamsStart is now set.
							fileText.Append(line + "\r\n");
							fileText.Append("$$--------------------------------------------\r\n");
						}
					}
					
					// Only lines before the opening marker are copied in this loop; the template's
					// own content between the markers is dropped and replaced by Params.
					if(ParamsStart == -1)
						fileText.Append(line + "\r\n");
				}
				// Both markers are required; a template with one or none writes nothing and
				// returns errGeneric. An empty Params still produces a section made of the opening
				// marker and two separator lines.
				if (ParamsStart > -1 && ParamsEnd > -1)
				{
					foreach (string l in Params)
					{
						fileText.Append(l + "\r\n");
					}
					fileText.Append("$$--------------------------------------------\r\n");

					// Copies from the closing marker to the end of the template, so everything
					// after the section is kept unchanged.
					for (i = ParamsEnd; i < DMISTemplate.Length; i++)
					{
						fileText.Append(DMISTemplate[i] + "\r\n");
					}
        
					// Lines are joined with CR LF whatever the template's own line endings; an
					// existing program with the same name is overwritten.
					File.WriteAllText(AssemblyDirectory() + _ProgramsDirPath + FileName, fileText.ToString());
					return ClassMT.MTResults.ok;
				}
				else
					return ClassMT.MTResults.errGeneric;
			}
			catch
			{
				return ClassMT.MTResults.errGeneric;
			}
		}

		///<summary>Converts a double to a string in plain (non scientific) notation</summary>
		///<param name="value">A double value</param>
		///<param name="formatInfo">A rappresentation form in an outline that contains specific formatting information for floating point data</param>
		///<returns>A string with the formatted value</returns>
		private string ToFloatingPointString(double value, NumberFormatInfo formatInfo)
		{
			// Splits exponent notation into sign, leading digits, fraction digits and exponent.
			// The lazy tail followed by 0* keeps trailing fraction zeros out of tail, and
			// ExplicitCapture stops the unnamed group from capturing.
			Regex SrcRegex = new Regex(
				@"^(?<sign>-?)(?<head>\d+)(\.(?<tail>\d*?)0*)?E(?<exponent>[+\-]\d+)$",
				RegexOptions.ExplicitCapture
				| RegexOptions.CultureInvariant
				| RegexOptions.IgnoreCase
				);
			// The round-trip format writes most values in plain form but switches to exponent
			// form, such as 1.5E-05 or 1E+16, for very small or large ones. Only that exponent
			// form matches the pattern and gets rewritten.
			string StrayValue = value.ToString("r", NumberFormatInfo.InvariantInfo);
			Match SrcMatch = SrcRegex.Match(StrayValue);
			// A value already in plain form is returned as formatted, with the invariant '.'
			// rather than formatInfo's separator.
			if (SrcMatch.Success)
			{
				// Floating point NaN, +/-Inf don't match and won't show here.
				int exponent = int.Parse(SrcMatch.Groups["exponent"].Value, NumberStyles.Integer, NumberFormatInfo.InvariantInfo);

				// Capacity covers the original text plus one padding zero per unit of exponent.
				StringBuilder DestBuilder = new StringBuilder(StrayValue.Length + Math.Abs(exponent));
				DestBuilder.Append(SrcMatch.Groups["sign"].Value);

				// A positive exponent moves the point right through the fraction digits. Example:
				// 1.2345E+20 has tail 2345 and exponent 20, so 16 zeros are appended, giving
				// 123450000000000000000.
				if (exponent >= 0)
				{
					DestBuilder.Append(SrcMatch.Groups["head"].Value);
					string tail = SrcMatch.Groups["tail"].Value;

					// When the fraction is longer than the shift, the point lands inside it:
					// 1.2345678901234567E+15 has a 16-digit tail, so 15 digits go before the
					// separator and 1234567890123456.7 results.
					if (exponent < tail.Length)
					{
						DestBuilder.Append(tail, 0, exponent);
						DestBuilder.Append(formatInfo.NumberDecimalSeparator);
						DestBuilder.Append(tail, exponent, tail.Length - exponent);
					}
					else
					{
						DestBuilder.Append(tail);
						DestBuilder.Append('0', exponent - tail.Length);
					}
				}
				else // exponent < 0
				{
					// A negative exponent gives a leading 0, the separator and exponent-minus-one
					// zeros before the digits. Example: 1.5E-05 gives 0, '.', four zeros, 1 and 5,
					// that is 0.000015.
					DestBuilder.Append('0');
					DestBuilder.Append(formatInfo.NumberDecimalSeparator);
					DestBuilder.Append('0', -exponent - 1);
					DestBuilder.Append(SrcMatch.Groups["head"].Value);
					DestBuilder.Append(SrcMatch.Groups["tail"].Value);
				}

				StrayValue = DestBuilder.ToString();
			}
			return StrayValue;
		}

		///<summary>Converts a data to a DMIS program assignment string</summary>
		///<param name="Var">A data</param>
		///<param name="Name">A string with the assignment name</param>
		///<returns>An array of strings with the DMIS assignment lines</returns>
		private string[] DMISAssignFromVariable(object Var, string Name)
		{
			// Chooses the output form by runtime type; the tests run in order and the first match
			// decides. Lists give one line per element with 1-based indexes, and an empty list
			// gives no lines at all.
			List<string> ParamsList = new List<string>();
			// Doubles go through ToFloatingPointString with the invariant format, so exponent form
			// is spelled out in plain digits with a '.' separator. Example: 0.00002 named T_TMPEXP
			// gives T_TMPEXP=ASSIGN/0.00002.
			if (Var is double)
			{
				double Val = 0;
				IConvertible Conv = Var as IConvertible;
				if (Conv != null)
				{
					Val = Conv.ToDouble(null);
				}
				ParamsList.Add(Name + "=ASSIGN/" + ToFloatingPointString(Val, CultureInfo.InvariantCulture.NumberFormat));
			}
			else if (Var is bool)
			{
				bool Val = false;
				IConvertible Conv = Var as IConvertible;
				if (Conv != null)
				{
					Val = Conv.ToBoolean(null);
				}
				// Booleans become the logical literals .TRUE. and .FALSE.
				if (Val)
					ParamsList.Add(Name + "=ASSIGN/.TRUE.");
				else
					ParamsList.Add(Name + "=ASSIGN/.FALSE.");
			}
			else if (Var is List<double>)
			{
				List<double> Val = (List<double>)Var;
				// Example: a list {10, 20.5} named T_LEN_BI gives T_LEN_BI[1]=ASSIGN/10 and
				// T_LEN_BI[2]=ASSIGN/20.5.
				for(int i = 0; i < Val.Count; i++)
					ParamsList.Add(Name + "[" + (i + 1).ToString() + "]=ASSIGN/" + ToFloatingPointString(Val[i], CultureInfo.InvariantCulture.NumberFormat));
			}
			else if (Var is List<string>)
			{
				List<string> Val = (List<string>) Var;
				for (int i = 0; i < Val.Count; i++)
					ParamsList.Add(Name + "[" + (i + 1).ToString() + "]=ASSIGN/'" + Val[i].ToString() + "'");
			}
			else if (Var is List<ClassMT.Direction3D>)
			{
				List<ClassMT.Direction3D> Val = (List<ClassMT.Direction3D>)Var;
				// Each direction adds three lines, with the component as a name suffix and the
				// list position as index: NAME_X[1], NAME_Y[1] and NAME_Z[1] for the first, taken
				// from I, J and K.
				for (int i = 0; i < Val.Count; i++)
				{
					ParamsList.Add(Name + "_X[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].I, CultureInfo.InvariantCulture.NumberFormat));
					ParamsList.Add(Name + "_Y[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].J, CultureInfo.InvariantCulture.NumberFormat));
					ParamsList.Add(Name + "_Z[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].K, CultureInfo.InvariantCulture.NumberFormat));
				}
			}
			else if (Var is List<ClassMT.Point3D>)
			{
				List<ClassMT.Point3D> Val = (List<ClassMT.Point3D>)Var;
				// Points use the same suffix-and-index layout, taken from X, Y and Z.
				for (int i = 0; i < Val.Count; i++)
				{
					ParamsList.Add(Name + "_X[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].X, CultureInfo.InvariantCulture.NumberFormat));
					ParamsList.Add(Name + "_Y[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].Y, CultureInfo.InvariantCulture.NumberFormat));
					ParamsList.Add(Name + "_Z[" + (i + 1) + "]=ASSIGN/" + ToFloatingPointString(Val[i].Z, CultureInfo.InvariantCulture.NumberFormat));
				}
			}
			else if (Var is ClassMT.Direction3D)
			{
				ClassMT.Direction3D Val = (ClassMT.Direction3D)Var;
				// A single direction is written as a three-element array indexed 1 to 3 for I, J
				// and K, unlike lists, which use _X/_Y/_Z suffixes.
				ParamsList.Add(Name + "[1]=ASSIGN/" + ToFloatingPointString(Val.I, CultureInfo.InvariantCulture.NumberFormat));
				ParamsList.Add(Name + "[2]=ASSIGN/" + ToFloatingPointString(Val.J, CultureInfo.InvariantCulture.NumberFormat));
				ParamsList.Add(Name + "[3]=ASSIGN/" + ToFloatingPointString(Val.K, CultureInfo.InvariantCulture.NumberFormat));
			}
			else if (Var is ClassMT.Point3D)
			{
				ClassMT.Point3D Val = (ClassMT.Point3D)Var;
				ParamsList.Add(Name + "[1]=ASSIGN/" + ToFloatingPointString(Val.X, CultureInfo.InvariantCulture.NumberFormat));
				ParamsList.Add(Name + "[2]=ASSIGN/" + ToFloatingPointString(Val.Y, CultureInfo.InvariantCulture.NumberFormat));
				ParamsList.Add(Name + "[3]=ASSIGN/" + ToFloatingPointString(Val.Z, CultureInfo.InvariantCulture.NumberFormat));
			}
			else if (Var is string)
			{
				// A plain string is quoted like the list elements above.
				ParamsList.Add(Name + "=ASSIGN/'" + Var.ToString() + "'");
			}
			else
			{
				// Everything else, including the int counts from the ISO10360_2 method, is written
				// through its own ToString without quotes.
				ParamsList.Add(Name + "=ASSIGN/" + Var.ToString());
			}
			return ParamsList.ToArray();
		}

		///<summary>Creates ISO10360_2 DMIS program</summary>
		///<param name="ISOObj">An ISO 10360-2 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		private ClassMT.MTResults CreateDMISProgramISO10360_2(ClassMT.ISO10360_2 ISOObj, string FileName)
		{
			// Needs at least one length in either list and a positive repetition count; otherwise
			// errGeneric is returned and nothing is written.
			if ((ISOObj.UniDirLengths.Count > 0 || ISOObj.BiDirLengths.Count > 0) && ISOObj.NRepetitions > 0)
			{
				List<string> DMISParams = new List<string>();

				// A side-step gauge leaves out the unidirectional lengths and T_USE2AXIS and adds
				// T_SIDEOFFSET instead; both variants share every other line.
				if(!ISOObj.SideStepGauge)
				{
					// The count comes before the array so the program gets the size of T_LEN_UNI;
					// with an empty list it is 0 and no T_LEN_UNI lines follow.
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.UniDirLengths.Count, "T_N_LEN_UNI"));
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.UniDirLengths, "T_LEN_UNI"));
				}
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.BiDirLengths.Count, "T_N_LEN_BI"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.BiDirLengths, "T_LEN_BI"));
				// The orientation's primary direction becomes T_DIRECTION here, and its secondary
				// direction becomes T_SAFEDIR further down.
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.Orientation.PrimaryDir, "T_DIRECTION"));
				
				if(ISOObj.SideStepGauge)
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SideOffset, "T_SIDEOFFSET"));

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.NRepetitions, "T_N_REPETITION"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SafeDistance, "T_SAFEH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.Orientation.SecondaryDir, "T_SAFEDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.RefPrimAxis, "T_PRIMAXIS"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.RefSecondAxis, "T_SECAXIS"));
				
				if(!ISOObj.SideStepGauge)
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.UseTwoRefPlanes, "T_USE2AXIS"));

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolName, "T_TOOLNAME"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ProgramMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));
				
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));

				// A side-step gauge with SideTakeAllFirst uses the Side2 template, a side-step
				// gauge without it uses Side, and an ordinary gauge uses the plain ISO10360_2
				// template.
				if (ISOObj.SideStepGauge)
				{
					if (ISOObj.SideTakeAllFirst)
						return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2_Side2);
					else
						return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2_Side);
				}
				else
					return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		///<summary>Creates ISO10360_2Probe DMIS program</summary>
		///<param name="ISOObj">An ISO 10360-2 Probe test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		private ClassMT.MTResults CreateDMISProgramISO10360_2Probe(ClassMT.ISO10360_2Probe ISOObj, string FileName)
		{
			// More than three points and a positive sphere diameter are required; otherwise
			// errGeneric is returned.
			if (ISOObj.NPoints > 3 && ISOObj.SphDiam > 0.0)
			{
				List<string> DMISParams = new List<string>();

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.NPoints, "T_N_POINTS"));
				// The template receives a radius, not a diameter: a diameter of 25 is written as
				// T_ART_RAD=ASSIGN/12.5.
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphDiam * 0.5, "T_ART_RAD"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolName, "T_TOOLNAME"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolDir, "T_TOOLDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemDir, "T_STEMDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphBounding, "T_SPHBOUNDING"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemAvoidZone, "T_STEMAVOIDZONE"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ProgramMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));

				return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_2Probe);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		///<summary>Creates ISO10360_4 DMIS program</summary>
		///<param name="ISOObj">An ISO 10360-4 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		private ClassMT.MTResults CreateDMISProgramISO10360_4(ClassMT.ISO10360_4 ISOObj, string FileName)
		{
			// Only the sphere diameter is checked; this test writes no point count.
			if(ISOObj.SphDiam > 0.0)
			{
				List<string> DMISParams = new List<string>();

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphDiam * 0.5, "T_ART_RAD"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolName, "T_TOOLNAME"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolDir, "T_TOOLDIR"));
				// UseHD chooses between the two scan steps, both written under the one name
				// T_SCANSTEP.
				if(ISOObj.UseHD)
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ScanStepHD, "T_SCANSTEP"));
				else
					DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ScanStepLD, "T_SCANSTEP"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SafeDistance, "T_SAFEDIST"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemDir, "T_STEMDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphBounding, "T_SPHBOUNDING"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemAvoidZone, "T_STEMAVOIDZONE"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ProgramMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));

				return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_4);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		///<summary>Creates ISO10360_5 DMIS program</summary>
		///<param name="ISOObj">An ISO 10360-5 test instance</param>
		///<param name="FileName">A string with the DMIS program file name</param>
		///<returns>An integer specifying an error code if something went wrong, zero otherwise</returns>
		private ClassMT.MTResults CreateDMISProgramISO10360_5(ClassMT.ISO10360_5 ISOObj, string FileName)
		{
			// Only the diameter is checked here; NPoints is written as given, unlike the probe
			// test, which requires more than three.
			if (ISOObj.SphDiam > 0.0)
			{
				List<string> DMISParams = new List<string>();

				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.NPoints, "T_N_POINTS"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphDiam * 0.5, "T_ART_RAD"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolName, "T_TOOLNAME"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ToolDir, "T_TOOLDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemDir, "T_STEMDIR"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.SphBounding, "T_SPHBOUNDING"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.StemAvoidZone, "T_STEMAVOIDZONE"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.ProgramMessage, "T_FIRSTMSG"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.TermalExpCoeff, "T_TMPEXP"));
			
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Approach, "T_APPROACH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Retract, "T_RETRACT"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Search, "T_SEARCH"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Dists.Fly, "T_FLY"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaSpeed, "T_MESVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MoveSpeed, "T_POSVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanSpeed, "T_SCNVEL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MeaAcc, "T_MESACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.MovAcc, "T_POSACL"));
				DMISParams.AddRange(DMISAssignFromVariable(ISOObj.MeasurementParameters.Speeds.ScanAcc, "T_SCNACL"));

				return DMISFileAssignParams(DMISParams.ToArray(), FileName, TempISO10360_5);
			}
			else
				return ClassMT.MTResults.errGeneric;
		}

		#endregion

		#region Private Members

		private string _TemplatesDirPath = "\\Templates\\";
    
		private string _ProgramsDirPath = "\\Programs\\";
  
		#endregion
		#region Private Constants

		/// <summary>
		/// Template file names are looked up under the templates folder; each Create method picks
		/// one and DMISFileAssignParams reads it.
		/// </summary>
		private const string TempISO10360_2_RefM = "Template_ISO10360_2_RefM.dmi";

		private const string TempISO10360_2_RefA = "Template_ISO10360_2_RefA.dmi";

		private const string TempISO10360_2 = "Template_ISO10360_2.dmi";
		
		private const string TempISO10360_2_Side = "Template_ISO10360_2_Side.dmi";

		private const string TempISO10360_2_Side2 = "Template_ISO10360_2_Side2.dmi";

		private const string TempISO10360_2Probe = "Template_ISO10360_2Probe.dmi";

		private const string TempISO10360_4 = "Template_ISO10360_4.dmi";

		private const string TempISO10360_5 = "Template_ISO10360_5.dmi";

		#endregion


	}
}
