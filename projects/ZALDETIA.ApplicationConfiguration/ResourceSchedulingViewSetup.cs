using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class ResourceSchedulingViewSetupList : List<ResourceSchedulingViewSetup>
    {
        public ResourceSchedulingViewSetupList() { }
        /// <summary>
        /// Constructor to instantiate from the config point settings
        /// </summary>
        public ResourceSchedulingViewSetupList(XmlNode ConfigurationNode)
        {
            // A null or misnamed node yields an empty list instead of throwing.
            if (ConfigurationNode == null) return;
            if (ConfigurationNode.Name.ToLower() != "views") return;
            foreach (XmlNode objNode in ConfigurationNode.ChildNodes)
            {
                ResourceSchedulingViewSetup setup = new ResourceSchedulingViewSetup(objNode);
                // Child nodes that are not ViewSetup elements produce empty setups, and HasData
                // filters them out here.
                if (setup.HasData())
                {
                    this.Add(setup);
                }
            }
        }
    }

    /// <summary>
    /// Defines a single view of search setup defaults
    /// </summary>
    public class ResourceSchedulingViewSetup
    {
        #region Properties
        /// <summary>
        /// The view the defaults here are to be applied to
        /// </summary>
        public ResourceSchedulingSearchViews SearchView
        {
            get;
            private set;
        }
        /// <summary>
        /// The column these settings are to be applied to
        /// in the given view
        /// </summary>
        public int? SearchColumn
        {
            get;
            private set;
        }
        /// <summary>
        /// The header name for the given column's header
        /// </summary>
        public string Name
        {
            get;
            private set;
        }
        /// <summary>
        /// The display order for the column
        /// </summary>
        public int Order
        {
            get;
            private set;
        }
        /// <summary>
        /// Whether the column is visible by default
        /// </summary>
        public bool? Visible
        {
            get;
            private set;
        }
        /// <summary>
        /// The width in pixels for the given column
        /// </summary>
        public int Width
        {
            get;
            private set;
        }
        #endregion

        public bool HasData()
        {
            // A setup is kept only if it names a column and sets at least one other value. Order 0
            // and Width 0 count as unset, so a setup that only sets Order=0 is discarded.
            return (this.SearchColumn != null) && (this.Order > 0 || this.Visible.HasValue || 
                !String.IsNullOrEmpty(this.Name) || this.Width >0);
        }

        public ResourceSchedulingViewSetup() {}

        /// <summary>
        /// Constructor to instantiate a view setup
        /// </summary>
        /// <param name="ConfigurationNode"></param>
        public ResourceSchedulingViewSetup(XmlNode ConfigurationNode)
        {
            if (ConfigurationNode == null) return;
            if (ConfigurationNode.Name.ToLower() != "viewsetup") return;
            foreach (XmlNode objNode in ConfigurationNode.ChildNodes)
            {
                if (objNode.NodeType == XmlNodeType.Element)
                {
                    switch (objNode.Name.ToLower())
                    {
                        case "view":
                            // Enum.Parse and the Convert calls throw on bad text, so one malformed
                            // setup fails the whole list.
                            this.SearchView = (ResourceSchedulingSearchViews)Enum.Parse(typeof(ResourceSchedulingSearchViews), objNode.InnerText);
                            break;
                        case "column":
                            this.SearchColumn = Convert.ToInt32(objNode.InnerText);
                            break;
                        case "name":
                            this.Name = objNode.InnerText;
                            break;
                        case "order":
                            this.Order = Convert.ToInt32(objNode.InnerText);
                            break;
                        case "visible":
                            // Convert.ToBoolean accepts only "True" or "False", ignoring case and
                            // surrounding whitespace.
                            this.Visible = Convert.ToBoolean(objNode.InnerText);
                            break;
                        case "width":
                            this.Width = Convert.ToInt32(objNode.InnerText);
                            break;
                    }
                }
            }
        }
    }
}
