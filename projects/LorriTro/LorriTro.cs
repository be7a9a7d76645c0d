/*
 * Reads a custom XML configuration element into typed settings that callers read through
 * properties. The constructor first creates the empty lists and the web service size defaults,
 * then hands the element to LoadConfiguration. LoadConfiguration walks the element's direct
 * children, matches their names without regard to case, and either parses the text into a property
 * or passes the node to one of three helpers that build workflow association, quantity review and
 * workflow filter field entries. The two CAD export report names and the lead-time brand list live
 * in static fields, so every instance shares them and a later instance can change or keep what an
 * earlier one read. Scalar settings whose element is absent or fails to parse keep their prior
 * values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Runtime.InteropServices;
using PrineDex;


namespace LorriTro
{
    /// <summary>
    /// All custom configuration settings
    /// </summary>
    public class LorriTro
    {

        /// <summary>
        /// Constructor
        /// </summary>
        public LorriTro(XmlElement customXML)
        {
            // The lists must exist before LoadConfiguration runs, because the loader and its
            // helpers call Add on them. Property initializers run first and set these to null, and
            // these lines replace that.
            WorkflowAssociations = new List<WorkflowAssociationMapping>();
            ReviewQuantityConditions = new List<ReviewQuantityCondition>();
            WorkFlowFilterFields = new WorkflowFieldList();
            CALRILIN_WFQShippingBranches = new List<string>();
            CALRILIN_WFQShippingMethods = new List<string>();
            // These are fallback limits, kept when the XML has no matching element or its text
            // does not parse. A parsable value read during loading overwrites them.
            CustomWebServiceMaxArrayLength = 671088640;
            CustomWebServiceMaxReceivedMessageSize = 671088640;
            CustomWebServiceMaxStringContentLength = 671088640;
            // Loading runs last so that parsed values overwrite the defaults set above.
            LoadConfiguration(customXML);
        }

        /// <summary>
        /// Report name for cad export
        /// </summary>
        static string m_sReportWithBorderName;
        /// <summary>
        /// Returns the static field, so every instance reports the names loaded by any instance
        /// rather than its own XML.
        /// </summary>
        public string ReportWithBorderName { get { return m_sReportWithBorderName; } }

        /// <summary>
        /// Report name for cad export
        /// </summary>
        static string m_sReportWithoutBorderName;
        /// <summary>
        /// Shares the same static lifetime and loading rule as the border report name.
        /// </summary>
        public string ReportWithoutBorderName { get { return m_sReportWithoutBorderName; } }

        /// <summary>
        /// Part production lead time
        /// </summary>
        public int PartProductionLeadTime { get; set; } 

        /// <summary>
        /// CustomWebService MaxStringContentLength configuration setting.
        /// </summary>
        public int CustomWebServiceMaxStringContentLength { get; private set; }

        /// <summary>
        /// CustomWebService MaxArrayLength configuration setting.
        /// </summary>
        public Int32 CustomWebServiceMaxArrayLength { get; private set; }

        /// <summary>
        /// CustomWebService MaxReceivedMessageSize configuration setting.
        /// </summary>
        public Int64 CustomWebServiceMaxReceivedMessageSize { get; private set; } 

        /// <summary>
        /// Brands for Lead-Time to be considered in Estimated Production Completion Date calculation.
        /// </summary>

        static List<string> m_lBrandsForLeadTime = new List<string>();
        /// <summary>
        /// Hands out the shared static list itself. A later load with non-empty text replaces the
        /// list object, so a reference taken earlier keeps the old entries.
        /// </summary>
        public List<string> BrandsForLeadTime { get { return m_lBrandsForLeadTime; } }

        public string BuyoutShadingValue { get; set; } = null;

        public string BuyoutIconPath { get; set; } = null;

        public string PartConnectionString { get; set; } = null;

        /// <summary>
        /// The constructor replaces this null initializer with an empty list, so the property is
        /// non-null after construction unless a caller assigns null.
        /// </summary>
        public List<WorkflowAssociationMapping> WorkflowAssociations { get; set; } = null;

        public bool CreateNewPO { get; set; } = true;

        public List<ReviewQuantityCondition> ReviewQuantityConditions { get; set; } = null;

        /// <summary>
        /// Callers cannot replace this list, but the filter field loader fills it through Add.
        /// </summary>
        public WorkflowFieldList WorkFlowFilterFields { get; private set; } = null;

        /// <summary>
        /// Stays Guid.Empty when the BuyoutsUserID element is missing, empty or not a valid Guid.
        /// </summary>
        public Guid BuyoutsUserID { get; private set; }

        /// <summary>
        /// Workflow Field Name in Paradigm for WFQ's Additional Notes
        /// </summary>
        public string CALRILIN_WFQAdditionalNotes { get; set; } = null;

        /// <summary>
        /// Workflow Field Name in Paradigm for WFQ's Requested ship date
        /// </summary>
        public string CALRILIN_WFQRequestedDate { get; set; } = null;

        /// <summary>
        /// Workflow Field Name in Paradigm for WFQ's 'Expedited shipping' check box
        /// </summary>
        public string CALRILIN_WFQExpeditedShipping { get; set; } = null;

        /// <summary>
        ///  List of shipping methods
        /// </summary>
        public List<string> CALRILIN_WFQShippingMethods { get; set; } = null;

        /// <summary>
        /// Shipping branches which can be used for WFQ
        /// </summary>
        public List<string> CALRILIN_WFQShippingBranches { get; set; } = null;

        /// <summary>
        /// Master Database Name
        /// </summary>
        public string ParadigmMasterDatabaseName { get; private set; } = null;

        /// <summary>
        /// Master Database Password
        /// </summary>
        public string ParadigmMasterDatabasePassword { get; private set; } = null;

        /// <summary>
        /// loads the custom configuration settings
        /// from the given XML element
        /// </summary>
        private void LoadConfiguration(XmlElement customXML)
        {
            // A null element loads nothing and leaves every constructor default in place.
            if (customXML != null)
            {
                // Custom Node
                foreach (XmlNode xmlnChld in customXML.ChildNodes)
                {
                    // ChildNodes also includes comment and text nodes. The cast yields null for
                    // those, so both checks below skip them.
                    var xChild = xmlnChld as XmlElement;

                    // CAD Export Report Names
                    if (xChild != null && xChild.Name.ToLower() == "cadexportreportnames")
                    {
                        // Names are read only while at least one static name is still empty. Once
                        // both are set, CAD names in any later configuration, including one given
                        // to another instance, are ignored.
                        if (string.IsNullOrEmpty(m_sReportWithBorderName) || string.IsNullOrEmpty(m_sReportWithoutBorderName))
                        {
                            foreach (XmlNode innerNode in xChild.ChildNodes)
                            {
                                var innerElement = innerNode as XmlElement;
                                if (innerElement != null)
                                {
                                    // Inner names are also compared lower-cased. Unknown inner
                                    // elements are passed over, and a repeated one overwrites the
                                    // earlier value.
                                    switch (innerElement.Name.ToLower())
                                    {
                                        case "reportwithbordername":
                                            m_sReportWithBorderName = innerNode.InnerText;
                                            break;
                                        case "reportwithoutbordername":
                                            m_sReportWithoutBorderName = innerNode.InnerText;
                                            break;
                                    }
                                }
                            }
                        }
                    }

                    // The CAD report element also reaches this switch, but it matches no case, so
                    // nothing more happens for it.
                    if (xChild != null)
                    {
                        // The name is upper-cased, so partProductionLeadTime and
                        // PARTPRODUCTIONLEADTIME both hit the first case. Each case ends in
                        // continue to move to the next child, and names with no case are ignored.
                        switch (xChild.Name.ToUpper())
                        {
                            // PartProductionLeadTime setting
                            case "PARTPRODUCTIONLEADTIME":

                                // Text that is not an integer, such as 5.5 or an empty element,
                                // skips the assignment, so the current value stays (0 unless set
                                // earlier).
                                if (!int.TryParse(xmlnChld.InnerText, out int iPartLeadTime))
                                    continue;

                                PartProductionLeadTime = iPartLeadTime;
                                continue;

                            // CustomWebService MaxStringContentLength setting
                            case "CUSTOMWEBSERVICEMAXSTRINGCONTENTLENGTH":

                                if (!int.TryParse(xmlnChld.InnerText, out int iMaxStringContentLength))
                                    continue;

                                CustomWebServiceMaxStringContentLength = iMaxStringContentLength;
                                continue;

                            // CustomWebService MaxArrayLength setting
                            case "CUSTOMWEBSERVICEMAXARRAYLENGTH":

                                if (!int.TryParse(xmlnChld.InnerText, out int iMaxArrayLength))
                                    continue;

                                CustomWebServiceMaxArrayLength = iMaxArrayLength;
                                continue;

                            // CustomWebService MaxReceivedMessageSize setting
                            case "CUSTOMWEBSERVICEMAXRECEIVEDMESSAGESIZE":

                                // This is parsed as long because the property is Int64. A value
                                // like 3000000000 is accepted here, but it would fail the int
                                // parses above.
                                if (!long.TryParse(xmlnChld.InnerText, out long lMaxReceivedMessageSize))
                                    continue;

                                CustomWebServiceMaxReceivedMessageSize = lMaxReceivedMessageSize;
                                continue;

                            // Brands for Lead Time
                            case "BRANDSFORLEADTIME":
                                // An empty element keeps the current shared list.
                                if (string.IsNullOrEmpty(xmlnChld.InnerText))
                                    continue;

                                // The split does not trim, so "A, B" yields "A" and " B", and
                                // "A,,B" yields an empty middle entry. The assignment replaces the
                                // static list for all instances.
                                m_lBrandsForLeadTime = xmlnChld.InnerText.Split(',').ToList();
                                continue;

                            case "BUYOUTSLINEITEMSHADEHEXVALUE":
                                // An empty element leaves the null default, so callers see null
                                // rather than an empty string when the value is blank.
                                if (string.IsNullOrEmpty(xmlnChld.InnerText)) continue;

                                BuyoutShadingValue = xmlnChld.InnerText;
                                continue;

                            case "BUYOUTICONPATH":
                                if (string.IsNullOrEmpty(xmlnChld.InnerText)) continue;

                                BuyoutIconPath = xmlnChld.InnerText;
                                continue;

                            case "PARTCONNECTIONSTRING":
                                if (string.IsNullOrEmpty(xmlnChld.InnerText)) continue;

                                PartConnectionString = xmlnChld.InnerText;
                                continue;

                            case "BUYOUTSUSERID":
                                if (string.IsNullOrEmpty(xmlnChld.InnerText)) continue;

                                // Guid.TryParse overwrites this initial value in every case, so
                                // the initializer only satisfies definite assignment.
                                Guid result = Guid.Empty;

                                // Invalid text leaves BuyoutsUserID unchanged.
                                if (!Guid.TryParse(xmlnChld.InnerText, out result))
                                    continue;

                                this.BuyoutsUserID = result;
                                continue;

                            case "CREATENEWPO":
                                if (string.IsNullOrEmpty(xmlnChld.InnerText)) continue;

                                bool bResult = true;
                                // bool.TryParse accepts only true or false, ignoring case and
                                // surrounding whitespace. Values like 1 or yes leave CreateNewPO
                                // at its current value, which is true by default.
                                if (!bool.TryParse(xmlnChld.InnerText, out bResult))
                                    continue;
                                this.CreateNewPO = bResult;
                                continue;

                            case "ADDITIONALWORKFLOWFILTERFIELDS":
                                // Each of the three helpers appends to its list, so repeating a
                                // section element adds more entries rather than replacing earlier
                                // ones.
                                ProcessAdditionalWorkflowFilterFields(xmlnChld);
                                continue;

                            case "QUANTITYBASEDREVIEW":
                                ProcessQuantityBasedReview(xmlnChld);
                                continue;

                            case "WORKFLOWASSOCIATIONS":
                                ProcessWorkflowAssociations(xmlnChld);
                                continue;

                            case "CALRILIN_WFQADDITIONALNOTES":
                                // The value is stored upper-cased. Unlike the buyout settings
                                // there is no empty check, so an empty element still overwrites
                                // the null default.
                                CALRILIN_WFQAdditionalNotes = (xmlnChld.InnerText).ToUpper();
                                continue;

                            case "CALRILIN_WFQREQUESTEDDATE":
                                CALRILIN_WFQRequestedDate = (xmlnChld.InnerText).ToUpper();
                                continue;

                            case "CALRILIN_WFQEXPEDITEDSHIPPING":
                                CALRILIN_WFQExpeditedShipping = (xmlnChld.InnerText).ToUpper();
                                continue;

                            case "CALRILIN_WFQSHIPPINGMETHODS":
                                // Every child node's text is appended in document order without
                                // de-duplication. Repeating the parent element adds to the same
                                // list.
                                foreach (XmlNode node in xmlnChld.ChildNodes)
                                {
                                    CALRILIN_WFQShippingMethods.Add(node.InnerText);
                                }
                                continue;

                            // List of Shipping Branches
                            case "SHIPPINGBRANCHESFORWFQ":
                                // The element name differs from the property's prefix. Entries
                                // accumulate the same way as the shipping methods.
                                foreach (XmlNode node in xmlnChld.ChildNodes)
                                {
                                    CALRILIN_WFQShippingBranches.Add(node.InnerText);
                                }
                                continue;

                            case "PARADIGMMASTERDATABASENAME":
                                // Taken verbatim, with no empty check or trimming, and a repeated
                                // element overwrites the earlier value.
                                ParadigmMasterDatabaseName = xmlnChld.InnerText;
                                continue;

                            case "PARADIGMMASTERDATABASEPASSWORD":
                                ParadigmMasterDatabasePassword = xmlnChld.InnerText;
                                continue;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds one mapping per child node of the section and appends it to WorkflowAssociations.
        /// WorkflowID and WorkflowType are found by exact, case-sensitive child names, unlike the
        /// case-insensitive top-level matching.
        /// </summary>
        private void ProcessWorkflowAssociations(XmlNode workflowAssociationsNode)
        {
            if (workflowAssociationsNode != null && workflowAssociationsNode.ChildNodes.Count > 0)
            {
                foreach (XmlNode workflowAssociationNode in workflowAssociationsNode.ChildNodes)
                {
                    WorkflowAssociationMapping workflowAssociationMapping = new WorkflowAssociationMapping();

                    XmlNode node = workflowAssociationNode.SelectSingleNode("WorkflowID");
                    if (node != null)
                    {
                        int workflowID = 0;
                        // On a parse failure TryParse sets workflowID to 0, so text like abc
                        // stores 0 rather than being skipped. A missing element leaves the
                        // property unassigned.
                        int.TryParse(node.InnerText, out workflowID);
                        workflowAssociationMapping.WorkflowID = workflowID;
                    }

                    node = workflowAssociationNode.SelectSingleNode("WorkflowType");
                    if(node != null)
                    {
                        int workflowType = 0;
                        int.TryParse(node.InnerText, out workflowType);
                        workflowAssociationMapping.WorkflowType = workflowType;
                    }

                    // The mapping is added even when neither element is present, so each child
                    // node yields one entry.
                    this.WorkflowAssociations.Add(workflowAssociationMapping);
                }
            }
        }

        /// <summary>
        /// Follows the same pattern for quantity review. Each child node becomes one condition,
        /// with Value kept as raw text and Quantity parsed as an integer, both found by exact child
        /// names.
        /// </summary>
        private void ProcessQuantityBasedReview(XmlNode quantityReviewNode)
        {
            if (quantityReviewNode != null && quantityReviewNode.ChildNodes.Count > 0)
            {
                foreach(XmlNode quantityReviewConditiontNode in quantityReviewNode.ChildNodes)
                {
                    ReviewQuantityCondition reviewCondition = new ReviewQuantityCondition();

                    XmlNode xmlnChld = quantityReviewConditiontNode.SelectSingleNode("Value");
                    if(xmlnChld != null)
                    {
                        reviewCondition.value = xmlnChld.InnerText;
                    }

                    xmlnChld = quantityReviewConditiontNode.SelectSingleNode("Quantity");
                    if(xmlnChld != null)
                    {
                        int iQuantity = 0;
                        // A non-numeric Quantity such as ten stores 0 instead of skipping the
                        // condition.
                        int.TryParse(xmlnChld.InnerText, out iQuantity);
                        reviewCondition.Quantity = iQuantity;
                    }

                    // The condition is appended even if both child elements are missing.
                    ReviewQuantityConditions.Add(reviewCondition);
                }
            }
        }

        /// <summary>
        /// Process Additional Workflow Filter fields node
        /// </summary>
        /// <param name="additionalWorkflowFilterFieldsNode"></param>
        private void ProcessAdditionalWorkflowFilterFields(XmlNode additionalWorkflowFilterFieldsNode)
        {
            // Each child of the section becomes one WorkflowField. Its four fields are looked up
            // by exact child names and copied as text, and missing ones are left unassigned.
            if (additionalWorkflowFilterFieldsNode != null && additionalWorkflowFilterFieldsNode.ChildNodes.Count > 0)
            {
                foreach (XmlNode filterFieldNode in additionalWorkflowFilterFieldsNode.ChildNodes)
                {
                    WorkflowField workflowField = new WorkflowField();

                    XmlNode xmlnChld = filterFieldNode.SelectSingleNode("WorkflowFieldName");
                    if (xmlnChld != null)
                    {
                        workflowField.WorkflowFieldName = xmlnChld.InnerText;
                    }

                    xmlnChld = filterFieldNode.SelectSingleNode("WorkflowFilterField");
                    if (xmlnChld != null)
                    {
                        workflowField.WorkflowFilterField = xmlnChld.InnerText;
                    }

                    xmlnChld = filterFieldNode.SelectSingleNode("SecondSortOrder");
                    if (xmlnChld != null)
                    {
                        workflowField.SecondSortOrder = xmlnChld.InnerText;
                    }

                    xmlnChld = filterFieldNode.SelectSingleNode("ThirdSortOrder");
                    if (xmlnChld != null)
                    {
                        workflowField.ThirdSortOrder = xmlnChld.InnerText;
                    }

                    // Entries are appended in document order, so the list follows the order in the
                    // XML.
                    WorkFlowFilterFields.Add(workflowField);
                }
            }
        }
    }
}
