/*
 * Turns axis label values into strings by a chosen format. GetFormat maps the Format choice, or
 * for Custom the CustomFormat text, to a main type kept in MainType and a .NET format string
 * cached in subType. The Format, CustomFormat and Decimals setters refresh that cache, and the
 * public setters raise ValueChanged when they change a value. DateTimeConvert, DoubleConvert and
 * Convert then branch on MainType, scale numbers by xUnitScale and MultiNumber, and fall back to
 * plain ToString when the type does not match or parsing fails.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;


namespace Valdezo.Glib.Axis.Label
{
    [TypeConverterAttribute(typeof(ExpandableObjectConverter))]
    public sealed class LabelFormat : ILabelFormat
    {
        /// <summary>
        /// Decimals as entered text; GetFormat appends it to the format specifier, and an empty
        /// value appends nothing.
        /// </summary>
        string dec;
        /// <summary>
        /// Integer copy of the decimals held by hDecimals; GetFormat does not read it.
        /// </summary>
        int idec;

        FormatType format;

        /// <summary>
        /// Factor applied after xUnitScale in the numeric branches of DoubleConvert and Convert.
        /// </summary>
        decimal multiValue;

        #region Event handlers
        public event EventHandler ValueChanged;
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="LabelFormat"/> class.
        /// </summary>
        public LabelFormat()
        {
            format = FormatType.General;
            multiValue = 1;
            dec = "0";
            // dec is set first so the cached format gets its digit suffix: General maps to "G",
            // and with dec "0" subType becomes "G0"; this call also sets MainType to "Numeric".
            subType = GetFormat();
        }

        /// <summary>
        /// Text in MainType|SubType form; it only affects conversions while Format is Custom.
        /// </summary>
        private string cformat = string.Empty;

        String mainType = "";
        /// <summary>
        /// subType is the cached format string used by the conversions; only the constructor and
        /// the Format, CustomFormat and Decimals setters assign it, so changing MultiNumber or
        /// xUnitScale leaves it as is.
        /// </summary>
        String subType="";

        /// <summary>
        /// Gets or sets the custom format.
        /// </summary>
        /// <value>The custom format.</value>
        /// <exception cref="System.FormatException">Wrong format, Input format much be like 'DateTime|dddd MMMM yy' or 'Numeric|##,###,###'.</exception>
        [DefaultValueAttribute("")]
        [DescriptionAttribute("Selected Format = Custom and Input Format [MainType|SubType] \nMainType = {DateTime,Numeric} \nExample : DateTime|dddd MMMM yy \n\t\tNumeric|F6.")]
        [TypeConverter(typeof(Valdezo.Glib.Design.TypeConverters.CustomFormatTypeConverter))]
        [NotifyParentPropertyAttribute(true)]
        public string CustomFormat
        {
            set
            {
                // An unchanged value does nothing; otherwise a '|' must appear after at least one
                // character, so "|F6" and "F6" both throw and the old value stays.
                if (cformat != value)
                    
                    if (value.IndexOf("|") > 0)
                    {
                        cformat = value;
                        // The new text only reaches subType if Format is already Custom; for other
                        // formats GetFormat ignores cformat.
                        subType = GetFormat();
                        Value_Changed(EventArgs.Empty);
                    }
                    else
                    {
                        throw new FormatException("Wrong format, Input format much be like 'DateTime|dddd MMMM yy' or 'Numeric|##,###,###'.");
                    }
            }
            get
            {
                return cformat;
            }
        }

        /// <summary>
        /// Assigned as a side effect of GetFormat; the conversions compare it with "DateTime",
        /// "Numeric" and "Decimal", and any other value gives plain ToString output.
        /// </summary>
        internal String MainType
        {
            get { return mainType; }
            set { mainType = value; }
        }


        /// <summary>
        /// Gets or sets the multi number.
        /// </summary>
        /// <value>The multi value.</value>
        [DefaultValueAttribute(typeof(decimal), "1")]
        [DescriptionAttribute("Define value used to multiply label value.")]
        [NotifyParentPropertyAttribute(true)]
        public decimal MultiNumber
        {
            set
            {
                if (multiValue != value)
                {
                    multiValue = value;
                    Value_Changed(EventArgs.Empty);
                }
            }
            get
            {
                return multiValue;
            }
        }

        /// <summary>
        /// Gets or sets the decimals cout.
        /// </summary>
        /// <value>The decimals.</value>
        [DefaultValueAttribute(typeof(string), "0")]
        [DescriptionAttribute("Decimals number of the label format.")]
        [NotifyParentPropertyAttribute(true)]
        public string Decimals
        {
            set
            {
                try
                {
                    // hDecimals raises ValueChanged itself when the number differs, so one set can
                    // raise the event twice; e.g. Decimals "3" with Format Number gives subType
                    // "N3".
                    hDecimals = int.Parse(value);
                    dec = value;
                    subType = GetFormat();
                    Value_Changed(EventArgs.Empty);
                }
                catch (Exception ex)
                {
                    // Text that int.Parse rejects clears dec without refreshing subType or raising
                    // ValueChanged; the old suffix stays cached until another setter calls
                    // GetFormat, which then appends nothing.
                    dec = string.Empty;
                }
            }
            get
            {
                return dec;
            }
        }

        /// <summary>
        /// Setting this directly changes neither Decimals nor the cached format string.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int hDecimals
        {
            set
            {
                if (idec != value)
                {
                    idec = value;
                    Value_Changed(EventArgs.Empty);
                }
            }
            get
            {
                return idec;
            }
        }

        /// <summary>
        /// Gets or sets the format type.
        /// </summary>
        /// <value>The format.</value>
        [DefaultValueAttribute(FormatType.General)]
        [DescriptionAttribute("Format type.")]
        [NotifyParentPropertyAttribute(true)]
        public FormatType Format
        {
            set
            {
                if (format != value)
                {
                    format = value;
                    subType = GetFormat();
                    Value_Changed(EventArgs.Empty);
                }
            }
            get
            {
                return format;
            }

        }

        /// <summary>
        /// Determines whether [should serialize custom format].
        /// </summary>
        /// <returns>
        /// 	<c>true</c> if [should serialize custom format]; otherwise, <c>false</c>.
        /// </returns>
        private bool ShouldSerializeCustomFormat() { return cformat != null; }

        /// <summary>
        /// Determines whether [should serialize format].
        /// </summary>
        /// <returns>
        /// 	<c>true</c> if [should serialize format]; otherwise, <c>false</c>.
        /// </returns>
        private bool ShouldSerializeFormat() { return format != FormatType.None; }

        /// <summary>
        /// Resets the custom format.
        /// </summary>
        private void ResetCustomFormat() { cformat = ""; }

        /// <summary>
        /// Raises the value changed event.
        /// </summary>
        /// <param name="e">The <see cref="T:System.EventArgs"/> instance containing the event data.</param>
        private void Value_Changed(EventArgs e)
        {
            if (ValueChanged != null) ValueChanged(this, e);
        }

        /// <summary>
        /// Datetimes the convert.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns>A string value</returns>
        public string DateTimeConvert(DateTime input)
        {
            // Only a DateTime main type uses subType; otherwise the date gets the current
            // culture's default text.
            if (MainType.Equals("DateTime"))
                return input.ToString(subType);
            else return input.ToString();

        }

        /// <summary>
        /// Doubles the convert.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns>a string value.</returns>
        public string DoubleConvert(double input)
        {
            if (MainType.Equals("Numeric"))
            {
                // xUnitScale (default 1) is applied before MultiNumber; e.g. 2.5 with MultiNumber
                // 100 becomes 250 and is then formatted with subType.
                input *= xUnitScale;
                input *= (double)multiValue;
                return input.ToString(subType);
            }
            else if (MainType.Equals("Decimal"))
            {
                input *= xUnitScale;
                input *= (double)multiValue;
                // The cast truncates toward zero before the integer format is applied, e.g. 7.9
                // with subType "D2" gives 7 and "07".
                return ((int)input).ToString(subType);
            }
            else
                return input.ToString();
        }

        internal float xUnitScale = 1;

        /// <summary>
        /// Converts the specified input.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns>The input formatted as a string.</returns>
        public string Convert(object input)
        {
            if (MainType.Equals("DateTime"))
            {
                try
                {
                    // The value goes through its text, so DateTime.Parse reads it with the current
                    // culture; text it cannot parse is returned unformatted.
                    DateTime dt = DateTime.Parse(input.ToString());
                    return dt.ToString(subType);
                }
                catch
                {
                    return input.ToString();
                }
            }
            else if (MainType.Equals("Numeric"))
            {
                try
                {
                    // decimal.Parse with default styles rejects exponent text such as "1E-05", so
                    // such inputs fall to the catch and come back unformatted.
                    decimal dl = decimal.Parse(input.ToString());
                    dl *= (decimal)xUnitScale;
                    dl *= multiValue;
                    return dl.ToString(subType);
                }
                catch (Exception ex) { return input.ToString(); }
            }
            else if (MainType.Equals("Decimal"))
            {
                try
                {
                    decimal dl = decimal.Parse(input.ToString());
                    dl *= (decimal)xUnitScale;
                    dl *= multiValue;
                    // A product outside int range makes this cast throw, and the catch returns the
                    // unformatted input text.
                    int i = (int)dl;
                    return i.ToString(subType);
                }
                catch (Exception ex) { return input.ToString(); }
            }
            else
                return input.ToString();
        }

        /// <summary>
        /// Gets the format.
        /// </summary>
        /// <returns>A string containing the sub type format.</returns>
        public string GetFormat()
        {
            // Besides returning the format string, this assigns MainType, so calling it also
            // changes which branch the conversions take.
            string sType = string.Empty;
            switch (format)
            {
                case FormatType.None:
                    MainType = "Numeric";
                    sType = "F";
                    break;

                case FormatType.ShortDate:
                    MainType = "DateTime";
                    sType = "d";
                    break;

                case FormatType.LongDate:
                    MainType = "DateTime";
                    sType = "D";
                    break;

                case FormatType.ShortTime:
                    MainType = "DateTime";
                    sType = "t";
                    break;

                case FormatType.LongTime:
                    MainType = "DateTime";
                    sType = "T";
                    break;

                case FormatType.LongDateShortTime:
                    MainType = "DateTime";
                    sType = "f";
                    break;

                case FormatType.LongDateLongTime:
                    MainType = "DateTime";
                    sType = "F";
                    break;

                case FormatType.MonthDay:
                    MainType = "DateTime";
                    sType = "M";
                    break;

                case FormatType.YearMonth:
                    MainType = "DateTime";
                    sType = "Y";
                    break;

                case FormatType.Currency:
                    MainType = "Numeric";
                    sType = "C";
                    break;

                case FormatType.Scientific:
                    MainType = "Numeric";
                    sType = "E";
                    break;

                case FormatType.Fixed_Point:
                    MainType = "Numeric";
                    sType = "F";
                    break;

                case FormatType.Number:
                    MainType = "Numeric";
                    sType = "N";
                    break;

                case FormatType.Percent:
                    MainType = "Numeric";
                    sType = "P";
                    break;

                case FormatType.General:
                    MainType = "Numeric";
                    sType = "G";
                    break;

                case FormatType.Decimal:
                    MainType = "Decimal";
                    sType = "D";
                    break;

                case FormatType.Roundtrip:
                    MainType = "Numeric";
                    sType = "r";
                    break;

                case FormatType.Custom:
                    // Empty custom text keeps MainType "String", so every converter falls back to
                    // plain ToString.
                    MainType = "String";
                    if (cformat.Equals(string.Empty))
                        sType = "G";
                    else
                    {
                        string[] cef = cformat.Split('|');
                        if (cef != null)
                        {
                            MainType = cef[0];
                            // Everything after the first '|' becomes the format, with the length
                            // taken before trimming; e.g. "Numeric | F6" gives MainType "Numeric"
                            // and "F6", and "DateTime|a|b" gives "a|b".
                            sType = cformat.Remove(0, MainType.Length + 1);
                            sType = sType.Trim(); MainType = MainType.Trim();
                        }
                    }
                    break;

                default:
                    MainType = "String";
                    sType = "G";
                    break;
            }

            // The decimals text is appended except for None, Custom and date formats, e.g.
            // Currency with Decimals "2" gives "C2", while None stays plain "F".
            if (dec != null && format != FormatType.None && format != FormatType.Custom && dec.Length > 0 && !MainType.Equals("DateTime"))
                sType = sType.Trim() + (dec.Trim());

            return sType;
        }
    }
}
