/*
 * Provides shared helpers for CAD export. One opens a save dialog for DXF or PDF output. The
 * others turn decimal dimension text into whole numbers with fractions rounded to the nearest
 * sixteenth. OverrideDimensionText recognises a plain number and two labelled forms, "RO - " and
 * "Frame Radius = ". For each, it rounds the number with RoundToNearestSixteenth and then formats
 * it with ConvertToFraction.
 */
using System;
using System.IO;
using System.Linq;
using System.Drawing.Drawing2D;

using System.Windows.Forms;
using System.Xml.Serialization;
using System.Globalization;

namespace TalsaVel
{
    public static class AlveVioExportCADHelper
    {
        /// <summary>
        /// Returns the dialog result. fileName and fileStream are filled only on OK, and the stream
        /// is opened only when needFileStream is true. The caller owns that stream and must close
        /// it.
        /// </summary>
        public static DialogResult OpenSaveFileDialog(out string fileName, out Stream fileStream, bool needFileStream, CADExportFileType fileType)
        {
            fileName = string.Empty;
            fileStream = null;
            // The current directory is saved here and restored after the dialog, because a file
            // dialog can change the process working directory.
            string sCurrentPath = Directory.GetCurrentDirectory();

            SaveFileDialog oSaveDialog = new SaveFileDialog();
            oSaveDialog.InitialDirectory = ".";

            // Any file type other than DXF gets the PDF filter.
            if (fileType == CADExportFileType.DXF)
            {
                oSaveDialog.Filter = "DXF files (*.dxf)|*.dxf";
            }
            else
            {
                oSaveDialog.Filter = "PDF files (*.pdf)|*.pdf";
            }

            oSaveDialog.FilterIndex = 1;
            oSaveDialog.OverwritePrompt = true;

            DialogResult drResult = oSaveDialog.ShowDialog();
            if (drResult == DialogResult.OK)
            {
                fileName = oSaveDialog.FileName;
                if (needFileStream)
                {
                    fileStream = oSaveDialog.OpenFile();
                }
            }
            Directory.SetCurrentDirectory(sCurrentPath);
            return drResult;
        }

        /// <summary>
        /// Produces "whole fraction", for example 2.375 → "2 3/8". For 2.375, the fractional part
        /// 0.375 prints as "0.375". That gives N = 3 and D = 1000, so x = 375. Euclid's loop then
        /// reduces 375/1000 by the GCD of 125 to "3/8". A zero input returns an empty string. A
        /// negative input also returns empty, because its fractional part is not above zero and its
        /// whole part is not above zero. Any exception inside the try is swallowed, and the method
        /// returns what was built so far.
        /// </summary>
        public static string ConvertToFraction(decimal input)
        {
            string output = "";
            decimal input2 = input;
            int intValue = (int)input;
            input2 = input2 - (decimal)intValue;
            try
            {
                if (input2 > decimal.Zero)
                {
                    // The invariant string "0.xxx" has two characters before the digits, so N
                    // counts the decimal places, including any trailing zeros kept by the decimal.
                    int N = input2.ToString(CultureInfo.InvariantCulture).Length - 2;
                    int D = (int)Math.Pow(10, N);

                    int x = (int)(input2 * D);

                    int a = Math.Abs(x);
                    int b = Math.Abs(D);
                    int r = 0;

                    while ((r = a % b) != 0)
                    {
                        a = b;
                        b = r;
                    }

                    output = (x / b).ToString() + "/" + (D / b).ToString();
                }

                if (intValue > 0)
                {
                    if (string.IsNullOrEmpty(output))
                    {
                        output = intValue.ToString();
                    }
                    else
                    {
                        output = intValue.ToString() + " " + output;
                    }
                }
            }
            catch (Exception)
            {
            }
            return output;
        }

        /// <summary>
        /// Scales to sixteenths, adds one half and truncates, so the input rounds half up. For
        /// example, 2.37 becomes 37.92 + 0.5 = 38.42, then 38, then 38/16 = 2.375.
        /// </summary>
        public static decimal RoundToNearestSixteenth(decimal input)
        {
            return (int)((input * 16) + (decimal).5) / (decimal)16;
        }

        public static string OverrideDimensionText(string dimensionText)
        {
            decimal input;
            string output = string.Empty;
            // output is always empty here, so this block always runs.
            if (string.IsNullOrEmpty(output) == true)
            {
                // decimal.TryParse uses the current culture here, unlike the invariant formatting
                // in ConvertToFraction.
                if (decimal.TryParse(dimensionText, out input) == true)
                {
                    input = RoundToNearestSixteenth(input);
                    output = ConvertToFraction(input);
                }
                else if (dimensionText.Contains("RO - ") == true)
                {
                    // The offsets 5 and 15 are the lengths of the markers "RO - " and "Frame
                    // Radius = ". Everything after the marker must parse as a number. For example,
                    // "RO - 36.1" rounds to 36.125 and returns "RO - 36 1/8".
                    int startIndex = dimensionText.IndexOf("RO - ") + 5;
                    if (decimal.TryParse(dimensionText.Substring(startIndex, dimensionText.Length - startIndex), out input) == true)
                    {
                        input = RoundToNearestSixteenth(input);
                        output = "RO - " + ConvertToFraction(input);
                    }
                }
                else if (dimensionText.Contains("Frame Radius = "))
                {
                    int startIndex = dimensionText.IndexOf("Frame Radius = ") + 15;
                    if (decimal.TryParse(dimensionText.Substring(startIndex, dimensionText.Length - startIndex), out input) == true)
                    {
                        input = RoundToNearestSixteenth(input);
                        output = "Frame Radius = " + ConvertToFraction(input);
                    }
                }
            }
            // An empty result means no form matched or the number failed to parse. The caller then
            // falls back to the raw text.
            return output;
        }
    }
}
