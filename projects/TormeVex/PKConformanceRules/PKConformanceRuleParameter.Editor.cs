using System;
using System.Data;
using System.Globalization;

namespace TormeVex.PKConformanceRules
{
    /// <summary>A parameter's stored type and its value as the editor shows, edits and saves it.</summary>
    public partial class PKConformanceRuleParameter
    {
        public SqlDbType ValueDBType { get; set; } = SqlDbType.Decimal;
        public string StringValue { get; set; }
        public string Comment { get; set; }

        public decimal DecimalValue
        {
            get { return Value; }
            set { Value = value; }
        }

        /// <summary>The value as text: the decimal in the invariant culture, else the string.</summary>
        public string ValueForEditing
        {
            get { return ValueDBType == SqlDbType.Decimal ? Value.ToString(CultureInfo.InvariantCulture) : StringValue; }
            set
            {
                if (ValueDBType == SqlDbType.Decimal)
                    Value = Convert.ToDecimal(value, CultureInfo.InvariantCulture);
                else
                    StringValue = value;
            }
        }
    }
}
