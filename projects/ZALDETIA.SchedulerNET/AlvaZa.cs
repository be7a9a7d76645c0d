/*
 * Writes the production run held by this provider into an indented XML report file. The scheduler
 * calls Initialize with its core, data access object and configuration, then sets RunData, which
 * also captures the run's work order list. GenerateMBSReportXML sorts that list by quote number
 * and then line number, and hands off to GenerateGenericXML. GenerateGenericXML writes a header
 * block and then one WorkOrder element per order, taking pictures from the data access object and
 * passing phone and fax values through FormatPhoneNumber. ReleaseTempResources drops the run, the
 * orders and the sort list, so RunData must be set again before another report is written.
 */
using System;
using System.Collections;
using System.Xml;
using TormeVex;
using TormeVex.Scheduling;

namespace  ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Implements IDataProvider and keeps the current run in fields between calls, so each instance
    /// holds one run's data at a time.
    /// </summary>
    public class AlvaZa : IDataProvider
    {
        //scheduler core
        private CallParadigm m_oCC; 
        
        //data access
        private BaseDataAccess m_oDA;
        
        //run info
        ProductionRun m_oRun;
        
        /// <summary>
        /// Taken from the run when RunData is set, then replaced by the sorted list in
        /// GenerateMBSReportXML; GenerateGenericXML and SetupGlassReport both read it.
        /// </summary>
        WorkOrderList m_oWorkOrders;
        
        //sorting
        ArrayList m_oSortOrder;
        
        //workstation fct_description
        string m_sWorkstationFilter;
        
        //filter on this department only
        ReportFilter m_eFilter;
        
        /// <summary>
        /// Supplies the width and height passed to the picture lookup for each work order.
        /// </summary>
        SchedulerConfiguration m_oConfig;
        
        //constructor
        public AlvaZa(){}
        
        //initialization
        public void Initialize(CallParadigm oCC, BaseDataAccess oDA, SchedulerConfiguration Configuration)
        {
            //get all the references we need.
            m_oCC = oCC; //Core of the scheduler.
            m_oDA = oDA; //To access the data from the result DataStore
            // The configuration is read only for the picture resolution in GenerateGenericXML, so
            // Initialize must run before any report is generated.
            m_oConfig = Configuration;
            // The sort list starts empty on each Initialize; the SortOrder setter can replace it.
            m_oSortOrder = new ArrayList();
            
            // for filtering
            m_eFilter = ReportFilter.None;
        }

        /// <summary>
        /// This function is called after the reports have been generated, and the 
        /// scheduler wants to regain memory resources
        /// </summary>
        public void ReleaseTempResources()
        {
                //release working memory        
            m_oWorkOrders = null;
            // Once these are null, generating a report before RunData is set again throws a
            // NullReferenceException at the first use of m_oWorkOrders.
            m_oRun = null;
            m_oSortOrder = null;
        }

        public ProductionRun RunData
        {
            // set the run data 
            set
            {
                // Orders is read from the new run straight away, so assigning a null run throws
                // here rather than at report time.
                m_oRun = value;
                // The field keeps the list reference returned at this moment; assigning a
                // different list to the run's Orders later is not seen until RunData is set again.
                m_oWorkOrders = m_oRun.Orders;
            }
            
            get
            {return m_oRun;}
        }
        

        /// <summary>
        /// These write-only setters each store the given value in its field and do nothing more.
        /// </summary>
        public ArrayList SortOrder
        {
            set
            {
                m_oSortOrder = value;
            }
        }
        public string WorkstationFilter
        {
            set
            {
                m_sWorkstationFilter = value;
            }
        }
        public ReportFilter Filter
        {
            set
            {
                m_eFilter = value;
            }
        }
        public void GenerateMBSReportXML(string Path)
        {

            //sorting
            m_oWorkOrders.ClearSortOrder();
            // Sort keys are cleared first so that keys from an earlier call do not accumulate.
            // Quote number is the primary key, and line number orders the work orders that share a
            // quote number.
            m_oWorkOrders.AddSortColumn(WorkOrder.SortByQuoteNumber);
            m_oWorkOrders.AddSortColumn(WorkOrder.SortByLineNumber);
            // SortMe returns a list that replaces the field, so the XML writer and
            // SetupGlassReport both see the sorted order.
            m_oWorkOrders = m_oWorkOrders.SortMe();

            // The path goes straight to XmlTextWriter, which creates the file or overwrites an
            // existing one.
            GenerateGenericXML(Path);

        }

        public void GenerateMBSReportXML(string Path, ArrayList TablesAsProductionRuns)
        {
        }

        public void GenerateGlassReportXML(string Path, ArrayList TablesAsProductionRuns)
        {
        }
        
        public void GenerateCustomItemsReportXML(string Path, ArrayList TablesAsProductionRuns)
        {
        }

        public void GenerateGlassReportXML(string Path)
        {
        }


        public void GenerateCustomItemsReportXML(string Path)
        {
        }

        /// <summary>
        /// Returns the current order list: sorted if GenerateMBSReportXML has run, and null before
        /// RunData is set or after ReleaseTempResources.
        /// </summary>
        public WorkOrderList SetupGlassReport()
        {
            return m_oWorkOrders;
        }


        private void GenerateGenericXML(string Path)
        {
            // A null encoding makes XmlTextWriter write UTF-8 and leave the encoding attribute
            // out.
            XmlTextWriter writer = new XmlTextWriter(Path, null);
            // The finally block closes the writer even when writing throws, so the file is
            // released; a partly written file can remain on disk.
            try
            {
            writer.Formatting = Formatting.Indented;

            // WriteStartDocument is never called, so the file has no XML declaration. The root
            // MBSReport holds a HeaderData element followed by a WorkOrders element.
            writer.WriteStartElement("MBSReport");
            writer.WriteStartElement("HeaderData");
            
            writer.WriteStartElement("NumberOfItemsOnRun");
            // This is the count of the list after sorting; for an empty run it is "0", even though
            // a placeholder WorkOrder is written below.
            writer.WriteString(m_oWorkOrders.Count.ToString());
            writer.WriteEndElement();
            
            writer.WriteStartElement("ProductionEstTimeSpan");
            // ToString uses the current culture, so the decimal separator in the hours, and the
            // date format below, depend on the machine that writes the report.
            writer.WriteString(m_oRun.TotalHours.ToString());
            writer.WriteEndElement();
            
            writer.WriteStartElement("ProductionRunID");
            writer.WriteString(m_oRun.ID.ToString());
            writer.WriteEndElement();
            
            writer.WriteStartElement("EstStartDateTime");
            writer.WriteString(m_oRun.EstimatedStartDate.ToString());
            writer.WriteEndElement();

			writer.WriteStartElement("ProductionRunName");
			writer.WriteString(m_oRun.Name);
			writer.WriteEndElement();

            //Header Order Fields
            writer.WriteStartElement("HeaderOrderField1");
            // HeaderOrderField1 to HeaderOrderField10 are copied unchanged from the run's
            // HeadField1 to HeadField10.
            writer.WriteString(m_oRun.HeadField1);
            writer.WriteEndElement();
            
            writer.WriteStartElement("HeaderOrderField2");
            writer.WriteString(m_oRun.HeadField2);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField3");
            writer.WriteString(m_oRun.HeadField3);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField4");
            writer.WriteString(m_oRun.HeadField4);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField5");
            writer.WriteString(m_oRun.HeadField5);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField6");
            writer.WriteString(m_oRun.HeadField6);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField7");
            writer.WriteString(m_oRun.HeadField7);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField8");
            writer.WriteString(m_oRun.HeadField8);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField9");
            writer.WriteString(m_oRun.HeadField9);
            writer.WriteEndElement();

            writer.WriteStartElement("HeaderOrderField10");
            writer.WriteString(m_oRun.HeadField10);
            writer.WriteEndElement();

            // This closes HeaderData. Flushing here writes the whole header to the file before any
            // work order is processed.
            writer.WriteEndElement();
            writer.Flush();
            

            writer.WriteStartElement("WorkOrders");

            // An empty run still gets one WorkOrder element with the same child elements as a real
            // order, so the report always has at least one entry.
            if (m_oWorkOrders.Count == 0)
            {
                writer.WriteStartElement("WorkOrder");

                writer.WriteStartElement("QuoteID");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("QuoteNumber");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("Picture");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("Qty");
                // Only Qty and Description carry text in the placeholder; every other child is an
                // empty element.
                writer.WriteString("No Data Available");
                writer.WriteEndElement();

                writer.WriteStartElement("UOM");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("LineNumber");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("ShipDate");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("ShippingBranch");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("Description");
                writer.WriteString("No Data Available");
                writer.WriteEndElement();

                writer.WriteStartElement("LI_ID");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("TrackID");
                writer.WriteString("");
                writer.WriteEndElement();
       
                writer.WriteStartElement("ItemNumber");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingName");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingAddress1");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingAddress2");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingAddress3");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingCity");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingState");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("ShippingZip");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingPhone");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingFax");
                writer.WriteString("");
                writer.WriteEndElement();
                    
                writer.WriteStartElement("ShippingIntegrationID");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField1");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField2");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField3");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField4");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField5");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField6");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField7");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField8");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField9");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteStartElement("WorkOrderField10");
                writer.WriteString("");
                writer.WriteEndElement();

                writer.WriteEndElement();
                writer.Flush();
            }
            else 
            {
                // Orders are written in list order, which is the quote-then-line order set by
                // GenerateMBSReportXML.
                for (int Idx=0; Idx < m_oWorkOrders.Count; Idx++)
                {
                    WorkOrder oWO = m_oWorkOrders[Idx];
                    

                    writer.WriteStartElement("WorkOrder");

                    writer.WriteStartElement("QuoteID");
                    writer.WriteString(oWO.QuoteID.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("QuoteNumber");
                    writer.WriteString(oWO.QuoteNumber);
                    writer.WriteEndElement();


                    writer.WriteStartElement("Picture");
                    // The picture string comes from the data access object, keyed by the line item
                    // ID as text and sized by the configured resolution; a failure there
                    // propagates out through the finally block.
                    writer.WriteString(m_oDA.GetImageForWorkOrder(oWO.LineItemID.ToString(), m_oConfig.ResolutionWidth,m_oConfig.ResolutionHeight));
                    writer.WriteEndElement();

                    writer.WriteStartElement("Qty");
                    writer.WriteString(oWO.Quantity.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("UOM");
                    // Assembly-rule items always report "EA" here, while all other items report
                    // their own UOM.
                    if(oWO.ConfiguratorType == ConfiguratorTypes.AssemblyRule)
                    {
                        writer.WriteString("EA");
                    }
                    else
                    {
                        writer.WriteString(oWO.UOM);
                    }
                                    
                    writer.WriteEndElement();

                    writer.WriteStartElement("LineNumber");                 
                    writer.WriteString(oWO.LineNumber.ToString());
                    writer.WriteEndElement();
           

                    // ship date: -1 day
                    // make sure we aren't on a weekend
                    DateTime dt;
                    // The report date is the business day before the ship date. For example, a
                    // Monday ship date goes back one day to Sunday, the loop then steps back to
                    // Saturday and then Friday, and Friday is written. A Tuesday ship date gives
                    // Monday without entering the loop.
                    dt = oWO.ShipDate.AddDays(-1);
                    while (dt.DayOfWeek == DayOfWeek.Saturday || dt.DayOfWeek == DayOfWeek.Sunday)
                    {
                        dt = dt.AddDays(-1);
                    }

                    writer.WriteStartElement("ShipDate");
                    // ToShortDateString uses the current culture's short date pattern.
                    writer.WriteString(dt.ToShortDateString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingBranch");
                    writer.WriteString(oWO.ShippingBranch);
                    writer.WriteEndElement();

                    writer.WriteStartElement("Description");
                    writer.WriteString(oWO.Description);
                    writer.WriteEndElement();

                    writer.WriteStartElement("LI_ID");
                    writer.WriteString(oWO.LineItemID.ToString());
                    writer.WriteEndElement();

                    writer.WriteStartElement("TrackID");
                    writer.WriteString(oWO.TrackID);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ItemNumber");
                    writer.WriteString(oWO.ItemNumber);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingName");
                    writer.WriteString(oWO.ShippingName);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingAddress1");
                    writer.WriteString(oWO.ShippingAddress1);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingAddress2");
                    writer.WriteString(oWO.ShippingAddress2);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingAddress3");
                    writer.WriteString(oWO.ShippingAddress3);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingCity");
                    writer.WriteString(oWO.ShippingCity);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingState");
                    writer.WriteString(oWO.ShippingState);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingZip");
                    writer.WriteString(oWO.ShippingZip);
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingPhone");
                    // Phone and fax numbers of ten or more characters are rewritten in
                    // parentheses-and-dash form, and null becomes an empty string.
                    writer.WriteString(FormatPhoneNumber(oWO.ShippingPhone));
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingFax");
                    writer.WriteString(FormatPhoneNumber(oWO.ShippingFax));
                    writer.WriteEndElement();

                    writer.WriteStartElement("ShippingIntegrationID");
                    writer.WriteString(oWO.ShippingIntegrationID);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField1");
                    // WorkOrderField1 to WorkOrderField7 carry PO number, UOM, room, work order
                    // number, shipping method, ordered-by and order-taken-by; fields 8 to 10 are
                    // always empty, matching the placeholder.
                    writer.WriteString(oWO.PONumber);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField2");
                    // This is the raw UOM, so an assembly-rule item shows "EA" in the UOM element
                    // but its own UOM here.
                    writer.WriteString(oWO.UOM);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField3");
                    writer.WriteString(oWO.Room);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField4");
                    writer.WriteString(oWO.WorkOrderNumber);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField5");
                    writer.WriteString(oWO.ShippingMethod);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField6");
                    writer.WriteString(oWO.OrderedBy);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField7");
                    writer.WriteString(oWO.OrderTakenBy);
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField8");
                    writer.WriteString("");
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField9");
                    writer.WriteString("");
                    writer.WriteEndElement();

                    writer.WriteStartElement("WorkOrderField10");
                    writer.WriteString("");
                    writer.WriteEndElement();

                    writer.WriteEndElement();
                    // Flushing after each order pushes that order's XML to the file before the
                    // next picture lookup.
                    writer.Flush();
                }
            }

            // This closes WorkOrders, and the next call closes the MBSReport root; the end calls
            // must match the open elements in reverse order.
            writer.WriteEndElement();

            writer.WriteEndElement();

            writer.Flush();
            }
            finally
            {
                // Close also flushes any remaining output and releases the file handle.
                writer.Close( );
            }
            
        }


        /// <summary>
        /// This function returns the value (string) of an attribute in the current node
        /// </summary>
        /// <param name="node">The XML Node </param>
        /// <param name="Count">The current node's attribute number</param>
        private string GetAttrValue(XmlNode node, int Count)
        {
            // Count is a zero-based position in the node's attribute collection, not an attribute
            // name.
            XmlNamedNodeMap Attributes = node.Attributes;
            return Attributes.Item(Count).Value ;
        }

        /// <summary>
        /// This function puts a string that contains numbers into a (###)###-####
        /// formatted string.  (Assumes that area code is included)
        /// </summary>
        /// <param name="PhoneNumber">string that contains numbers (and other non-important characters)</param>
        private string FormatPhoneNumber(string PhoneNumber)
        {
            
            // Null becomes an empty string, so the caller always has a string to write.
            if(PhoneNumber == null)
            {
                PhoneNumber = "";
            }
            else if(PhoneNumber.Length >= 10)
            {
                // Only the first ten characters are used, as groups of three, three and four, and
                // any characters after the tenth are dropped. For example, "1234567890" becomes
                // "(123)456-7890". Non-digit characters are not removed first, so they land in the
                // groups as they are. Strings shorter than ten characters are returned unchanged.
                PhoneNumber = "(" + PhoneNumber.Substring(0,3) + ")" + PhoneNumber.Substring(3,3) + "-" + PhoneNumber.Substring(6,4);
            }

            return PhoneNumber;
         
        }
        
    }
}
