using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Extra field class
    /// </summary>
    public class ExtraField : IEquatable<ExtraField>
    {
        /// <summary>
        /// Caption
        /// </summary>
        public string Caption { get; private set; }

        /// <summary>
        /// Key
        /// </summary>
        public string Key { get; private set; }

        /// <summary>
        /// Max Length
        /// </summary>
        public int MaxLength { get; private set; }

        private List<string> m_lSecurityPoints;

        /// <summary>
        /// List of Security points
        /// </summary>
        public IReadOnlyList<string> SecurityPoints
        {
            get { return m_lSecurityPoints; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Caption"></param>
        /// <param name="Key"></param>
        /// <param name="MaxLength"></param>
        public ExtraField(string Caption, string Key, int MaxLength)
        {
            this.Caption = Caption;
            this.Key = Key;
            this.MaxLength = MaxLength;
            m_lSecurityPoints = new List<string>();
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ExtraField()
        {
            Caption = "";
            Key = "";
            MaxLength = 50;
            m_lSecurityPoints = new List<string>();
        }

        /// <summary>
        /// Constructor reading the field from its configuration node
        /// </summary>
        /// <param name="node"></param>
        internal ExtraField(XmlNode node) : this()
        {
            // Caption and Key take InnerText, so entity text inside them is decoded.
            foreach (XmlNode n in node.ChildNodes)
            {
                switch (n.Name)
                {
                    case "Caption":
                        this.Caption = n.InnerText;
                        break;
                    case "Key":
                        this.Key = n.InnerText;
                        break;
                    case "MaxLength":
                        try
                        {
                            // A MaxLength that fails to parse keeps the default of 50.
                            this.MaxLength = int.Parse(n.InnerXml);
                        }
                        catch
                        {
                        }
                        break;
                    case "SecurityPoints":
                        // Every child of SecurityPoints is added, including comment or whitespace
                        // nodes, and duplicates are kept.
                        foreach (XmlNode SPNode in n)
                        {
                            m_lSecurityPoints.Add(SPNode.InnerText);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// To string return caption
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return Caption;
        }

        /// <summary>
        /// Custom Equals on Key String
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            // Equality depends only on Key, so two fields with different captions but the same Key
            // are equal and collapse in sets and dictionaries. GetHashCode follows the same rule.
            if (!(obj is ExtraField)) { return false; }
            return ((ExtraField)obj).Key == this.Key;
        }

        /// <summary>
        /// GetHashCode
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return Key == null ? 0 : Key.GetHashCode();
        }

        /// <summary>
        /// Just check private key
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(ExtraField other)
        {
            // Unlike Equals(object), a null argument here throws NullReferenceException.
            return other.Key == this.Key;
        }
    }
}
