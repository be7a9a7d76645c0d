/*
 * Builds a quote-header settings object from an XML element whose child elements are dispatched by
 * name. Option lists are loaded by their own LoadSerialization, and the brand list is parsed from
 * comma-separated text. Seven header field descriptors are resolved from an optional
 * CustomQuoteHeader section, with a generated default for each field that is not configured. All
 * loading runs once from the constructor, so the lists must exist before LoadSerialization fills
 * them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IASIQuoteHeader;
using ZALDETIA.IDataAccess;
using ZALDETIA.LogUtility;

namespace ZALDETIA.BaseQuoteHeaderCustomControl
{
    public class AlveVioCustomParadigmConfig
    {
        public ComboBoxOptionList LockoutOptions { get; set; }
        public ComboBoxOptionList PackagingOptions { get; set; }
        public ComboBoxOptionList CustomerCareOptions { get; set; }
        public ComboBoxOptionList TakenByOptions { get; set; }
        public BaseQuoteHeaderField JobSiteDeliveryField { get; set; }
        public BaseQuoteHeaderField CustomerCareField { get; set; }
        public BaseQuoteHeaderField PackagingField { get; set; }
        public BaseQuoteHeaderField TakenByField { get; set; }
        public BaseQuoteHeaderField OrderedByField { get; set; }
        public BaseQuoteHeaderField ERPNumberField { get; set; }
        public BaseQuoteHeaderField LockoutField { get; set; }

        /// <summary>
        /// Stays an empty list unless a BrandsForLeadTime element has non-empty text, and is
        /// replaced rather than appended to when one does.
        /// </summary>
        public List<string> BrandsForLeadTime { get; private set; }

        /// <summary>
        /// The four option lists and the brand list are created before loading because
        /// LoadSerialization calls Clear and LoadSerialization on them directly.
        /// </summary>
        public AlveVioCustomParadigmConfig(XmlElement element)
        {
            PackagingOptions = new ComboBoxOptionList();
            CustomerCareOptions = new ComboBoxOptionList();
            TakenByOptions = new ComboBoxOptionList();
            LockoutOptions = new ComboBoxOptionList();
            BrandsForLeadTime = new List<string>();
            LoadSerialization(element);
        }
        private void LoadSerialization(XmlElement element)
        {
            PackagingOptions.Clear(); 
            CustomerCareOptions.Clear();
            TakenByOptions.Clear();
            JobSiteDeliveryField = null;
            CustomerCareField = null;
            PackagingField = null;
            TakenByField = null;
            OrderedByField = null;
            ERPNumberField = null;
            // Records whether a CustomQuoteHeader child was seen, so defaults are generated only
            // when none was present.
            bool loadedCustomQuoteHeaderFields = false;

            if (element != null)
            {
                foreach (XmlNode node in element.ChildNodes)
                {
                    var ele = node as XmlElement;
                    // Text, comment and whitespace nodes are skipped, and element names not
                    // matched below are ignored.
                    if (ele == null)
                    {
                        continue;
                    }

                    var quoteEleType = ele.Name;
                    switch (quoteEleType)
                    {
                        case "PackagingOptions":
                            PackagingOptions.LoadSerialization((XmlElement) ele);
                            break;
                        case "CustomerCareOptions":
                            CustomerCareOptions.LoadSerialization((XmlElement) ele);
                            break;
                        case "TakenByOptions":
                            TakenByOptions.LoadSerialization((XmlElement) ele);
                            break;
                        case "CustomQuoteHeader":
                            // The whole element, tag included, is reparsed as a configuration. If
                            // several CustomQuoteHeader elements appear, each one reinitializes
                            // all seven fields, so the last one wins.
                            var quoteHeaderConfig = new BaseQuoteHeaderConfiguration(ele.OuterXml);
                            InitializeQuoteHeaderFields(quoteHeaderConfig);
                            loadedCustomQuoteHeaderFields = true;
                            break;
                        case "BrandsForLeadTime":
                        {
                            var builderElement = (XmlElement) ele;
                            // Empty text leaves any earlier brand list in place, and continue
                            // moves on to the next child node.
                            if (String.IsNullOrEmpty(builderElement.InnerText))
                            {
                                continue;
                            }

                            // Entries are not trimmed or filtered, so "A, B,,C" yields "A", " B",
                            // "" and "C".
                            BrandsForLeadTime = builderElement.InnerText.Split(new[] {','}).ToList();
                            break;
                        }

                        case "LockoutOptions":
                            LockoutOptions.LoadSerialization(ele);
                            break;
                    }
                }
            }

            // With a null configuration every field falls back to its default descriptor, so no
            // field property is left null after loading.
            if (loadedCustomQuoteHeaderFields == false)
            {
                InitializeQuoteHeaderFields(null);
            }
        }

        /// <summary>
        /// Only ERPNumber is passed alwaysReadOnly true, so it is forced read-only whether or not
        /// it is configured.
        /// </summary>
        private void InitializeQuoteHeaderFields(BaseQuoteHeaderConfiguration Fields)
        {
            JobSiteDeliveryField = GetField(Fields, "JobSiteDelivery", false, "Job Site Delivery:");
            CustomerCareField = GetField(Fields, "CustomerCare", false, "Customer Care:"); 
            PackagingField = GetField(Fields, "Packaging", false, "Packaging:");
            TakenByField = GetField(Fields, "TakenBy", false, "Taken By:");
            OrderedByField = GetField(Fields, "OrderedBy", false, "Ordered By:");
            ERPNumberField = GetField(Fields, "ERPNumber", true, "ERP Number:"); 
            LockoutField = GetField(Fields, "LockoutStatus", false,"Lockout Option");
        }

        /// <summary>
        /// Looks up the field by internal name in ConfigValues. A missing configuration or missing
        /// key leaves csetting null, which makes the other overload build a default.
        /// </summary>
        private static BaseQuoteHeaderField GetField(BaseQuoteHeaderConfiguration settings, string internalName,
            bool alwaysReadOnly, string defaultName)
        {
            BaseQuoteHeaderField csetting = null;
            if (settings != null)
            {
                settings.ConfigValues.TryGetValue(internalName, out csetting);
            }
            return GetField(csetting, internalName, alwaysReadOnly, defaultName);
        }

        /// <summary>
        /// Always returns a new writeable copy, so forcing read-only here never changes the
        /// descriptor stored in the configuration.
        /// </summary>
        private static BaseQuoteHeaderField GetField(BaseQuoteHeaderField settings, string internalName, bool alwaysReadOnly, string defaultName)
        {

            BaseQuoteHeaderFieldWriteable s;
            if (settings == null)
            {
                // The default is visible to all users, uses the supplied label, and is read-only
                // only when alwaysReadOnly is set.
                s = new BaseQuoteHeaderFieldWriteable(internalName, 0);
                s.SetName(defaultName);
                s.SetVisible(true);
                s.SetVisibleToAllUsers(true);

                s.SetReadOnly(alwaysReadOnly);
            }
            else
            {
                // A configured field keeps all its own flags when alwaysReadOnly is false.
                s = new BaseQuoteHeaderFieldWriteable(settings);
                if (alwaysReadOnly)
                {
                    s.SetReadOnly(true);
                    s.SetReadOnlyExternal(true);
                    // For forced read-only fields, the external read-only flag is also set and the
                    // edit-security override value is replaced.
                    s.SetOverrideEditSecurity("");
                }
            }

            return s;
            
        }
    }
}
