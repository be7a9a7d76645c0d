/*
 * Supports report generation on ActiveReports: the constructor reads name/value settings from
 * ZensaVik.xml into a static dictionary. Every connection-string builder reads its server and
 * database names from that dictionary, and so do the query helpers that use the default database,
 * so an instance must be constructed before any of those static methods run. The static
 * ExecuteNonQuery and ExecuteQuery overloads each open their own connection, bind parameters
 * either by derived position or by explicit name, and return the parameter collection or a filled
 * DataTable. GetInstructions reads instruction rows and appends each piece of text to a report
 * RichTextBox while recording a formatting span per piece in an instance list; it then applies all
 * spans in one pass. The remaining members read fields from an XML data source, convert strings to
 * colors, fonts, fractions and padded numbers, and set text, colors, size, position and images on
 * report controls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Xml;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.DataSources;

namespace ZensaVik
{
    /// <summary>
    /// Instance state is limited to the rich-text defaults and the span list, so two instances
    /// format independently. The configuration dictionary and the negative-value list are static
    /// and shared by every instance.
    /// </summary>
    public class ZensaVik
    {
/*
 * Begin RichText Settings
 */
        public class RTFormatting
        {  
            /// <summary>
            /// Each RTFormatting records one appended span of text with its style.
            /// ApplyRTFormatting and ClearRTFormatting match spans to a control by this Name, so
            /// controls that share a name also share spans.
            /// </summary>
            public string ControlName;
            /// <summary>
            /// Start and Length are character offsets into the control's Text, measured when the
            /// text was appended. Changing Text afterwards without rebuilding the list leaves them
            /// at the old positions.
            /// </summary>
            public int Start;
            public int Length;
            public FontFamily FontFamily;
            public float FontSize;
            public FontStyle FontStyle;
            public Color ForeColor;
            public Color BackColor;
        }

        /// <summary>
        /// Only SetRTDefaults assigns this field, so until then it holds default(FontStyle), which
        /// is Regular.
        /// </summary>
        private FontStyle objDefaultFontStyle;
        /// <summary>
        /// These defaults fill any formatting column that GetFormatting can't read and style the
        /// delimiter and separator text. SetRTDefaults replaces them on this instance only.
        /// </summary>
        private FontFamily objDefaultFontFamily = new FontFamily("Arial");
        private float fltDefaultFontSize = 8;
        private Color objDefaultForeColor = Color.FromName("Black");
        private Color objDefaultBackColor = Color.FromName("Transparent");
        /// <summary>
        /// The delimiter goes between a row's Name and its value, and the separator follows each
        /// row. GetInstructions removes the trailing separator using this field's length at that
        /// moment.
        /// </summary>
        private string sInstructionDelimiter = " = ";
        private string sInstructionSeparator = ", ";

        /// <summary>
        /// Spans accumulate in append order for all controls. ApplyRTFormatting replays them in
        /// that order, so where two spans overlap the later one's style wins.
        /// </summary>
        private List<RTFormatting> arrRTFormatting = new List<RTFormatting>();
/*
 * End RichText Settings
 */

/*
 * Begin Class Functions
 */

        //This function is the constructor, so-to-speak, for the class to populate the config variables.
        public ZensaVik()
        {
            // Settings are read from ZensaVik.xml, resolved against the current working directory.
            // Each Setting needs a Name and a Value child, or indexing [0] throws.
            XmlDocument xmlConfig = new XmlDocument();
            // With XmlResolver set to null, Load does not fetch external DTDs or entities
            // referenced by the file.
            xmlConfig.XmlResolver = null;
            xmlConfig.Load("ZensaVik.xml");
            // GetElementsByTagName searches the whole document at any depth, so every Setting
            // element counts wherever it sits.
            XmlNodeList xmlSettings = xmlConfig.GetElementsByTagName("Setting");

            foreach (XmlNode node in xmlSettings)
            {
                // GetElementsByTagName returns only elements, so the cast to XmlElement holds for
                // each node.
                XmlElement setting = (XmlElement)node;
                string settingName = setting.GetElementsByTagName("Name")[0].InnerText;
                string settingValue = setting.GetElementsByTagName("Value")[0].InnerText;
                // A repeated Name overwrites the earlier value. Because arrConfig is static, each
                // new instance re-reads the file and replaces values from earlier loads, while
                // keys that are absent from the new file remain.
                if (arrConfig.ContainsKey(settingName))
                {
                    arrConfig[settingName] = settingValue;
                }
                else
                {
                    arrConfig.Add(settingName, settingValue);
                }
            }
        }
/*
 * End Class Functions
 */

/*
 * Begin Rich Text Support Functions
 */
        public void AppendRichText(ref RichTextBox ctl, string value, FontFamily fontFamily, float fontSize, FontStyle fontStyle, Color foreColor, Color backColor) 
        {
            // Text is appended first, so Start comes from the new length. With "abc" already
            // present and value "de", Text becomes "abcde", Start is 5 - 2 = 3 and Length is 2. No
            // formatting is applied here; that waits for ApplyRTFormatting.
            ctl.Text += value;
            RTFormatting objRTFormatting = new RTFormatting();
            objRTFormatting.ControlName = ctl.Name;
            objRTFormatting.Start = ctl.Text.Length - value.Length;
            objRTFormatting.Length = value.Length;
            objRTFormatting.FontFamily = fontFamily;
            objRTFormatting.FontSize = fontSize;
            objRTFormatting.FontStyle = fontStyle;
            objRTFormatting.ForeColor = foreColor;
            objRTFormatting.BackColor = backColor;
            this.arrRTFormatting.Add(objRTFormatting);
        }

        /// <summary>
        /// Replays every recorded span for this control by selecting its range and setting the
        /// font, fore color and back color; spans of other controls are skipped. Call it once the
        /// text is complete, because the offsets assume the Text as it stood when each span was
        /// recorded.
        /// </summary>
        public void ApplyRTFormatting(ref RichTextBox ctl) 
        {
            for (int i = 0; i <= this.arrRTFormatting.Count - 1; i++)
            {
                if (this.arrRTFormatting[i].ControlName == ctl.Name)
                {
                    ctl.SelectionStart = this.arrRTFormatting[i].Start;
                    ctl.SelectionLength = this.arrRTFormatting[i].Length;
                    // A new Font is built for each span from its family, size and style, while the
                    // FontFamily object itself is shared with the span.
                    ctl.SelectionFont = new Font(this.arrRTFormatting[i].FontFamily, this.arrRTFormatting[i].FontSize, this.arrRTFormatting[i].FontStyle);
                    ctl.SelectionColor = this.arrRTFormatting[i].ForeColor;
                    ctl.SelectionBackColor = this.arrRTFormatting[i].BackColor;
                }
            }
        }

        /// <summary>
        /// Clears the control and removes only its own spans, leaving spans of other controls in
        /// the list. GetInstructions, by contrast, empties the whole list.
        /// </summary>
        public void ClearRTFormatting(ref RichTextBox ctl) 
        {
            string sName = ctl.Name;
            ctl.Clear();
            this.arrRTFormatting.RemoveAll(delegate(RTFormatting item) {return item.ControlName == sName; });
        }
/*
 * End Rich Text Support Functions
 */


/*
 * Begin Helper Functions
 */
        public static string Dec2Frac(string value, int precisionLevel)
        {
            // Rounds the fractional part of value to the nearest j/precisionLevel, reduces it, and
            // joins it to the whole part with a hyphen. For "2.375" with precisionLevel 8: whole
            // part 2, fraction 0.375; 3/8 is exact and GCD(3,8) is 1, so the result is "2-3/8".
            decimal decDecimal;
            decimal decDifference;
            // The starting minimum is larger than any possible gap, so j = 1 always becomes the
            // first candidate. The strict less-than below keeps the smaller numerator on ties.
            decimal decMin = 99999;
            int intNumerator = 0;

            // Only the first '.' is considered. A string without one is returned unchanged at the
            // end, so "3" stays "3".
            int i = value.IndexOf(".");
            if (i != -1)
            {
                int intWhole;
                // A leading dot, as in ".25", leaves no whole part to parse, so the whole string
                // is parsed as the fraction 0.25.
                if (i == 0)
                {
                    intWhole = 0;
                    decDecimal = Decimal.Parse(value);
                }
                else
                {
                    // The whole part keeps its sign ("-1.5" gives -1), but the fraction parsed
                    // from ".5" is always positive, so the sign is read again from the text later.
                    // A non-numeric part makes Int32.Parse or Decimal.Parse throw FormatException.
                    intWhole = Int32.Parse(value.Substring(0, i));
                    decDecimal = Decimal.Parse(value.Substring(i));
                }

                // A zero fraction, as in "4.00", returns the whole part alone: "4".
                if (decDecimal != 0)
                {
                    for (int j = 1; j <= precisionLevel; j++)
                    {
                        // This is the gap between the fraction and j/precisionLevel. For 0.3 with
                        // 8, 2/8 = 0.25 gives a gap of 0.05 and 3/8 = 0.375 gives 0.075, so j = 2
                        // wins.
                        decDifference = Math.Abs(decDecimal - Convert.ToDecimal(j) / precisionLevel);
                        if (decDifference < decMin)
                        {                
                            intNumerator = j;
                            decMin = Math.Abs(decDecimal - Convert.ToDecimal(j) / precisionLevel);
                        }
                    }

                    // When the nearest step is precisionLevel/precisionLevel, the fraction rounds
                    // up to a whole unit: "0.96" with 8 is nearest to 8/8, so the result is "1". A
                    // leading minus moves the whole part away from zero instead, so "-2.96" gives
                    // "-3".
                    if (intNumerator == precisionLevel)
                    {
                        return (value.Trim().StartsWith("-") ? intWhole - 1 : intWhole + 1).ToString();
                    }

                    // Dividing both terms by their GCD reduces the fraction: 6/8 has GCD 2 and
                    // becomes 3/4.
                    int intReducedNumerator = intNumerator / GreatestCommonDivisor(intNumerator, precisionLevel);
                    int intReducedDenominator = precisionLevel / GreatestCommonDivisor(intNumerator, precisionLevel);

                    // A zero whole part drops the hyphen form. The minus sign is restored from the
                    // text because Int32.Parse("-0") is 0, so "-0.5" with 8 gives "-1/2".
                    if (intWhole == 0)
                    {
                        return (value.Trim().StartsWith("-") ? "-" : "") + intReducedNumerator.ToString() + '/' + intReducedDenominator.ToString();
                    }
                    else
                    {
                        // A negative whole part carries its own sign, so "-1.5" with 8 gives
                        // "-1-1/2".
                        return intWhole + "-" + intReducedNumerator + '/' + intReducedDenominator;
                    }
                }
                else
                {
                    return intWhole.ToString();
                }
            }
            else
            {
                return value;
            }
        }

        //ExecuteNonQuery overrides, will return the SqlParameterCollection for the command executed, for use usually in retrieving output parameters
        public static SqlParameterCollection ExecuteNonQuery(string procedureName)
        {
            // Runs procedureName as a stored procedure with no parameters on the database mapped
            // to "Milenix", which requires the static settings to be loaded. The connection is
            // opened and disposed inside the using block, so each call gets its own connection.
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                // With no parameters added, the returned collection is empty. It is returned while
                // the using block disposes the connection, and its values stay readable after the
                // connection closes.
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Like the first overload, but commandType decides how queryString is read;
        /// CommandType.Text runs it as SQL. No parameters are added, so the text must not reference
        /// any.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string queryString, CommandType commandType)
        {
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Like the first overload, but it uses the caller's connection string instead of the
        /// configured one.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string procedureName, string connectionString)
        {
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Uses the caller's command type and connection string, still without binding any
        /// parameters.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string queryString, CommandType commandType, string connectionString)
        {
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Binds parameterValues by position to the parameters the server reports for the
        /// procedure.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string procedureName, object[] parameterValues)
        {
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                // The connection must be open before DeriveParameters, which asks the server for
                // the procedure's parameter list.
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;

                // DeriveParameters fills the command with the procedure's declared parameters,
                // including a return-value entry. The loop assigns values only to entries marked
                // Input or InputOutput, so ReturnValue and Output entries get none but still come
                // back in the returned collection.
                SqlCommandBuilder.DeriveParameters(objCommand);
                for (i = 0; i < objCommand.Parameters.Count; i++)
                {
                    if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                    {
                        // x counts consumed values separately from i, so the return-value entry at
                        // the front takes no value: for a procedure with @A and @C, values {1, 3}
                        // go to @A and @C. Fewer values than such parameters makes
                        // parameterValues[x] throw IndexOutOfRangeException; extra values are
                        // ignored.
                        objCommand.Parameters[i].Value = parameterValues[x];
                        x++;
                    }
                }
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// When names are given, each name pairs with the value at the same index. When names is
        /// null, it falls back to the positional binding of the previous overload.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string procedureName, string[] parameterNames, object[] parameterValues)
        {
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    SqlCommandBuilder.DeriveParameters(objCommand);
                    for (i = 0; i < objCommand.Parameters.Count; i++)
                    {
                        if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                        {
                            objCommand.Parameters[i].Value = parameterValues[x];
                            x++;
                        }
                    }
                }
                else
                {
                    // Parameters here are created with SqlParameter(name, value), which leaves
                    // Direction as Input, so no output values come back on this path.
                    // parameterValues must be at least as long as parameterNames.
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Like the previous overload, except that positional binding runs only for stored
        /// procedures. With null names and any other command type, no parameters are added and
        /// parameterValues is never read.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string queryString, string[] parameterNames, object[] parameterValues, CommandType commandType)
        {
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    // DeriveParameters throws InvalidOperationException for any command type other
                    // than StoredProcedure, which is why this check comes first.
                    if (commandType == CommandType.StoredProcedure)
                    {
                        SqlCommandBuilder.DeriveParameters(objCommand);
                        for (i = 0; i < objCommand.Parameters.Count; i++)
                        {
                            if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                            {
                                objCommand.Parameters[i].Value = parameterValues[x];
                                x++;
                            }
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// Same binding rules as the three-argument named overload, but on a caller-supplied
        /// connection string.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string procedureName, string[] parameterNames, object[] parameterValues, string connectionString)
        {
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    SqlCommandBuilder.DeriveParameters(objCommand);
                    for (i = 0; i < objCommand.Parameters.Count; i++)
                    {
                        if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                        {
                            objCommand.Parameters[i].Value = parameterValues[x];
                            x++;
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }

        /// <summary>
        /// The most general form: the caller's command type and connection string with named or
        /// positional binding. Each other ExecuteNonQuery overload behaves like a subset of this
        /// body.
        /// </summary>
        public static SqlParameterCollection ExecuteNonQuery(string queryString, string[] parameterNames, object[] parameterValues, CommandType commandType, string connectionString)
        {
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    if (commandType == CommandType.StoredProcedure)
                    {
                        SqlCommandBuilder.DeriveParameters(objCommand);
                        for (i = 0; i < objCommand.Parameters.Count; i++)
                        {
                            if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                            {
                                objCommand.Parameters[i].Value = parameterValues[x];
                                x++;
                            }
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objCommand.ExecuteNonQuery();
                return objCommand.Parameters;
            }
        }
//End ExecuteNonQuery

//Overrides available for ExecuteQuery
public static DataTable ExecuteQuery(string procedureName)
        {
            // The table is created outside the using block so it outlives the connection. Fill
            // loads the rows of the first result set into it, and the caller receives a
            // disconnected table.
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                // Fill opens a closed connection by itself, but here the connection is already
                // open, so it stays open until the using block disposes it.
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Runs queryString, read according to commandType, against the "Milenix" database without
        /// binding any parameters.
        /// </summary>
        public static DataTable ExecuteQuery(string queryString, CommandType commandType)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Runs a parameterless stored procedure on a caller-supplied connection string.
        /// </summary>
        public static DataTable ExecuteQuery(string procedureName, string connectionString)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Uses the caller's command type and connection string, without parameters.
        /// </summary>
        public static DataTable ExecuteQuery(string queryString, CommandType commandType, string connectionString)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Positional binding works as in the matching ExecuteNonQuery overload: the derived
        /// return-value entry is skipped, and the result set comes back as a table.
        /// </summary>
        public static DataTable ExecuteQuery(string procedureName, object[] parameterValues)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                SqlCommandBuilder.DeriveParameters(objCommand);
                for (i = 0; i < objCommand.Parameters.Count; i++)
                {
                    if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                    {
                        objCommand.Parameters[i].Value = parameterValues[x];
                        x++;
                    }
                }
                // The adapter runs the command as its SelectCommand only after every value is
                // bound. These query overloads return the rows only, not the parameter values.
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Named binding when names are given; otherwise derived positional binding against the
        /// stored procedure.
        /// </summary>
        public static DataTable ExecuteQuery(string procedureName, string[] parameterNames, object[] parameterValues)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    SqlCommandBuilder.DeriveParameters(objCommand);
                    for (i = 0; i < objCommand.Parameters.Count; i++)
                    {
                        if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                        {
                            objCommand.Parameters[i].Value = parameterValues[x];
                            x++;
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// With null names and a command type other than StoredProcedure, queryString runs with no
        /// parameters.
        /// </summary>
        public static DataTable ExecuteQuery(string queryString, string[] parameterNames, object[] parameterValues, CommandType commandType)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(GetFENMEROConnectionString("Milenix")))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    if (commandType == CommandType.StoredProcedure)
                    {
                        SqlCommandBuilder.DeriveParameters(objCommand);
                        for (i = 0; i < objCommand.Parameters.Count; i++)
                        {
                            if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                            {
                                objCommand.Parameters[i].Value = parameterValues[x];
                                x++;
                            }
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// Same named or positional binding for a stored procedure, on the caller's connection
        /// string.
        /// </summary>
        public static DataTable ExecuteQuery(string procedureName, string[] parameterNames, object[] parameterValues, string connectionString)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = procedureName;
                objCommand.CommandType = System.Data.CommandType.StoredProcedure;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    SqlCommandBuilder.DeriveParameters(objCommand);
                    for (i = 0; i < objCommand.Parameters.Count; i++)
                    {
                        if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                        {
                            objCommand.Parameters[i].Value = parameterValues[x];
                            x++;
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }

        /// <summary>
        /// The most general query form, combining the caller's command type and connection string
        /// with either binding path.
        /// </summary>
        public static DataTable ExecuteQuery(string queryString, string[] parameterNames, object[] parameterValues, CommandType commandType, string connectionString)
        {
            DataTable oDT = new DataTable();
            using (SqlConnection objConnection = new SqlConnection(connectionString))
            {
                SqlDataAdapter objAdapter = new SqlDataAdapter();
                int i = 0;
                int x = 0;

                objConnection.Open();
                SqlCommand objCommand = new SqlCommand();
                objCommand.Connection = objConnection;
                objCommand.CommandText = queryString;
                objCommand.CommandType = commandType;
                if (parameterNames == null) // if parameter names are not provided then attempt to grab them from the command's parameters
                {
                    if (commandType == CommandType.StoredProcedure)
                    {
                        SqlCommandBuilder.DeriveParameters(objCommand);
                        for (i = 0; i < objCommand.Parameters.Count; i++)
                        {
                            if (objCommand.Parameters[i].Direction == ParameterDirection.Input || objCommand.Parameters[i].Direction == ParameterDirection.InputOutput)
                            {
                                objCommand.Parameters[i].Value = parameterValues[x];
                                x++;
                            }
                        }
                    }
                }
                else
                {
                    for (i = 0; i < parameterNames.Length; i++)
                    {
                        SqlParameter pNext = new SqlParameter(parameterNames[i], parameterValues[i]);
                        objCommand.Parameters.Add(pNext);
                    }
                }
                objAdapter.SelectCommand = objCommand;
                objAdapter.Fill(oDT);
                return oDT;
            }
        }
//End ExecuteQuery

        public string ExecuteStringFunctions(string inputString, string functions)
        {
            // Applies a ';'-separated chain of System.String instance methods to inputString, each
            // to the result of the one before. For " abcdef" with "Trim;Substring(0,3)", Trim
            // gives "abcdef" and Substring(0,3) then gives "abc". A null or empty chain returns
            // the input unchanged.
            string outputString = "";
            string sInputString = inputString;

            if (functions != null && functions != string.Empty)
            {
                string[] arrFunctions = new string[] { };
                arrFunctions = functions.Split(';');
                for (int i = 0; i < arrFunctions.Length; i++)
                {
                    // outputString holds the bare function name. An entry without both brackets,
                    // such as "ToUpper", is used whole and invoked with null parameters.
                    outputString = arrFunctions[i];
                    object[] oParams = null;
                    if (arrFunctions[i].Contains("(") && arrFunctions[i].Contains(")"))
                    {
                        // The text between the first '(' and the first ')' is the argument list,
                        // and it is split on every comma.
                        int xBrace = arrFunctions[i].IndexOf("(");
                        int yBrace = arrFunctions[i].IndexOf(")");
                        outputString = arrFunctions[i].Substring(0, xBrace); // function to execute
                        string sParams = arrFunctions[i].Substring(xBrace + 1, yBrace - xBrace - 1); // parameters
                        string[] aParams = sParams.Split(',');
                        if (aParams.Length == 0) { oParams = null; }
                        else { oParams = new object[aParams.Length]; }

                        for (int j = 0; j < aParams.Length; j++)
                        {
                            int oInt;
                            char oChar;
                            // Arguments are typed by trial so reflection can pick the matching
                            // overload: "5" becomes int 5, "'0'" fails as an int and becomes char
                            // '0', and "\"ab\"" becomes the string ab. An unquoted single
                            // non-digit such as x becomes a char, and a single digit is always an
                            // int.
                            if (Int32.TryParse(aParams[j].ToString().Trim(), out oInt))
                            {
                                oParams[j] = oInt;
                            }
                            else if (Char.TryParse(aParams[j].ToString().Trim().Replace("'", string.Empty), out oChar))
                            {
                                oParams[j] = oChar;
                            }
                            else
                            {
                                oParams[j] = aParams[j].Trim().Replace("\"", string.Empty);
                            }
                        }
                    }
                    // Each result feeds the next call. If a call fails, StringFunctionReflection
                    // returns null and that null becomes the running value. A method that returns
                    // a non-string, such as IndexOf, makes this cast throw InvalidCastException.
                    sInputString = (string)StringFunctionReflection(sInputString, outputString.Trim(), oParams);
                }
            }
            return sInputString;
        }

        //Functions to be accessed via Business Rules FormatBinNumber and FormatLineNumber
        public static string FormatBinNumber(string binNumber)
        {
            int intOutput;
            string sBinNumber = "";
            sBinNumber = binNumber;
            // int.TryParse drops leading zeros and surrounding whitespace, so "007" gives "7" and
            // " 12 " gives "12". Non-integers such as "A12", and values beyond the Int32 range,
            // come back unchanged.
            if (int.TryParse(binNumber, out intOutput))
            {
                sBinNumber = intOutput.ToString();
            }
            return sBinNumber;
        }

        public static string FormatLineNumber(int lineNumber)
        {
            // Prefixing "000" and keeping the last three characters zero-pads to three digits. 7
            // becomes "0007" and then "007", while 1234 becomes "234", so digits above three are
            // dropped.
            string sOutput = "000" + lineNumber.ToString();
            sOutput = sOutput.Substring(sOutput.Length - 3);
            return sOutput;
        }

        public static string FormatLineNumber(int lineNumber, int lineNumberSuffix)
        {
            string sOutput = "000" + lineNumber.ToString();
            // Same padding, followed by a hyphen and the unpadded suffix: (7, 2) gives "007-2".
            sOutput = sOutput.Substring(sOutput.Length - 3) + "-" + lineNumberSuffix.ToString();
            return sOutput;
        }

        public static string FormatLineNumber(string lineNumber, string lineNumberSuffix)
        {
            // The string form pads the text as given: "12" gives "012" and an empty lineNumber
            // gives "000". Text longer than three characters keeps only its last three.
            string sOutput = "000" + lineNumber;
            sOutput = sOutput.Substring(sOutput.Length - 3) + "-" + lineNumberSuffix;
            return sOutput;
        }

        public static string FormatLineNumber(string lineNumber)
        {
            // Same three-character padding on the text, without a suffix.
            string sOutput = "000" + lineNumber;
            sOutput = sOutput.Substring(sOutput.Length - 3);
            return sOutput;
        }
//End Functions to be accessed via Business Rules

        public SortedList GetBatchesMasterSchedules(string masterScheduleName, string batchName)
        {
            // Returns the first row of GetBatchesMasterSchedules as column-name to value pairs,
            // sorted by column name. No rows give an empty list, and any rows after the first are
            // ignored.
            SortedList slOutput = new SortedList();
            SqlDataReader rdr;
            using (SqlConnection objConnection = new SqlConnection(ZensaVik.GetFENMEROConnectionString("Milenix")))
            {
                SqlCommand cmd = new SqlCommand("GetBatchesMasterSchedules", objConnection);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@MasterScheduleName", masterScheduleName);
                cmd.Parameters.AddWithValue("@BatchName", batchName);
                
                objConnection.Open();
                using (rdr = cmd.ExecuteReader())
                {
                    if (rdr.HasRows == true)
                    {
                        rdr.Read();
                        for (int i = 0; i < rdr.FieldCount; i++)
                        {
                            // SortedList.Add throws ArgumentException if two columns share a name.
                            // Values keep their provider types, with DBNull.Value for nulls.
                            slOutput.Add(rdr.GetName(i), rdr.GetValue(i));
                        }
                    }
                }
            }
            return slOutput;
        }

        public Dictionary<string, string> GetChildNodes(ref XMLDataSource xmlDS)
        {
            // Field with true returns the matching nodes as a list. Only the first node's children
            // are read, keyed by node name with their inner XML as the value.
            Dictionary<string, string> dicOutput = new Dictionary<string, string>();
            XmlNodeList xnlParent = (System.Xml.XmlNodeList)xmlDS.Field(".", true);
            foreach (XmlNode xnNext in xnlParent[0].ChildNodes)
            {
                // ChildNodes also includes text and comment nodes, named "#text" or "#comment",
                // and a repeated element name makes Dictionary.Add throw ArgumentException. With
                // no match, xnlParent[0] is null and reading ChildNodes throws
                // NullReferenceException.
                dicOutput.Add(xnNext.Name, xnNext.InnerXml);
            }
            return dicOutput;
        }

        public Dictionary<string, string> GetChildNodes(ref XMLDataSource xmlDS, string xPath)
        {
            // Same as the overload above, but it starts from xPath instead of the current node
            // ".".
            Dictionary<string, string> dicOutput = new Dictionary<string, string>();
            XmlNodeList xnlParent = (System.Xml.XmlNodeList)xmlDS.Field(xPath, true);
            foreach (XmlNode xnNext in xnlParent[0].ChildNodes)
            {
                dicOutput.Add(xnNext.Name, xnNext.InnerXml);
            }
            return dicOutput;
        }

        public Color GetColor(string value)
        {
            // Any value that can't be parsed falls back to the current default fore color, which
            // SetRTDefaults may have changed.
            Color oOutput = objDefaultForeColor;
            if (value.Contains("#"))    //HTML - #RRGGBB or #AARRGGBB
            {
                try { oOutput = ColorTranslator.FromHtml(value); }
                catch { }
            }
            else if (value.Contains(","))    //comma separated - R,G,B or A,R,G,B
            {
                try
                {
                    string[] arrTemp = value.Split(',');
                    // Three parts are read as R,G,B; any other count reads four parts as A,R,G,B,
                    // so "0,0" throws inside the try and falls back. Out-of-range numbers such as
                    // 300 make FromArgb throw ArgumentException, which is also caught.
                    if (arrTemp.Length == 3)
                    {
                        oOutput = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]));
                    }
                    else
                    {
                        oOutput = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]), int.Parse(arrTemp[3]));
                    }
                }
                catch { }
            }
            else if (Enum.IsDefined(typeof(KnownColor), value))    //known colors - 'Blue'
            {
                oOutput = Color.FromName(value);
            }
            return oOutput;
        }

        public string GetField(ref XMLDataSource xmlDS, string xPath)
        {
            // Any failure, including a null field whose ToString throws, gives an empty string.
            try { return xmlDS.Field(xPath, false).ToString(); }
            catch { return ""; }
        }

        public string GetField(ref XMLDataSource xmlDS, string xPath, string negValueReplacement)
        {
            string outputValue;
            try
            {
                outputValue = xmlDS.Field(xPath, false).ToString();
            }
            catch
            {
                outputValue = "";
            }

            // An empty or missing value also counts as negative, because arrNegOptions contains
            // the empty string, so negValueReplacement replaces it too. "n/a " matches after
            // upper-casing and trimming.
            if (IsNegOption(outputValue))
            {
                outputValue = negValueReplacement;
            }
            return outputValue;
        }

        /// <summary>
        /// This overload and the next ignore xmlDS and evaluate xPath relative to relativeNode. No
        /// match gives an empty string.
        /// </summary>
        public string GetField(ref XMLDataSource xmlDS, string xPath, XmlNode relativeNode)
        {
            XmlNode xnOutput;
            xnOutput = relativeNode.SelectSingleNode(xPath);
            return xnOutput == null ? "" : xnOutput.InnerText;
        }

        public string GetField(ref XMLDataSource xmlDS, string xPath, XmlNode relativeNode, string negValueReplacement)
        {
            XmlNode xnOutput;
            xnOutput = relativeNode.SelectSingleNode(xPath);
            // A missing node becomes "", which is itself a negative option, so the replacement is
            // returned in that case as well.
            string outputValue = xnOutput == null ? "" : xnOutput.InnerText;
            if (IsNegOption(outputValue))
            {
                outputValue = negValueReplacement;
            }
            return outputValue;
        }

        public Dictionary<string, string> GetFields(ref FieldCollection fieldCollection)
        {
            Dictionary<string, string> dicOutput = new Dictionary<string, string>();
            // The loop has no bound: it reads fields by index until an access throws, normally
            // when the index runs past the end. A field with a null Value or a repeated Name also
            // ends the read at that point.
            for (int i = 0; 1 == 1; i++)
            {
                try { dicOutput.Add(fieldCollection[i].Name, fieldCollection[i].Value.ToString()); }
                catch { break; }
            }
            return dicOutput;
        }

        public string GetControlText(ref ARControl ctl)
        {
            string sCtl;
            // Matching on the full runtime type name means only these exact ActiveReports types
            // are read. Any other control, including a subclass of one of them, gives an empty
            // string.
            switch (ctl.GetType().ToString())
            {
                case "DataDynamics.ActiveReports.Barcode":
                    Barcode pBarcode;
                    pBarcode = (Barcode)ctl;
                    sCtl = pBarcode.Text;
                    break;
                case "DataDynamics.ActiveReports.CheckBox":
                    CheckBox pCheckBox;
                    pCheckBox = (CheckBox)ctl;
                    sCtl = pCheckBox.Text;
                    break;
                case "DataDynamics.ActiveReports.Label":
                    Label pLabel;
                    pLabel = (Label)ctl;
                    sCtl = pLabel.Text;
                    break;
                case "DataDynamics.ActiveReports.RichTextBox":
                    RichTextBox pRichTextBox;
                    pRichTextBox = (RichTextBox)ctl;
                    sCtl = pRichTextBox.Text;
                    break;
                case "DataDynamics.ActiveReports.TextBox":
                    TextBox pTextBox;
                    pTextBox = (TextBox)ctl;
                    sCtl = pTextBox.Text;
                    break;
                default:
                    sCtl = "";
                    break;
            }
            return sCtl;
        }

        public System.Drawing.Image GetImage(string base64)
        {
            System.Drawing.Image oOutput = null;
            try
            {
                // Invalid base64 or image data is caught, and the method returns null.
                byte[] arrImageBytes = Convert.FromBase64String(base64);
                MemoryStream msBase64 = new MemoryStream(arrImageBytes);
                using (Image imgTemp = Image.FromStream(msBase64, true))
                {
                    // Copying into a new Bitmap detaches the result from the stream, which
                    // Image.FromStream otherwise needs kept open, so both the temporary image and
                    // the stream can be released here.
                    oOutput = new Bitmap(imgTemp);
                }
                msBase64.Close();
            }
            catch { }
            return oOutput;
        }

        /// <summary>
        /// Rebuilds ctl, which must be a RichTextBox or the cast throws, from the rows of
        /// GetReportInstructions for the given report, key, assembly instance and part sequence.
        /// The reader must expose ID, Suppress, Name, InstructionValue, Expression,
        /// NameStringFunctions and ValueStringFunctions. The ForeColor and BackColor columns for
        /// the Name, Value and Expression prefixes are also needed, because GetOrdinal throws when
        /// a column is absent.
        /// </summary>
        public void GetInstructions(string reportName, string lookUpKey, int assemblyInstance, int partSequence, ref ARControl ctl)
        {            
            int sequence = 0;

            SqlConnection objConn;
            SqlCommand objCmd;
            SqlDataReader objRdr = null;

            RichTextBox objRTB = (RichTextBox)ctl;

            objRTB.Clear(); //clear out control
            // Clearing the whole list drops the spans of every control on this instance, not just
            // ctl, so spans recorded for other controls must be applied before this call.
            arrRTFormatting.Clear();

            objConn = new SqlConnection(GetFENMEROConnectionString("Milenix"));
            // The connection is opened before the try, so a failure to open propagates without the
            // finally running. Once the connection is open, the finally closes the reader and the
            // connection even if a row fails.
            objConn.Open();
            try
            {

            objCmd = new SqlCommand("GetReportInstructions", objConn);
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.Parameters.Add(new SqlParameter("@ReportName", reportName));
            objCmd.Parameters.Add(new SqlParameter("@LookUpKey", lookUpKey));
            objCmd.Parameters.Add(new SqlParameter("@AssemblyInstance", assemblyInstance));
            objCmd.Parameters.Add(new SqlParameter("@PartSequence", partSequence));
            
            objRdr = objCmd.ExecuteReader();
            while (objRdr.Read())
            {
                // Only consecutive rows with the same ID collapse into one, since sequence holds
                // just the previous ID. A first row with ID 0 also matches the starting value and
                // is skipped.
                if (objRdr.GetInt32(objRdr.GetOrdinal("ID")) != sequence)
                {
                    // A suppressed row adds no text, but its ID is still recorded below, so its
                    // repeated rows are skipped too.
                    if (!objRdr.GetBoolean(objRdr.GetOrdinal("Suppress")))
                    {
                        //setup the different formatting when necessary
                        RTFormatting objRTFormattingName;
                        RTFormatting objRTFormattingValue;
                        RTFormatting objRTFormattingExpression;

                        // Each prefix reads its own five style columns, using instance defaults
                        // for any that can't be read; the Name pieces, for example, use
                        // NameFontFamily through NameBackColor.
                        objRTFormattingName = GetFormatting(objRdr, "Name");
                        objRTFormattingValue = GetFormatting(objRdr, "Value");
                        objRTFormattingExpression = GetFormatting(objRdr, "Expression");

                        //populate strings and formatting
                        if (objRdr.IsDBNull(objRdr.GetOrdinal("Expression"))) //if no Expression was provided
                        {                                                     //then build it from the components Name and InstructionValue
                            //Name
                            if (objRdr.IsDBNull(objRdr.GetOrdinal("NameStringFunctions")))
                            {
                                // Without an Expression, a row renders as Name, delimiter, value
                                // and separator, each as its own span. Name "Torque" and value
                                // "12" give "Torque = 12, ", with the delimiter and separator in
                                // the default style.
                                AppendRichText(ref objRTB, objRdr["Name"].ToString(), objRTFormattingName.FontFamily, objRTFormattingName.FontSize, objRTFormattingName.FontStyle, objRTFormattingName.ForeColor, objRTFormattingName.BackColor);
                            }
                            else
                            {
                                // The Name text first passes through the row's string-function
                                // chain, so "Trim;ToUpper" turns " nut" into "NUT".
                                AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["Name"].ToString(), objRdr["NameStringFunctions"].ToString()), objRTFormattingName.FontFamily, objRTFormattingName.FontSize, objRTFormattingName.FontStyle, objRTFormattingName.ForeColor, objRTFormattingName.BackColor);
                            }

                            //Delimiter
                            AppendRichText(ref objRTB, this.sInstructionDelimiter, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);

                            //Value
                            if (objRdr.IsDBNull(objRdr.GetOrdinal("ValueStringFunctions")))
                            {
                                AppendRichText(ref objRTB, objRdr["InstructionValue"].ToString(), objRTFormattingValue.FontFamily, objRTFormattingValue.FontSize, objRTFormattingValue.FontStyle, objRTFormattingValue.ForeColor, objRTFormattingValue.BackColor);
                            }
                            else
                            {
                                AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["InstructionValue"].ToString(), objRdr["ValueStringFunctions"].ToString()), objRTFormattingValue.FontFamily, objRTFormattingValue.FontSize, objRTFormattingValue.FontStyle, objRTFormattingValue.ForeColor, objRTFormattingValue.BackColor);
                            }

                            //Separator
                            AppendRichText(ref objRTB, this.sInstructionSeparator, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);
                        }
                        else
                        {
                            string sInstructionExpression;
                            sInstructionExpression = objRdr["Expression"].ToString();
                            // An Expression containing neither token is appended as one span in
                            // the Expression style; otherwise it is expanded character by
                            // character below.
                            if (objRdr["Expression"].ToString().IndexOf("[[Name]]") == -1 && objRdr["Expression"].ToString().IndexOf("[[Value]]") == -1)
                            {
                                AppendRichText(ref objRTB, sInstructionExpression, objRTFormattingExpression.FontFamily, objRTFormattingExpression.FontSize,
                                               objRTFormattingExpression.FontStyle, objRTFormattingExpression.ForeColor, objRTFormattingExpression.BackColor);
                            }
                            else
                            {

                                // The scan appends each literal character as its own span and
                                // replaces tokens with text. "[[Name]]: [[Value]]" with Name
                                // "Torque" and value "12" becomes the Name span, ':', ' ' and the
                                // value span, reading "Torque: 12".
                                for (int i = 0; i < sInstructionExpression.Length; i++)
                                {
                                    if (sInstructionExpression.Substring(i, sInstructionExpression.Length - i).StartsWith("[[Name]]"))
                                    {
                                        // Within a token, each style attribute comes from its
                                        // Expression column when that column is non-null and from
                                        // the Name columns otherwise, chosen attribute by
                                        // attribute. This separate null check is needed because
                                        // GetFormatting has already replaced null Expression
                                        // columns with defaults.
                                        FontFamily expFam = objRTFormattingExpression.FontFamily;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontFamily")))
                                        {
                                            expFam = objRTFormattingName.FontFamily;
                                        }
                                        float expFS = objRTFormattingExpression.FontSize;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontSize")))
                                        {
                                            expFS = objRTFormattingName.FontSize;
                                        }
                                        FontStyle expSty = objRTFormattingExpression.FontStyle;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontStyle")))
                                        {
                                            expSty = objRTFormattingName.FontStyle;
                                        }
                                        Color expFC = objRTFormattingExpression.ForeColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionForeColor")))
                                        {
                                            expFC = objRTFormattingName.ForeColor;
                                        }
                                        Color expBC = objRTFormattingExpression.BackColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionBackColor")))
                                        {
                                            expBC = objRTFormattingName.BackColor;
                                        }
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("NameStringFunctions")))
                                        {
                                            AppendRichText(ref objRTB, objRdr["Name"].ToString(), expFam, expFS, expSty,
                                                            expFC, expBC);
                                        }
                                        else
                                        {
                                            AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["Name"].ToString(), objRdr["NameStringFunctions"].ToString()),
                                            expFam, expFS, expSty, expFC, expBC);
                                        }
                                        // Adding the token length minus one lets the loop's own
                                        // increment move past the token: at i = 0 with "[[Name]]",
                                        // i becomes 7 and then 8, the first character after it.
                                        i += ("[[Name]]".Length) - 1;
                                    }
                                    else if (sInstructionExpression.Substring(i, sInstructionExpression.Length - i).StartsWith("[[Value]]"))
                                    {
                                        // Same per-attribute fallback as the Name token, except
                                        // that it falls back to the Value columns and renders
                                        // InstructionValue.
                                        FontFamily expFam = objRTFormattingExpression.FontFamily;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontFamily")))
                                        {
                                            expFam = objRTFormattingValue.FontFamily;
                                        }
                                        float expFS = objRTFormattingExpression.FontSize;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontSize")))
                                        {
                                            expFS = objRTFormattingValue.FontSize;
                                        }
                                        FontStyle expSty = objRTFormattingExpression.FontStyle;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontStyle")))
                                        {
                                            expSty = objRTFormattingValue.FontStyle;
                                        }
                                        Color expFC = objRTFormattingExpression.ForeColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionForeColor")))
                                        {
                                            expFC = objRTFormattingValue.ForeColor;
                                        }
                                        Color expBC = objRTFormattingExpression.BackColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionBackColor")))
                                        {
                                            expBC = objRTFormattingValue.BackColor;
                                        }
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ValueStringFunctions")))
                                        {
                                            AppendRichText(ref objRTB, objRdr["InstructionValue"].ToString(), expFam, expFS, expSty,
                                                            expFC, expBC);
                                        }
                                        else
                                        {
                                            AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["InstructionValue"].ToString(), objRdr["ValueStringFunctions"].ToString()),
                                            expFam, expFS, expSty, expFC, expBC);
                                        }
                                        i += ("[[Value]]".Length) - 1;
                                    }
                                    else
                                    {
                                        // Any character that doesn't start a token, including a
                                        // lone '[', is copied as a one-character span in the
                                        // Expression style.
                                        AppendRichText(ref objRTB, sInstructionExpression.Substring(i, 1), objRTFormattingExpression.FontFamily, objRTFormattingExpression.FontSize,
                                                       objRTFormattingExpression.FontStyle, objRTFormattingExpression.ForeColor, objRTFormattingExpression.BackColor);
                                    }
                                }
                            }
                            //Separator
                            AppendRichText(ref objRTB, this.sInstructionSeparator, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);
                        }
                    }
                    sequence = Convert.ToInt32(objRdr["ID"]); // sets us up to check that the next record is new and not a duplicate from a join
                }
            }
            }
            finally
            {
                if (objRdr != null) objRdr.Close();
                objConn.Close();
            }
            // Each rendered row ends with a separator, so removing sInstructionSeparator.Length
            // characters from a non-empty text drops the last one.
            if (objRTB.Text.Length > 0)
            {
                objRTB.Text = objRTB.Text.Substring(0, objRTB.Text.Length - this.sInstructionSeparator.Length); //remove the extra separator that was added at the end
            }
            // Formatting is applied only once the text is final, because the span offsets refer to
            // the finished text.
            ApplyRTFormatting(ref objRTB);
        }

        //depracated, not to be used.
        public void GetInstructions(ref ARControl ctl, string reportName, string lookUpKey, int assemblyInstance, int partSequence)
        {
            // Unlike the overload above, this one clears neither ctl nor the span list, so new
            // text is appended after any existing text. It never calls ApplyRTFormatting either,
            // which leaves the recorded spans for the caller to apply.
            int sequence = 0;

            SqlConnection objConn;
            SqlCommand objCmd;
            SqlDataReader objRdr = null;
            // bFirstRec becomes true on the first unsuppressed row and decides whether a trailing
            // separator is trimmed at the end.
            bool bFirstRec = false;

            RichTextBox objRTB = (RichTextBox)ctl;

            objConn = new SqlConnection(GetFENMEROConnectionString("Milenix"));
            objConn.Open();
            try
            {

            objCmd = new SqlCommand("GetReportInstructions", objConn);
            objCmd.CommandType = CommandType.StoredProcedure;
            objCmd.Parameters.Add(new SqlParameter("@ReportName", reportName));
            objCmd.Parameters.Add(new SqlParameter("@LookUpKey", lookUpKey));
            objCmd.Parameters.Add(new SqlParameter("@AssemblyInstance", assemblyInstance));
            objCmd.Parameters.Add(new SqlParameter("@PartSequence", partSequence));

            objRdr = objCmd.ExecuteReader();
            while (objRdr.Read())
            {
                // Duplicate and suppressed rows follow the same rules as in the overload above,
                // including the skip of a first row whose ID is 0.
                if (objRdr.GetInt32(objRdr.GetOrdinal("ID")) != sequence)
                {
                    if (!objRdr.GetBoolean(objRdr.GetOrdinal("Suppress")))
                    {
                        bFirstRec = true;
                        //setup the different formatting when necessary
                        RTFormatting objRTFormattingName;
                        RTFormatting objRTFormattingValue;
                        RTFormatting objRTFormattingExpression;

                        objRTFormattingName = GetFormatting(objRdr, "Name");
                        objRTFormattingValue = GetFormatting(objRdr, "Value");
                        objRTFormattingExpression = GetFormatting(objRdr, "Expression");

                        //populate strings and formatting
                        if (objRdr.IsDBNull(objRdr.GetOrdinal("Expression"))) //if no Expression was provided
                        {                                                     //then build it from the components Name and InstructionValue
                            //Name
                            if (objRdr.IsDBNull(objRdr.GetOrdinal("NameStringFunctions")))
                            {
                                AppendRichText(ref objRTB, objRdr["Name"].ToString(), objRTFormattingName.FontFamily, objRTFormattingName.FontSize, objRTFormattingName.FontStyle, objRTFormattingName.ForeColor, objRTFormattingName.BackColor);
                            }
                            else
                            {
                                AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["Name"].ToString(), objRdr["NameStringFunctions"].ToString()), objRTFormattingName.FontFamily, objRTFormattingName.FontSize, objRTFormattingName.FontStyle, objRTFormattingName.ForeColor, objRTFormattingName.BackColor);
                            }

                            //Delimiter
                            AppendRichText(ref objRTB, this.sInstructionDelimiter, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);

                            //Value
                            if (objRdr.IsDBNull(objRdr.GetOrdinal("ValueStringFunctions")))
                            {
                                AppendRichText(ref objRTB, objRdr["InstructionValue"].ToString(), objRTFormattingValue.FontFamily, objRTFormattingValue.FontSize, objRTFormattingValue.FontStyle, objRTFormattingValue.ForeColor, objRTFormattingValue.BackColor);
                            }
                            else
                            {
                                AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["InstructionValue"].ToString(), objRdr["ValueStringFunctions"].ToString()), objRTFormattingValue.FontFamily, objRTFormattingValue.FontSize, objRTFormattingValue.FontStyle, objRTFormattingValue.ForeColor, objRTFormattingValue.BackColor);
                            }

                            //Separator
                            AppendRichText(ref objRTB, this.sInstructionSeparator, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);
                        }
                        else
                        {
                            string sInstructionExpression;
                            sInstructionExpression = objRdr["Expression"].ToString();
                            if (objRdr["Expression"].ToString().IndexOf("[[Name]]") == -1 && objRdr["Expression"].ToString().IndexOf("[[Value]]") == -1)
                            {
                                AppendRichText(ref objRTB, sInstructionExpression, objRTFormattingExpression.FontFamily, objRTFormattingExpression.FontSize,
                                               objRTFormattingExpression.FontStyle, objRTFormattingExpression.ForeColor, objRTFormattingExpression.BackColor);
                            }
                            else
                            {

                                for (int i = 0; i < sInstructionExpression.Length; i++)
                                {
                                    if (sInstructionExpression.Substring(i, sInstructionExpression.Length - i).StartsWith("[[Name]]"))
                                    {
                                        FontFamily expFam = objRTFormattingExpression.FontFamily;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontFamily")))
                                        {
                                            expFam = objRTFormattingName.FontFamily;
                                        }
                                        float expFS = objRTFormattingExpression.FontSize;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontSize")))
                                        {
                                            expFS = objRTFormattingName.FontSize;
                                        }
                                        FontStyle expSty = objRTFormattingExpression.FontStyle;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontStyle")))
                                        {
                                            expSty = objRTFormattingName.FontStyle;
                                        }
                                        Color expFC = objRTFormattingExpression.ForeColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionForeColor")))
                                        {
                                            expFC = objRTFormattingName.ForeColor;
                                        }
                                        Color expBC = objRTFormattingExpression.BackColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionBackColor")))
                                        {
                                            expBC = objRTFormattingName.BackColor;
                                        }
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("NameStringFunctions")))
                                        {
                                            AppendRichText(ref objRTB, objRdr["Name"].ToString(), expFam, expFS, expSty,
                                                            expFC, expBC);
                                        }
                                        else
                                        {
                                            AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["Name"].ToString(), objRdr["NameStringFunctions"].ToString()),
                                            expFam, expFS, expSty, expFC, expBC);
                                        }
                                        i += ("[[Name]]".Length) - 1;
                                    }
                                    else if (sInstructionExpression.Substring(i, sInstructionExpression.Length - i).StartsWith("[[Value]]"))
                                    {
                                        FontFamily expFam = objRTFormattingExpression.FontFamily;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontFamily")))
                                        {
                                            expFam = objRTFormattingValue.FontFamily;
                                        }
                                        float expFS = objRTFormattingExpression.FontSize;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontSize")))
                                        {
                                            expFS = objRTFormattingValue.FontSize;
                                        }
                                        FontStyle expSty = objRTFormattingExpression.FontStyle;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionFontStyle")))
                                        {
                                            expSty = objRTFormattingValue.FontStyle;
                                        }
                                        Color expFC = objRTFormattingExpression.ForeColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionForeColor")))
                                        {
                                            expFC = objRTFormattingValue.ForeColor;
                                        }
                                        Color expBC = objRTFormattingExpression.BackColor;
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ExpressionBackColor")))
                                        {
                                            expBC = objRTFormattingValue.BackColor;
                                        }
                                        if (objRdr.IsDBNull(objRdr.GetOrdinal("ValueStringFunctions")))
                                        {
                                            AppendRichText(ref objRTB, objRdr["InstructionValue"].ToString(), expFam, expFS, expSty,
                                                            expFC, expBC);
                                        }
                                        else
                                        {
                                            AppendRichText(ref objRTB, ExecuteStringFunctions(objRdr["InstructionValue"].ToString(), objRdr["ValueStringFunctions"].ToString()),
                                            expFam, expFS, expSty, expFC, expBC);
                                        }
                                        i += ("[[Value]]".Length) - 1;
                                    }
                                    else
                                    {
                                        AppendRichText(ref objRTB, sInstructionExpression.Substring(i, 1), objRTFormattingExpression.FontFamily, objRTFormattingExpression.FontSize,
                                                       objRTFormattingExpression.FontStyle, objRTFormattingExpression.ForeColor, objRTFormattingExpression.BackColor);
                                    }
                                }
                            }
                            //Separator
                            AppendRichText(ref objRTB, this.sInstructionSeparator, objDefaultFontFamily, fltDefaultFontSize, objDefaultFontStyle, objDefaultForeColor, objDefaultBackColor);
                        }
                    }
                    sequence = Convert.ToInt32(objRdr["ID"]); // sets us up to check that the next record is new and not a duplicate from a join
                }
            }
            }
            finally
            {
                if (objRdr != null) objRdr.Close();
                objConn.Close();
            }
            // Trimming depends on bFirstRec rather than on text length, so it runs only when this
            // call appended at least one row.
            if (bFirstRec == true)
            {
                objRTB.Text = objRTB.Text.Substring(0, objRTB.Text.Length - this.sInstructionSeparator.Length); //remove the extra separator that was added at the end
            }
        }

        public FontFamily GetFontFamily(string fontFamily)
        {
            // An unknown or empty family name makes the FontFamily constructor throw
            // ArgumentException, and the instance default is returned instead.
            try { return new FontFamily(fontFamily); }
            catch { return objDefaultFontFamily; }
        }

        public FontStyle GetFontStyle(int fontStyle)
        {
            // The int is cast directly to the FontStyle flags: 0 is Regular, 1 Bold, 2 Italic, 4
            // Underline and 8 Strikeout, so 3 gives Bold and Italic together.
            try { return (FontStyle)fontStyle; }
            catch { return objDefaultFontStyle; }
        }

        //internally used function to model the Name, Value and Expression formatting
        private RTFormatting GetFormatting(SqlDataReader rdr, string subsetName)
        {
            // Column names are subsetName plus a suffix, such as "ValueFontSize". The result
            // carries only style and leaves ControlName, Start and Length unset.
            FontFamily oFontFamily;
            // A null family reads as an empty string, which the constructor rejects, so null falls
            // back to the default just like an unknown name.
            try { oFontFamily = new FontFamily(rdr[subsetName + "FontFamily"].ToString()); }
            catch { oFontFamily = this.objDefaultFontFamily; }
            float fltFontSize;
            // float.Parse uses the current culture, so "10.5" parses where '.' is the decimal
            // separator. Null reads as "" and falls back to the default size.
            try { fltFontSize = float.Parse(rdr[subsetName + "FontSize"].ToString()); }
            catch { fltFontSize = this.fltDefaultFontSize; }
            FontStyle oFontStyle;
            // GetInt32 throws on a null or non-int column, and the default style is used instead.
            try { oFontStyle = (FontStyle)rdr.GetInt32(rdr.GetOrdinal(subsetName + "FontStyle")); }
            catch { oFontStyle = this.objDefaultFontStyle; }
            Color oForeColor;
            // The color columns are located with GetOrdinal outside any try, so a missing color
            // column throws from here.
            if (rdr.IsDBNull(rdr.GetOrdinal(subsetName + "ForeColor")))
            {
                oForeColor = this.objDefaultForeColor;
            }
            else if (rdr[subsetName + "ForeColor"].ToString().Contains(","))    //comma separated - R,G,B
            {
                try
                {
                    // Only the first three parts are read, so "0,0,255,9" is blue and the fourth
                    // part is ignored. Too few parts or out-of-range numbers fall back to the
                    // default. Unlike GetColor, "#RRGGBB" isn't recognised and falls through to
                    // the default.
                    string[] arrTemp = rdr[subsetName + "ForeColor"].ToString().Split(',');
                    oForeColor = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]));
                }
                catch { oForeColor = this.objDefaultForeColor; }
            }
            else if (Enum.IsDefined(typeof(KnownColor), rdr[subsetName + "ForeColor"].ToString()))    //known colors - 'Blue'
            {
                oForeColor = Color.FromName(rdr[subsetName + "ForeColor"].ToString());
            }
            else
            {
                oForeColor = this.objDefaultForeColor;
            }
            Color oBackColor;
            // The back color follows the same rules, falling back to the default back color.
            if (rdr.IsDBNull(rdr.GetOrdinal(subsetName + "BackColor")))
            {
                oBackColor = this.objDefaultBackColor;
            }
            else if (rdr[subsetName + "BackColor"].ToString().Contains(","))    //comma separated - R,G,B
            {
                try
                {
                    string[] arrTemp = rdr[subsetName + "BackColor"].ToString().Split(',');
                    oBackColor = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]));
                }
                catch { oBackColor = this.objDefaultBackColor; }
            }
            else if (Enum.IsDefined(typeof(KnownColor), rdr[subsetName + "BackColor"].ToString()))    //known colors - 'Blue'
            {
                oBackColor = Color.FromName(rdr[subsetName + "BackColor"].ToString());
            }
            else
            {
                oBackColor = this.objDefaultBackColor;
            }

            RTFormatting objRTFormatting = new RTFormatting();
            objRTFormatting.FontFamily = oFontFamily;
            objRTFormatting.FontSize = fltFontSize;
            objRTFormatting.FontStyle = oFontStyle;
            objRTFormatting.ForeColor = oForeColor;
            objRTFormatting.BackColor = oBackColor;
            return objRTFormatting;
        }

        public string GetReportName(ref XMLDataSource xmlDS)
        {
            string sOut;
            string sViewName = GetField(ref xmlDS, "//ViewReportXml/ViewName");

            // Returns everything after the first hyphen, trimmed: "1234 - Assembly" gives
            // "Assembly" and "12-34 - X" gives "34 - X". Without a hyphen the whole view name is
            // returned, or "" when the field is missing.
            if (sViewName.IndexOf("-") != -1)
            {
                sOut = sViewName.Substring(sViewName.IndexOf("-") + 1).Trim();
            }
            else
            {
                sOut = sViewName;
            }
            return sOut;
        }

        public string GetReportNumber(ref XMLDataSource xmlDS)
        {
            string sOut;
            string sViewName = GetField(ref xmlDS, "//ViewReportXml/ViewName");

            if (sViewName.IndexOf("-") != -1)
            {
                // This keeps the text before the first hyphen, trimmed. "1234 - Assembly" gives
                // "1234".
                sOut = sViewName.Substring(0, sViewName.IndexOf("-")).Trim();
            }
            else
            {
                // Without a hyphen, and also when the field is missing, the placeholder "####" is
                // returned.
                sOut = "####";
            }
            return sOut;
        }

        //Provides the FENMERO connection string
        public static string GetFENMEROConnectionString()
        {
            // This uses integrated Windows authentication with the settings FENMEROServer and
            // FENMERODatabase.
            return "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database=" 
                    + arrConfig["FENMERODatabase"].ToString() + ";Trusted_Connection=True;";
        }

        //Provides the connection string for the given database on the FENMERO server
        public static string GetFENMEROConnectionString(string database)
        {
            string sOut = "";
            // ToUpper makes the three known names case-insensitive and maps each to its setting;
            // any other name is used directly as the database. A missing setting makes the
            // dictionary indexer throw KeyNotFoundException, as happens when no instance has
            // loaded the settings yet.
            switch (database.ToUpper())
            {
                case "MILENIX":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["MilenixDatabase"].ToString() + ";Trusted_Connection=True;";
                    break;
                case "FENMERO":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["FENMERODatabase"].ToString() + ";Trusted_Connection=True;";
                    break;
                case "PARADIGMPLUS":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["ParadigmPlusDatabase"].ToString() + ";Trusted_Connection=True;";
                    break;
                default:
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + database + ";Trusted_Connection=True;";
                    break;
            }
            return sOut;
        }

        public static string GetFENMEROConnectionString(string userID, string password)
        {
            // Uses a SQL Server login with the given user and password instead of
            // Trusted_Connection, on the FENMERODatabase setting.
            return "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                    + arrConfig["FENMERODatabase"].ToString() + ";uid=" + userID + ";pwd=" + password + ";";
        }

        //Provides the connection string for the given database on the FENMERO server
        public static string GetFENMEROConnectionString(string database, string userID, string password)
        {
            string sOut = "";
            // Same database mapping as the trusted overload above, combined with the user and
            // password login.
            switch (database.ToUpper())
            {
                case "MILENIX":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["MilenixDatabase"].ToString() + ";uid=" + userID + ";pwd=" + password + ";";
                    break;
                case "FENMERO":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["FENMERODatabase"].ToString() + ";uid=" + userID + ";pwd=" + password + ";";
                    break;
                case "PARADIGMPLUS":
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + arrConfig["ParadigmPlusDatabase"].ToString() + ";uid=" + userID + ";pwd=" + password + ";";
                    break;
                default:
                    sOut = "Server=" + arrConfig["FENMEROServer"].ToString() + ";Database="
                        + database + ";uid=" + userID + ";pwd=" + password + ";";
                    break;
            }
            return sOut;
        }

        private static int GreatestCommonDivisor(int a, int b)
        {
            // use Euclid's algorithm to find the GCD of two integers
            int r;
            // For (4, 8): r = 4, then a = 8 and b = 4; next r = 0, then a = 4 and b = 0, so 4 is
            // returned. When b is 0 at the start, a is returned as it is.
            while (b != 0)
            {
                r = a % b;
                a = b;
                b = r;
            }
            return a;
        }

        public static bool IsNegOption(string value)
        {
            bool bOutput = false;
            // The value is upper-cased and trimmed before the lookup, so "n/a", " not found " and
            // "" all match. A null value makes ToUpper throw NullReferenceException.
            if (arrNegOptions.Contains(value.ToUpper().Trim()))
            {
                bOutput = true;
            }
            return bOutput;
        }

        public static bool IsNumeric(string value)
        {
            decimal decOut;
            // Decimal.TryParse uses the current culture and its default number style, which
            // accepts a sign, a decimal point and group separators. "1,000.5" is therefore numeric
            // in an English culture, while "1e5" is not.
            return Decimal.TryParse(value, out decOut);
        }

        public static string Left(string str, int Length)
        {
            if (string.IsNullOrEmpty(str) || Length < 1)
                return string.Empty;

            // Math.Min caps the length, so Left("abc", 5) is "abc" and Left("abcdef", 3) is "abc".
            // Null, empty or a length below 1 gives an empty string.
            return str.Substring(0, Math.Min(Length, str.Length));
        }

        public static double MRound(double number, double multiple)
        {
            // Math.Round uses banker's rounding on the quotient. MRound(7.5, 5) rounds 1.5 to 2
            // and gives 10, MRound(12.5, 5) rounds 2.5 to 2 and also gives 10, and 17 with 5
            // rounds 3.4 to 3 and gives 15.
            return Math.Round(number / multiple, 0) * multiple;
        }

        public void SetControlBackColor(ref ARControl ctl, Color value)
        {
            // Picture and Shape are accepted here in addition to the text controls. Any control
            // whose exact type isn't listed is left unchanged, without an error.
            switch (ctl.GetType().ToString())
            {
                case "DataDynamics.ActiveReports.Barcode":
                    Barcode pBarcode;
                    pBarcode = (Barcode)ctl;
                    pBarcode.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.CheckBox":
                    CheckBox pCheckBox;
                    pCheckBox = (CheckBox)ctl;
                    pCheckBox.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.Label":
                    Label pLabel;
                    pLabel = (Label)ctl;
                    pLabel.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.Picture":
                    Picture pPictureFromFile;
                    pPictureFromFile = (Picture)ctl;
                    pPictureFromFile.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.RichTextBox":
                    RichTextBox pRichTextBox;
                    pRichTextBox = (RichTextBox)ctl;
                    pRichTextBox.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.Shape":
                    Shape pShape;
                    pShape = (Shape)ctl;
                    pShape.BackColor = value;
                    break;
                case "DataDynamics.ActiveReports.TextBox":
                    TextBox pTextBox;
                    pTextBox = (TextBox)ctl;
                    pTextBox.BackColor = value;
                    break;
            }
        }

        public void SetControlForeColor(ref ARControl ctl, Color value)
        {
            // Only these four types take a fore color; RichTextBox, Picture, Shape and any other
            // control are ignored.
            switch (ctl.GetType().ToString())
            {
                case "DataDynamics.ActiveReports.Barcode":
                    Barcode pBarcode;
                    pBarcode = (Barcode)ctl;
                    pBarcode.ForeColor = value;
                    break;
                case "DataDynamics.ActiveReports.CheckBox":
                    CheckBox pCheckBox;
                    pCheckBox = (CheckBox)ctl;
                    pCheckBox.ForeColor = value;
                    break;
                case "DataDynamics.ActiveReports.Label":
                    Label pLabel;
                    pLabel = (Label)ctl;
                    pLabel.ForeColor = value;
                    break;
                case "DataDynamics.ActiveReports.TextBox":
                    TextBox pTextBox;
                    pTextBox = (TextBox)ctl;
                    pTextBox.ForeColor = value;
                    break;
            }
        }

        public void SetControlLocation(ref ARControl ctl, float X, float Y)
        {
            // Location is replaced as a whole point, so both coordinates must be supplied even
            // when only one changes.
            System.Drawing.PointF oPointF = new PointF();
            oPointF.X = X;
            oPointF.Y = Y;
            ctl.Location = oPointF;
        }

        public void SetControlSize(ref ARControl ctl, float X, float Y)
        {
            // A negative value keeps that dimension, so (2, -1) changes only the width. Zero
            // counts as a size and is applied.
            if (X >= 0)
            {
                ctl.Width = X;
            }
            if (Y >= 0)
            {
                ctl.Height = Y;
            }
        }

        public static string Right(string str, int Length)
        {
            if (string.IsNullOrEmpty(str) || Length < 1)
                return string.Empty;

            // The start is clamped at 0 and the length at the string length: Right("abcdef", 2)
            // starts at 4 and gives "ef", and Right("abc", 5) gives "abc".
            return str.Substring(Math.Max(0, str.Length - Length), Math.Min(Length, str.Length));
        }

        public void SetControlText(ref ARControl ctl, string value)
        {
            // Text is trimmed before assignment, and only the listed exact types are set. For a
            // RichTextBox this replaces its text without touching its recorded spans.
            switch (ctl.GetType().ToString())
            {
                case "DataDynamics.ActiveReports.Barcode":
                    Barcode pBarcode;
                    pBarcode = (Barcode)ctl;
                    pBarcode.Text = value.Trim();
                    break;
                case "DataDynamics.ActiveReports.CheckBox":
                    CheckBox pCheckBox;
                    pCheckBox = (CheckBox)ctl;
                    pCheckBox.Text = value.Trim();
                    break;
                case "DataDynamics.ActiveReports.Label":
                    Label pLabel;
                    pLabel = (Label)ctl;
                    pLabel.Text = value.Trim();
                    break;
                case "DataDynamics.ActiveReports.RichTextBox":
                    RichTextBox pRichTextBox;
                    pRichTextBox = (RichTextBox)ctl;
                    pRichTextBox.Text = value.Trim();
                    break;
                case "DataDynamics.ActiveReports.TextBox":
                    TextBox pTextBox;
                    pTextBox = (TextBox)ctl;
                    pTextBox.Text = value.Trim();
                    break;
            }
        }

        public void SetControlText(ref ARControl ctl, string value, string style)
        {
            // Barcode parses style as a BarCodeStyle name, and an unknown or differently cased
            // name makes Enum.Parse throw ArgumentException. CheckBox, Label and TextBox take
            // style as their style string. RichTextBox is not handled by this overload.
            switch (ctl.GetType().ToString())
            {
                case "DataDynamics.ActiveReports.Barcode":
                    Barcode pBarcode;
                    pBarcode = (Barcode)ctl;
                    pBarcode.Text = value.Trim();
                    pBarcode.Style = (BarCodeStyle)StringToEnum<BarCodeStyle>(style);
                    break;
                case "DataDynamics.ActiveReports.CheckBox":
                    CheckBox pCheckBox;
                    pCheckBox = (CheckBox)ctl;
                    pCheckBox.Text = value.Trim();
                    pCheckBox.Style = style;
                    break;
                case "DataDynamics.ActiveReports.Label":
                    Label pLabel;
                    pLabel = (Label)ctl;
                    pLabel.Text = value.Trim();
                    pLabel.Style = style;
                    break;
                case "DataDynamics.ActiveReports.TextBox":
                    TextBox pTextBox;
                    pTextBox = (TextBox)ctl;
                    pTextBox.Text = value.Trim();
                    pTextBox.Style = style;
                    break;
            }
        }

        public void SetControlVisibility(ref ARControl ctl, bool value)
        {
            ctl.Visible = value;
        }

        public void SetPictureImage(ref ARControl ctl, System.Drawing.Image image)
        {
            Picture pPicture;
            // The cast sits outside the try, so a control that isn't a Picture throws
            // InvalidCastException; a failing assignment, by contrast, is ignored.
            pPicture = (Picture)ctl;
            try { pPicture.Image = (System.Drawing.Image)image; }
            catch { }
        }

        public void SetPictureImage(ref ARControl ctl, string filePath)
        {
            Picture pPicture;
            pPicture = (Picture)ctl;
            // A missing or unreadable file is ignored, and the picture keeps its previous image.
            try { pPicture.Image = (System.Drawing.Image)Image.FromFile(filePath); }
            catch { }
        }

        public void SetPictureImage(ref ARControl ctl, string filePath, string serverUri)
        {
            Picture pPicture;
            pPicture = (Picture)ctl;
            // Both URIs are built outside the try, so a malformed serverUri or filePath throws
            // UriFormatException to the caller.
            System.Uri itemUri = new System.Uri(serverUri); // item path
            System.Uri fullUri = new System.Uri(itemUri, filePath); // file path resolved against the server URI
            try 
            {
                WebClient webClient = new WebClient();
                // Download and decoding failures are ignored and leave the picture's image
                // unchanged.
                byte[] imageBytes = webClient.DownloadData(fullUri);
                MemoryStream ms = new MemoryStream(imageBytes);
                pPicture.Image = (System.Drawing.Image)Image.FromStream(ms);
            }
            catch { }
        }

        public bool SetRTDefaults(string fontFamily, float fontSize, int fontStyle, string foreColor, string backColor, string instructionDelimiter, string instructionSeparator)
        {
            // The result is true when any part failed, so false means every value was accepted. A
            // part that fails keeps its earlier default, while the other parts still change.
            bool bOut = false;
            try { this.objDefaultFontFamily = new FontFamily(fontFamily); }
            catch { bOut = true; }
            try { this.fltDefaultFontSize = fontSize; }
            catch { bOut = true; }
            try { this.objDefaultFontStyle = (FontStyle)fontStyle; }
            catch { bOut = true; }
            // Colors accept only "R,G,B" or a case-sensitive KnownColor name; "#RRGGBB" or an
            // empty string sets the result to true and keeps the old color.
            if (foreColor.Contains(","))    //comma separated - R,G,B
            {
                try
                {
                    string[] arrTemp = foreColor.Split(',');
                    this.objDefaultForeColor = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]));
                }
                catch { bOut = true; }
            }
            else if (Enum.IsDefined(typeof(KnownColor), foreColor))    //known colors - 'Blue'
            {
                this.objDefaultForeColor = Color.FromName(foreColor);
            }
            else
            {
                bOut = true;
            }
            if (backColor.Contains(","))    //comma separated - R,G,B
            {
                try
                {
                    string[] arrTemp = backColor.Split(',');
                    this.objDefaultBackColor = Color.FromArgb(int.Parse(arrTemp[0]), int.Parse(arrTemp[1]), int.Parse(arrTemp[2]));
                }
                catch { bOut = true; }
            }
            else if (Enum.IsDefined(typeof(KnownColor), backColor))    //known colors - 'Blue'
            {
                this.objDefaultBackColor = Color.FromName(backColor);
            }
            else
            {
                bOut = true;
            }

            // The delimiter and separator are always replaced. GetInstructions trims by the length
            // of whichever separator is in force at the trim.
            this.sInstructionDelimiter = instructionDelimiter;
            this.sInstructionSeparator = instructionSeparator;
            return bOut;
        }

        public void SetSectionBackColor(ref Section section, Color value)
        {
            section.BackColor = value;
        }

        private object StringFunctionReflection(string targetString, string functionName, object[] parameters)
        {
            // Finds System.String through the assembly that defines System.Object, loads that
            // assembly again from its CodeBase path, and invokes functionName on targetString.
            // Overload resolution follows the runtime types of the parameters, so an int where a
            // char is expected selects a different overload or none.
            string sAssemblyTo = "System.String";
            string sCodeBase = "";

            try
            {
                Type tCurrent = typeof(object);
                Assembly aCurrent = tCurrent.Assembly;
                sCodeBase = aCurrent.CodeBase;
                Assembly aAssemblyFrom = Assembly.LoadFrom(sCodeBase);
                Type tAssemblyTo = aAssemblyFrom.GetType(sAssemblyTo);
                // Any failure, such as an unknown name, no matching overload or an exception
                // inside the method, is caught and returns null.
                return (tAssemblyTo.InvokeMember(functionName, BindingFlags.InvokeMethod, null, targetString, parameters));
            }
            catch { return null; }
        }

        /// <summary>
        /// The entries are upper case because IsNegOption upper-cases the value before comparing.
        /// The empty entry makes blank values count as negative.
        /// </summary>
        private static List<string> arrNegOptions = new List<string>() { "NOT FOUND", "N/A", "-", "" };

        /// <summary>
        /// This dictionary is static and filled only by the constructor, so every static
        /// connection-string method depends on an instance having been created first.
        /// </summary>
        private static Dictionary<string, string> arrConfig = new Dictionary<string, string>();

        private T StringToEnum<T>(string name)
        {
            // Enum.Parse here is case-sensitive and throws ArgumentException for an unknown name.
            return (T)Enum.Parse(typeof(T), name);
        }
    }
}
