namespace ZALDETIA.ApplicationConfiguration
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;

    /// <summary>
    /// Object representation of a ClientSearchConfigurationXML file
    /// </summary>
    public class ClientSearchConfiguration
    {
        List<ClientSearchField> m_oFields;

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ClientSearchConfiguration()
        {
            m_oFields = new List<ClientSearchField>();
        }

        /// <summary>
        /// deserialize Xml node to this configuration
        /// </summary>
        /// <param name="ConfigurationNode"></param>
        internal void LoadConfiguration(XmlNode ConfigurationNode)
        {
            if (ConfigurationNode == null)
            {
                return;
            }
            if (ConfigurationNode.Name.ToLower() != "clientsearchconfiguration")
            {
                return;
            }

            foreach (XmlNode fieldNode in ConfigurationNode.ChildNodes)
            {
                // Contains matches any element whose name includes "SearchField", not only an
                // exact match.
                if (fieldNode.Name.Contains("SearchField"))
                {
                    ClientSearchField field = new ClientSearchField();
                    foreach (XmlNode node in fieldNode.ChildNodes)
                    {
                        switch (node.Name)
                        {
                            case "Column":
                                if (!string.IsNullOrEmpty(node.InnerText))
                                {
                                    // Enum.Parse is case-sensitive here and throws
                                    // ArgumentException for an unknown column name. A field with
                                    // no Column keeps the enum's default value.
                                    field.ClientSearchColumns = (ClientSearchColumn)Enum.Parse(typeof(ClientSearchColumn), node.InnerText);
                                }
                                break;
                            case "Name":
                                if (!string.IsNullOrEmpty(node.InnerText))
                                {
                                    field.Name = node.InnerText.Trim();
                                }
                                break;
                            case "SearchOrder":
                                int order = 0;
                                if (int.TryParse(node.InnerText, out order))
                                {
                                    field.SearchOrder = order;
                                }
                                break;
                            case "ResultOrder":
                                int order1 = 0;
                                if (int.TryParse(node.InnerText, out order1))
                                {
                                    field.ResultOrder = order1;
                                }
                                break;
                        }

                    }

                    // A column that appears twice does not add a second entry: the later node's
                    // Name and orders overwrite the earlier ones. Name, SearchOrder and
                    // ResultOrder are all copied, so values left out of the later node reset to ""
                    // or 0.
                    ClientSearchField loadedField = GetField(field.ClientSearchColumns);
                    if (loadedField != null)
                    {
                        loadedField.Name = field.Name;
                        loadedField.ResultOrder = field.ResultOrder;
                        loadedField.SearchOrder = field.SearchOrder;
                    }
                    else
                    {
                        m_oFields.Add(field);
                    }

                }
            }
        }

        /// <summary>
        /// read only list of Client search fields
        /// </summary>
        public IReadOnlyList<ClientSearchField> ClientSearchFields
        {
            get { return m_oFields; }
        }

        /// <summary>
        /// Retrieves the specified field from the list.  Will return null if not found
        /// </summary>
        /// <param name="columnType"></param>
        /// <returns></returns>
        public ClientSearchField GetField(ClientSearchColumn columnType)
        {
            foreach (ClientSearchField csf in this.ClientSearchFields)
            {
                if (csf.ClientSearchColumns == columnType)
                {
                    return csf;
                }
            }

            return null;
        }
    }

    /// <summary>
    /// object representation of a field in the client configuration
    /// </summary>
    public class ClientSearchField
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public ClientSearchField()
        {
            this.Name = "";
            this.SearchOrder = 0;
            this.ResultOrder = 0;
        }

        /// <summary>
        /// Field in Client table
        /// </summary>
        public ClientSearchColumn ClientSearchColumns { get; internal set; }

        /// <summary>
        /// Name to be used on screen
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// search column position on screen
        /// </summary>
        public int SearchOrder { get; internal set; }

        /// <summary>
        /// search Result column position on screen
        /// </summary>
        public int ResultOrder { get; internal set; }
    }
}
