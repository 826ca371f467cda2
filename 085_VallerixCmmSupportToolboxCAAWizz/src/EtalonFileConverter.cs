/*
 * Reads a text file made of bracketed section tags, each followed by a brace-delimited block of
 * lines holding a position and an error value. ImportEXC loads every line, scans for known tags
 * and hands a [YTY] section to ReadField together with a fresh CAAData. ReadField collects the two
 * columns, derives start, end and an even pitch from the positions, sizes axis 1 on first use and
 * stores the parsed errors in its linear values. Results are reported as integer codes rather than
 * exceptions for short or unparseable position data.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    class EtalonFileConverter
    {
        /// <summary>
        /// i is the header line's index and is a local copy, so the caller's loop position does not
        /// move. The method returns 0 on success, -1 when fewer than two values are found, and -2
        /// when the first or last position cannot be parsed.
        /// </summary>
        private static int ReadField(string[] lines, int i, string parameter, CAAData caadata)
        {
            // Skips the tag line and the line after it, which is expected to open the block.
            i += 2; //Points to first coordinate
            List<string> values = new List<string>();
            List<string> errors = new List<string>();
            // A block without a closing brace runs past the end of lines and throws
            // IndexOutOfRangeException.
            while (lines[i].Contains("}") == false)
            {
                // The split uses single spaces and needs at least two tokens per line. With two
                // spaces between columns, s[1] is an empty string, which later fails to parse and
                // is stored as 0.
                string[] s = lines[i].Trim().Split(' ');
                values.Add(s[0]);
                errors.Add(s[1]);
                i++;
            }
            int dim = values.Count;
            if (dim <= 1)
            {
                return -1;  //Found to few values to calculated starting point, end point, and pitch!
            }

            double first = 0, last = 0, pitch = 0;
            try
            {
                first = Convert.ToDouble(values[0], CultureInfo.InvariantCulture);
                last = Convert.ToDouble(values[dim - 1], CultureInfo.InvariantCulture);
                // Only the first and last positions are read, and even spacing is assumed.
                // Example: positions 0, 50 and 100 give dim 3 and pitch (100 - 0) / 2 = 50.
                pitch = (last - first) / (dim - 1);
            }
            catch(Exception exc)
            {
                return -2;      //Error converting value
            }
            switch (parameter)
            {
                case "[YTY]":
                    // Axis 1 gets its size and grid only while it has no points, so a second [YTY]
                    // section keeps the grid of the first.
                    if (caadata.Axis[1].Dimension == 0)
                    {
                        caadata.Axis[1].SetDimension(dim);
                        caadata.Axis[1].SetCoordinates(first, last, pitch, 0, CAAWizzard.WPCbasedCAA_Selected, true);
                    }
                    for (int j = 0; j < dim; j++)
                    {
                        try
                        {
                            // An error value that fails to parse is stored as 0 and does not abort
                            // the section.
                            caadata.Axis[1].Linear.Values[j] = Convert.ToDouble(errors[j], CultureInfo.InvariantCulture);
                        }
                        catch (Exception e4)
                        {
                            caadata.Axis[1].Linear.Values[j] = 0;
                        }
                    }
                    break;

                case "[YTX]":
                    break;

                case "[YTZ]":
                    break;

                case "[XTY]":
                    break;

                case "[XTX]":
                    break;

                case "[XTZ]":
                    break;

                case "[ZTY]":
                    break;

                case "[ZTX]":
                    break;

                case "[ZTZ]":
                    break;

                case "[YRY]":
                    break;

                case "[YRX]":
                    break;

                case "[YRZ]":
                    break;

                case "[XRY]":
                    break;

                case "[XRX]":
                    break;

                case "[XRZ]":
                    break;

                case "[ZRY]":
                    break;

                case "[ZRX]":
                    break;

                case "[ZRZ]":
                    break;

                case "[XWY]":
                    break;

                case "[XWZ]":
                    break;

                case "[YWZ]":
                    break;

            }

            return 0;
        }

        /// <summary>
        /// Tags are matched anywhere in a line, and the first match in the chain wins. The loop
        /// also visits the block lines after a tag, because ReadField advances only its own copy of
        /// i.
        /// </summary>
        public static int ImportEXC(string path)
        {
            CAAData caadata = new CAAData(4);

            // A missing or unreadable file throws from ReadAllLines and reaches the caller.
            string[] lines = System.IO.File.ReadAllLines(path);
            for (int i = 0; i < lines.Length; i++)
            {
                if (lines[i].Contains("[YTY]"))
                {
                    ReadField(lines, i, "[YTY]", caadata);
                }
                else if (lines[i].Contains("[YTX]"))
                {

                }
                else if (lines[i].Contains("[YTZ]"))
                {

                }
                else if (lines[i].Contains("[XTY]"))
                {

                }
                else if (lines[i].Contains("[XTX]"))
                {

                }
                else if (lines[i].Contains("[XTZ]"))
                {

                }
                else if (lines[i].Contains("[ZTY]"))
                {

                }
                else if (lines[i].Contains("[ZTX]"))
                {

                }
                else if (lines[i].Contains("[ZTZ]"))
                {

                }
                else if (lines[i].Contains("[YRY]"))
                {

                }
                else if (lines[i].Contains("[YRX]"))
                {

                }
                else if (lines[i].Contains("[YRZ]"))
                {

                }
                else if (lines[i].Contains("[XRY]"))
                {

                }
                else if (lines[i].Contains("[XRX]"))
                {

                }
                else if (lines[i].Contains("[XRZ]"))
                {

                }
                else if (lines[i].Contains("[ZRY]"))
                {

                }
                else if (lines[i].Contains("[ZRX]"))
                {

                }
                else if (lines[i].Contains("[ZRZ]"))
                {

                }
                else if (lines[i].Contains("[XWY]"))
                {

                }
                else if (lines[i].Contains("[XWZ]"))
                {

                }
                else if (lines[i].Contains("[YWZ]"))
                {

                }
                else if (lines[i].Contains("[EZC]"))
                {

                }
                else if (lines[i].Contains("[EXC]"))
                {

                }
                else if (lines[i].Contains("[EYC]"))
                {

                }
                else if (lines[i].Contains("[ECC]"))
                {

                }
                else if (lines[i].Contains("[EAC]"))
                {

                }
                else if (lines[i].Contains("[EBC]"))
                {

                }
                else if (lines[i].Contains("[A0C]"))
                {

                }
                else if (lines[i].Contains("[B0C]"))
                {

                }
            }
            return 0;
        }

    }
}
