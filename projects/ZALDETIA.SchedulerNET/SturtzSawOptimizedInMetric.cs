#region Using Directives
using System;
using System.Xml;
using System.Globalization;
using System.Data.SqlClient;
using System.Windows.Forms;
#endregion

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// This integration is identical to the SturtzSawOptimized version, except that when
    /// the .SAW is generated, the unit dimensions are given in metric, as opposed
    /// to in decimal inches.
    /// </summary>
    public class SturtzSawOptimizedInMetric : SturtzSawOptimized
    {
        /// <summary>
        /// Converts an imperial value to metric by multiplying by the metric-
        /// to-imperial conversion ratio of 25.4.  All of the values in the XML
        /// that are converted to metric are dimensions.
        /// </summary>
        public override string GetConversion( string sValue )
        {
            var sConvertedValue = sValue;
            try
            {
                // I have to convert the imperial value to a metric value by
                // multiplying it by 25.4
                sConvertedValue = (Double.Parse(sValue, CultureInfo.InvariantCulture) * 25.4).ToString(CultureInfo.InvariantCulture);
                double cv = Double.Parse(sConvertedValue, CultureInfo.InvariantCulture);
                // so I can round to the nearest tenth of a millimeter ...
                cv = Math.Round(cv,1);
                // and then multiply it by 10 to make it an integer
                // so the machine will not look at the number past the decimal.
                cv *= 10;
                sConvertedValue = cv.ToString(CultureInfo.InvariantCulture);
            }
            catch
            {}
            return sConvertedValue;
        }

        /// <summary>
        /// This method is identical to the GetChildValue method of the 
        /// SturtzSawOptimized base class except for one small change.  When 
        /// the input param, ChildName is Length, the value to be returned
        /// will be converted first, by calling GetConversion()
        /// </summary>
        public override string GetChildValue(XmlNode node, string ChildName, string Default)
        {
            foreach( XmlNode childNode in node.ChildNodes )
            {
                if ( childNode.Name.ToUpper() == ChildName.ToUpper() )
                {
                    // Compare to Length only because all of the dimensions that are
                    // gathered from the node child will have the Length Node
                    if (ChildName.ToUpper() == "LENGTH")
                    {
                        return GetConversion(childNode.InnerText);
                    }
                    else
                    {
                        return childNode.InnerText;                        
                    }
                }
            }
            
            return Default;
        }
    }
}
