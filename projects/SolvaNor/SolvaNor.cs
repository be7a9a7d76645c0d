using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using ZALDETIA.Controls.ZALDETIACalendarControl;
using WeltaRia.Log;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;
using PrineDex;
using LorriTro;

namespace SolvaNor
{
    public class SolvaNor
    {
        public static TimeZoneInfo ServerTimeZone { get; set; }

        /// <summary>
        /// Rebuilds the ship date picker's allowed range and excluded days for the quote. It stores
        /// the valid ship date list in the picker's Tag. If the picker value is not a valid ship
        /// date, it clears the value.
        /// </summary>
        public static void SetShipDateRestrictions(DateTime orderDate,
                                                   List<ClientDeliveryZone> deliveryZones,
                                                   DatePicker shipDatePicker,
                                                   clsQuotation quote,
                                                   clsApplicationObject appObject)
        {
            // Every restriction is cleared first so that limits from an earlier call never carry
            // over. When the rush override below applies, the picker is left fully open.
            shipDatePicker.ExcludedDays.Clear();
            shipDatePicker.ExcludedDays.ExcludedDaysoftheWeek.Clear();
            shipDatePicker.ExcludedDays.ExcludedDayList.Clear();
            shipDatePicker.ExcludedDays.MinDate = DateTime.MinValue;
            shipDatePicker.ExcludedDays.MaxDate = DateTime.MaxValue;

            //The dates are only left unrestricted for a rush order entered by a user with the override ship date security
            if (!quote.Rush || !appObject.User.ValidateSecurity("CALRILIN_OverrideShipDate"))
            {
                //Do our magic in the helper method
                ExcludedDatesList excludedDates = appObject.DataAccess.GetAllExcludedDates();
                // The longest lead time among all line items drives the whole order, so one slow
                // item pushes every ship date out.
                int leadTime = GetLongestLeadTime(quote);
                DateTime maxDate = DateTime.Today.AddDays(appObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                List<ValidShipDateInfo> validShipDates = GetValidShipDates(orderDate, deliveryZones, excludedDates, leadTime, maxDate, null);

                //Save this off for use in the SetShipDateView method in the quote control
                //Need it for rush orders so we don't regenerate the list
                shipDatePicker.Tag = validShipDates;

                // With no valid dates, min and max are both pinned to the order date, so the only
                // selectable day is the order day.
                if (validShipDates.Count == 0)
                {
                    //There are no valid ship dates so we are going to make WS behave as if it's a rush order
                    //by setting the ship date to the order date.  This will force WS to support rush orders
                    shipDatePicker.ExcludedDays.MinDate = orderDate;
                    shipDatePicker.ExcludedDays.MaxDate = orderDate;
                }
                else
                {
                    //Update the ship date picker so the dates are restricted
                    shipDatePicker.ExcludedDays.MinDate = orderDate;
                    // The picker's upper bound is counted from the order date. The valid date list
                    // above is bounded from today, so the two ranges match only when the order
                    // date is today.
                    shipDatePicker.ExcludedDays.MaxDate = orderDate.AddDays(appObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                    // This walk requires the valid dates to be in ascending order with no
                    // duplicates. GetValidShipDates builds them that way by scanning dates forward
                    // and adding at most one entry per date.
                    int validShipDatesIndex = 0;

                    //Add the dates between the valid dates to the excluded dates list.
                    //We are going to assume that the valid ship dates are in chronilogical order
                    DateTime excludedDate = orderDate;
                    // Each pass excludes every day up to the next valid date, then steps over that
                    // valid date. After the last valid date, the loop breaks and the for loop
                    // below excludes the remaining tail.
                    while (excludedDate <= shipDatePicker.ExcludedDays.MaxDate)
                    {
                        //If we haven't gotten to the next valid ship date just add the day to the collection of excluded days
                        while (excludedDate.Date < validShipDates[validShipDatesIndex].ShipDate.Date)
                        {
                            shipDatePicker.ExcludedDays.Add(excludedDate.Date);
                            excludedDate = excludedDate.AddDays(1);
                        }

                        //Skip over the valid ship date
                        excludedDate = excludedDate.AddDays(1);

                        if (validShipDatesIndex == validShipDates.Count - 1)
                        {
                            // Leaving here keeps the index inside the list. The tail of the range
                            // is then handled by the for loop after this one.
                            break;
                        }

                        validShipDatesIndex++;
                    }

                    //Add any dates that are past the last valid ship date
                    for (; excludedDate <= shipDatePicker.ExcludedDays.MaxDate; excludedDate = excludedDate.AddDays(1))
                    {
                        shipDatePicker.ExcludedDays.Add(excludedDate.Date);
                    }
                }

                //Clear out the ship date if it doesn't match
                if (!quote.Rush && !validShipDates.Any(x => x.ShipDate.Date == shipDatePicker.Value.Date))
                {
                    // MinValue is used as the "no ship date chosen" marker. Rush orders keep
                    // whatever value they had, even if it is not in the list.
                    shipDatePicker.Value = DateTime.MinValue;
                }
            }
        }

        /// <summary>
        /// Overload for callers that do not need the zone that produced the first valid date.
        /// </summary>
        public static List<ValidShipDateInfo> GetValidShipDates(DateTime orderTime,
                                                                List<ClientDeliveryZone> deliveryZonesForClient,
                                                                ExcludedDatesList excludedDates,
                                                                int leadTime,
                                                                DateTime maxDate,
                                                                LogUtility debugLog)
        {
            ClientDeliveryZone firstAvailableDeliveryZone;
            return GetValidShipDates(orderTime, deliveryZonesForClient, excludedDates, leadTime, maxDate, debugLog, out firstAvailableDeliveryZone);
        }

        //Business rules used to generate the ship dates
        //1. The ship day of the week must match the day of the week configured in the delivery zone
        //2. The ship date must be greater than or equal to the effective start date configured in the delivery zone
        //3. The ship date must be less than the effective end date configured in the delivery zone
        //4. If the order time is less than the cutoff time for the delivery zone and the ship date is the earliest matching ship date,
        //      then the ship date is valid.
        //5. If the order time is greater than the cutoff time, then we need to calculate a new earliest ship date based on the next valid ship
        //      date + lead time and test that against the order time  
        public static List<ValidShipDateInfo> GetValidShipDates(DateTime orderTime,
                                                                List<ClientDeliveryZone> deliveryZonesForClient,
                                                                ExcludedDatesList excludedDates,
                                                                int leadTime,
                                                                DateTime maxDate,
                                                                LogUtility debugLog,
                                                                out ClientDeliveryZone firstAvailableDeliveryZone)
        {
            if (debugLog != null)
            {
                debugLog.PostMessage("======================================");
            }
            
            // Stays null unless at least one date passes every rule.
            firstAvailableDeliveryZone = null;

            StringBuilder debugMessages = new StringBuilder();
            debugMessages.AppendLine();
            debugMessages.AppendLine("Order Time:\t" + orderTime.ToLongTimeString());
            debugMessages.AppendLine("Lead Time:\t" + leadTime);
            debugMessages.AppendLine("Max Date:\t" + maxDate);
            
            List<ValidShipDateInfo> validShipDates = new List<ValidShipDateInfo>();

            debugMessages.AppendLine("Excluded Dates (not including weekends):");
            // The set holds every excluded day in the order-to-max range, including weekend
            // entries. Weekend entries are left out of the debug text only, not out of the set.
            HashSet<DateTime> endOfWeekExcludedDates = new HashSet<DateTime>();
            foreach (DateTime endOfWeekExcludedDate in excludedDates
                .Select(x => x.ExcludedDay)
                .Where(x => x >= orderTime.Date && x <= maxDate)
                .OrderBy(x=>x))
            {
                if (endOfWeekExcludedDate.DayOfWeek != DayOfWeek.Sunday && endOfWeekExcludedDate.DayOfWeek != DayOfWeek.Saturday)
                {
                    debugMessages.AppendLine("\t\t" + endOfWeekExcludedDate.ToShortDateString());
                }

                endOfWeekExcludedDates.Add(endOfWeekExcludedDate);
            }
            debugMessages.AppendLine();
            
            debugMessages.AppendLine("There are " + deliveryZonesForClient.Count + " delivery zones for this client");
            // A client with no delivery zones can never have a valid ship date, so the result is
            // an empty list.
            if (deliveryZonesForClient.Count == 0)
            {
                debugMessages.AppendLine("There are no valid ship dates if the client isn't associated to any delivery zones");
                if (debugLog != null)
                {
                    debugLog.PostMessage(debugMessages.ToString());
                    debugLog.PostMessage("======================================" + Environment.NewLine);
                }
                return validShipDates;
            }

            //List all of the delivery zones
            foreach (ClientDeliveryZone deliveryZone in deliveryZonesForClient)
            {
                debugMessages.AppendLine(string.Format("\t\tName: {0} \tShip Day: {1} Effective Start: {2} \tEffective End:{3} \tRecurrence:{4}", deliveryZone.Name, deliveryZone.GetFirstDeliveryDayOfWeek(), deliveryZone.EffectiveStartDate, deliveryZone.EffectiveEndDate, deliveryZone.Reccurrence));    
            }
            debugMessages.AppendLine();

            //Calculate the first date to check based on the order time and lead time
            DateTime firstDateToCheck = orderTime.AddDays(-1);
            int remaining = Math.Max(leadTime, 1); //Minimum lead time of 1 day
            while (remaining > 0)
            {
                firstDateToCheck = firstDateToCheck.AddDays(1);
                if (!endOfWeekExcludedDates.Contains(firstDateToCheck.Date))
                {
                    remaining--;
                }
            }

            debugMessages.AppendLine("First date to check after accounting for lead time: " + firstDateToCheck.ToShortDateString());

            // dateToCheck carries the time of day from orderTime. Set lookups and stored ship
            // dates therefore use .Date, while the comparison with maxDate includes the time.
            for (DateTime dateToCheck = firstDateToCheck; dateToCheck <= maxDate; dateToCheck = dateToCheck.AddDays(1))
            {
                //If the date is one of the excluded dates then move to the next date
                if (endOfWeekExcludedDates.Contains(dateToCheck.Date))
                {
                    debugMessages.AppendLine("Date is excluded: " + dateToCheck.ToLongDateString());
                    continue;
                }

                debugMessages.AppendLine("Checking date: " + dateToCheck.ToLongDateString());

                // Zones are tried in list order. The first zone that passes all rules supplies the
                // delivery range and ends the loop, so each date appears at most once in the
                // result.
                foreach (ClientDeliveryZone deliveryZone in deliveryZonesForClient)
                {
                    //Rule 1 - Make sure the day of the week is correct
                    if (dateToCheck.DayOfWeek != deliveryZone.GetFirstDeliveryDayOfWeek())
                    {
                        debugMessages.AppendLine(string.Format("\tZone {0} is not valid for this day of the week", deliveryZone.Name));
                        //Move on to the next date
                        continue;
                    }

                    //Rule 2 - Make sure that the ship date is greater than or equal to the effective start date
                    if (deliveryZone.EffectiveStartDate > dateToCheck)
                    {
                        debugMessages.AppendLine(string.Format("\tZone {0} is not effective yet", deliveryZone.Name));
                        continue;
                    }

                    //Rule 3 - Check the end date (the MinValue means there is no end date
                    if (deliveryZone.EffectiveEndDate != DateTime.MinValue && deliveryZone.EffectiveEndDate <= dateToCheck)
                    {
                        debugMessages.AppendLine(string.Format("\tZone {0} is no longer effective", deliveryZone.Name));
                        continue;
                    }

                    //Rule 4 - Recurrence
                    if (deliveryZone.EffectiveStartDate != DateTime.MinValue && deliveryZone.Reccurrence == RecurrenceType.BiWeekly)
                    {
                        DateTime sundayCalc = deliveryZone.EffectiveStartDate;
                        // Moves back to the Sunday on or before the effective start, since
                        // DayOfWeek numbers Sunday as 0.
                        DateTime initialSunday = sundayCalc.AddDays(-(int)deliveryZone.EffectiveStartDate.DayOfWeek);

                        DateTime sundayCalc2 = dateToCheck.AddDays(-(int)dateToCheck.DayOfWeek);

                        // Whole weeks between the two Sundays. An even count is an on week and an
                        // odd count is an off week. Example: a start on Wednesday gives an initial
                        // Sunday 3 days earlier. A date 9 days after the start falls in the week
                        // whose Sunday is 7 days later, which is 1 week, an odd count, so that
                        // date is skipped.
                        if (((sundayCalc2 - initialSunday).Days / 7) % 2 == 1)
                        {
                            debugMessages.AppendLine(string.Format("\tZone {0}'s recurrence does not match", deliveryZone.Name));
                            continue;
                        }
                    }

                    //Rule 5 - Cutoff time (string comparison is hard because of possible differences in time zones
                    DateTime lastValidDeliveryDate = dateToCheck.Date;
                    int traverseDays = leadTime - 1;
                    while (traverseDays > 0)
                    {
                        if (!endOfWeekExcludedDates.Contains(lastValidDeliveryDate))
                        {
                            traverseDays--;
                        }
                        lastValidDeliveryDate = lastValidDeliveryDate.AddDays(-1);
                    }
                    // Keeps stepping back while the day is excluded, so the cutoff never lands on
                    // a holiday or weekend.
                    while (endOfWeekExcludedDates.Contains(lastValidDeliveryDate)) //Need to go back further if there are back to back holidays
                    {
                        lastValidDeliveryDate = lastValidDeliveryDate.AddDays(-1);
                    }
                    while (endOfWeekExcludedDates.Contains(lastValidDeliveryDate)) //Need to go back further if it's a weekend
                    {
                        lastValidDeliveryDate = lastValidDeliveryDate.AddDays(-1);
                    }

                    // The comparison is strict, so an order placed exactly at the cutoff misses
                    // this date for this zone. Both sides are local DateTime values with no time
                    // zone conversion.
                    if ((lastValidDeliveryDate + deliveryZone.CutoffTime) > orderTime)
                    {
                        ValidShipDateInfo validShipDateInfoToAdd = new ValidShipDateInfo();
                        validShipDateInfoToAdd.ShipDate = dateToCheck.Date;
                        // The delivery range uses the excluded set, so a delivery day that falls
                        // on an excluded day is dropped.
                        validShipDateInfoToAdd.DeliveryDateRange = BuildDeliveryDateRange(dateToCheck, deliveryZone, endOfWeekExcludedDates);
                        validShipDates.Add(validShipDateInfoToAdd);
                        if (firstAvailableDeliveryZone == null)
                        {
                            firstAvailableDeliveryZone = deliveryZone;
                        }
                        debugMessages.AppendLine(string.Format("\tZone {0} is valid for this date.", deliveryZone.Name));
                        break;
                    }

                    debugMessages.AppendLine(string.Format("\tZone {0} is not valid due to cutoff ({1})", deliveryZone.Name, lastValidDeliveryDate + deliveryZone.CutoffTime));
                }
            }

            if (debugLog != null)
            {
                debugLog.PostMessage(debugMessages.ToString());
                debugLog.PostMessage("======================================" + Environment.NewLine);
            }
            
            return validShipDates;
        }

        /// <summary>
        /// Lists the zone's delivery weekdays, Monday through Friday, within the ship date's week.
        /// Days in the excluded set are left out, so the list can be empty.
        /// </summary>
        private static List<DateTime> BuildDeliveryDateRange(DateTime shipdate, ClientDeliveryZone deliveryZone, HashSet<DateTime> excludedDates)
        {
            //This is broken out because we don't really care about the lead time.  We just use the first
            //day of the week for the ship date (that being Monday) to generate the delivery days
            List<DateTime> deliveryDate = new List<DateTime>();

            // Maps to the Monday of the ship date's week, using Sunday = 0. Example: a Wednesday
            // (3) gives 1 - 3 = -2, which is the Monday before. A Sunday ship date gives +1, which
            // is the following Monday.
            DateTime deliveryDateToCheck = shipdate.AddDays(1 - (int)shipdate.DayOfWeek).Date;
            if (deliveryZone.Monday && !excludedDates.Contains(deliveryDateToCheck))
            {
                deliveryDate.Add(deliveryDateToCheck);
            }

            deliveryDateToCheck = shipdate.AddDays(2 - (int)shipdate.DayOfWeek).Date;
            if (deliveryZone.Tuesday && !excludedDates.Contains(deliveryDateToCheck))
            {
                deliveryDate.Add(deliveryDateToCheck);
            }

            deliveryDateToCheck = shipdate.AddDays(3 - (int)shipdate.DayOfWeek).Date;
            if (deliveryZone.Wednesday && !excludedDates.Contains(deliveryDateToCheck))
            {
                deliveryDate.Add(deliveryDateToCheck);
            }

            deliveryDateToCheck = shipdate.AddDays(4 - (int)shipdate.DayOfWeek).Date;
            if (deliveryZone.Thursday && !excludedDates.Contains(deliveryDateToCheck))
            {
                deliveryDate.Add(deliveryDateToCheck);
            }

            deliveryDateToCheck = shipdate.AddDays(5 - (int)shipdate.DayOfWeek).Date;
            if (deliveryZone.Friday && !excludedDates.Contains(deliveryDateToCheck))
            {
                deliveryDate.Add(deliveryDateToCheck);
            }

            return deliveryDate;
        }

        /// <summary>
        /// Returns 0 for a quote with no line items. The callers then still apply the minimum lead
        /// time of one day.
        /// </summary>
        public static int GetLongestLeadTime(clsQuotation quote)
        {
            int leadTime = 0;            
        
            foreach (clsLineItemMaster oLIM in quote.LineItemMasters)
            {            
                foreach (clsLineItem oItem in oLIM.GetAllLineItems())
                {
                    if (oItem.LeadTime > leadTime)
                    {
                        leadTime = oItem.LeadTime;
                    }
                }
            }

            return leadTime;
        }

        /// <summary>
        /// Recomputes the estimated ship date from the original submission time, not from the
        /// current time. The quote header is cleared when no date is valid.
        /// </summary>
        public static void CalculateShipDate(clsQuotation quote, ExcludedDatesList lExcludedDates, List<ClientDeliveryZone> lDeliveryZones, DateTime dtMaxDate, DateTime dtCurrentShipDate, string logDirectory)
        {
            DateTime quoteOriginalSubmissionTime = GetQuoteOriginalSubmissionTime(quote);
            ClientDeliveryZone firstAvailableDeliveryZone;
            List<ValidShipDateInfo> validShipDates = GetValidShipDates(quoteOriginalSubmissionTime, lDeliveryZones, lExcludedDates, GetLongestLeadTime(quote), dtMaxDate, null, out firstAvailableDeliveryZone); 
            
            if (validShipDates.Count == 0)
            {
                ClearCustomQuoteHeaderInformation(quote);

                // The second run exists only to write the rule-by-rule trace to the log file. Its
                // result is not used.
                if (!string.IsNullOrEmpty(logDirectory))
                {
                    GetValidShipDates(quoteOriginalSubmissionTime, lDeliveryZones, lExcludedDates, GetLongestLeadTime(quote), dtMaxDate, new LogUtility(logDirectory, "CALRILIN_ShipDateRestrictions.log"));
                }
            }
            else
            {
                //Update the ship date if the current value doesn't match a valid ship date or the current value doesn't indicate the earliest ship date
                if (dtCurrentShipDate == DateTime.MinValue || !validShipDates.Any(x => x.ShipDate.Date == dtCurrentShipDate.Date) || validShipDates.First().ShipDate.Date > dtCurrentShipDate.Date)
                {
                    SetCustomQuoteHeaderInformation(quote, validShipDates.First(), firstAvailableDeliveryZone);
                }
            }
        }

        /// <summary>
        /// Returns MinValue when the XML, the node, or a parseable value is missing, because
        /// TryParse sets its output to MinValue on failure.
        /// </summary>
        public static DateTime GetEstimatedShipDateFromQuoteHeader(clsQuotation quote)
        {
            DateTime shipDateFromQuoteHeader = DateTime.MinValue;
            
            if (!string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);

                XmlNode customQuoteHeader = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/EstimatedShipDate");
                if (customQuoteHeader != null)
                {
                    // Read with the invariant culture it is written with (SetCustomQuoteHeaderInformation).
                    DateTime.TryParse(customQuoteHeader.InnerText, CultureInfo.InvariantCulture, DateTimeStyles.None, out shipDateFromQuoteHeader);
                }                        
            }

            return shipDateFromQuoteHeader;
        }

        public static Guid GetShipAddressIDFromQuoteHeader(clsQuotation quote)
        {
            Guid shipAddressID = Guid.Empty;

            if (!string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);

                XmlNode shippingAddressNode = doc.SelectSingleNode("QuoteHeaderXML/Shipping/ShippingAddress/shipid");
                if (shippingAddressNode != null)
                {
                    Guid.TryParse(shippingAddressNode.Attributes["Value"].Value, out shipAddressID);
                }
            }

            return shipAddressID;
        }

        /// <summary>
        /// ExtraFields[7] mirrors EstimatedShipDate, so both are cleared together.
        /// </summary>
        public static void ClearCustomQuoteHeaderInformation(clsQuotation quote)
        {
            quote.ExtraFields[7] = string.Empty;

            if (!string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);

                XmlNode customQuoteHeader = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader");
                if (customQuoteHeader != null)
                {
                    XmlNode shipDateNode = customQuoteHeader.SelectSingleNode("EstimatedShipDate");
                    if (shipDateNode != null)
                    {
                        shipDateNode.InnerText = string.Empty;
                    }

                    XmlNode deliveryRangeNode = customQuoteHeader.SelectSingleNode("EstimatedDeliveryDateRange");
                    if (deliveryRangeNode != null)
                    {
                        deliveryRangeNode.InnerText = string.Empty;
                    }

                    XmlNode deliveryZoneNode = customQuoteHeader.SelectSingleNode("DeliveryZone");
                    if (deliveryZoneNode != null)
                    {
                        deliveryZoneNode.InnerText = string.Empty;
                    }

                    // The XML is written back only when the custom header node exists. Otherwise
                    // the quote XML is left as it was.
                    quote.QuoteHeader.QuoteHeaderXML = doc.OuterXml;
                }
            }
        }

        public static void ClearCustomQuoteHeaderERP(clsQuotation quote)
        {
            if (!string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);

                XmlNode customQuoteHeader = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader");
                if (customQuoteHeader != null)
                {
                    XmlNode erpNode = customQuoteHeader.SelectSingleNode("ERPNumber");
                    if (erpNode != null)
                    {
                        erpNode.InnerText = string.Empty;

                    }
                    quote.QuoteHeader.QuoteHeaderXML = doc.OuterXml;
                }
            }
        }

        /// <summary>
        /// Writes the ship date, delivery range and zone name into CustomQuoteHeader, creating any
        /// missing elements. It then copies the ship date text into ExtraFields[7].
        /// </summary>
        public static void SetCustomQuoteHeaderInformation(clsQuotation quote, ValidShipDateInfo shipDateInformation, ClientDeliveryZone firstAvailableDeliveryZone)
        {
            string estimatedDate = string.Empty;
            if (string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                //XMl is blank so let's generate the "shell" now.  It will be filled in later if it's a valid date
                quote.QuoteHeader.QuoteHeaderXML = CreateQuoteHeaderShell();
            }

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);

            XmlNode customQuoteHeader = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader");
            if (customQuoteHeader != null)
            {
                XmlNode shipDateNode = customQuoteHeader.SelectSingleNode("EstimatedShipDate");
                if (shipDateNode == null)
                {
                    shipDateNode = doc.CreateNode(XmlNodeType.Element, "EstimatedShipDate", null);
                    customQuoteHeader.AppendChild(shipDateNode);
                }
                // The invariant culture makes the stored text independent of the user's locale.
                shipDateNode.InnerText = shipDateInformation.ShipDate.ToString(CultureInfo.InvariantCulture);
                estimatedDate = shipDateNode.InnerText;

                XmlNode deliveryRangeNode = customQuoteHeader.SelectSingleNode("EstimatedDeliveryDateRange");
                if (deliveryRangeNode == null)
                {
                    deliveryRangeNode = doc.CreateNode(XmlNodeType.Element, "EstimatedDeliveryDateRange", null);
                    customQuoteHeader.AppendChild(deliveryRangeNode);
                }
                deliveryRangeNode.InnerText = ClientDeliveryZone.GetDeliveryDateRangeString(shipDateInformation.DeliveryDateRange);
                                
                //Also need to save off the delivery zone that was used to determine the ship date and delivery range
                if(firstAvailableDeliveryZone != null)
                {
                    XmlNode deliveryZoneNode = customQuoteHeader.SelectSingleNode("DeliveryZone");
                    if (deliveryZoneNode == null)
                    {
                        deliveryZoneNode = doc.CreateNode(XmlNodeType.Element, "DeliveryZone", null);
                        customQuoteHeader.AppendChild(deliveryZoneNode);
                    }
                    deliveryZoneNode.InnerText = firstAvailableDeliveryZone.Name;
                }

                quote.QuoteHeader.QuoteHeaderXML = doc.OuterXml;
            }

            // If the shell has no CustomQuoteHeader node, this stores an empty string.
            quote.ExtraFields[7] = estimatedDate;
        }

        /// <summary>
        /// Builds the minimum element path that the header XPath lookups expect, ending in an empty
        /// CustomQuoteHeader.
        /// </summary>
        public static string CreateQuoteHeaderShell()
        {
            StringBuilder sb = new StringBuilder();
            using (XmlWriter headerWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings()))
            {
                headerWriter.WriteStartElement("QuoteHeaderXML");
                headerWriter.WriteStartElement("QuoteHeaderData");
                headerWriter.WriteStartElement("QuoteHeader");
                headerWriter.WriteStartElement("customcontrol");
                headerWriter.WriteStartElement("CustomQuoteHeader");
                headerWriter.WriteEndElement();
                headerWriter.WriteEndElement();
                headerWriter.WriteEndElement();
                headerWriter.WriteEndElement();
                headerWriter.WriteEndElement();
                headerWriter.Flush();
            }

            return sb.ToString();
        }

        public static DateTime GetQuoteOriginalSubmissionTime(clsQuotation quote)
        {
            // Falls back to the current time when no original submission time has been stored.
            DateTime submissionTime = DateTime.Now; //Returning default value in case of errors

            //Original Submit: Time the order was originally submitted.
            if (quote.ExtraFields[9] != null && !string.IsNullOrEmpty(quote.ExtraFields[9].ToString()))
            {
                submissionTime = CheckValidDate(quote.ExtraFields[9].ToString());
            }

            return submissionTime;
        }

        public static DateTime CheckValidDate(string date)
        {
            DateTime dtDefault = DateTime.Now;

            // Format "G" with the invariant culture matches how UpdateOriginalSubmissionTime
            // writes ExtraFields[9]. Any other format falls back to the current time.
            if (DateTime.TryParseExact(date, "G", CultureInfo.InvariantCulture,
                DateTimeStyles.None, out dtDefault))
                return dtDefault;
            
            return DateTime.Now;
        }

        /// <summary>
        /// Copies the values of the line items' extra data into the line item extra fields
        /// (delay order, review required, review quantity conditions and the DS line marker)
        /// </summary>
        /// <param name="lim"></param>
        public static void SetExtraFields(clsLineItemMaster lim)
        {
            string sHasDSLineItem = string.Empty;

            if (lim != null && lim.LineItems != null)
            {
                foreach (clsLineItem oLineItem in lim.LineItems)
                {
                    // The delay flag is reset on every call, so removing the extra data entry
                    // clears the flag.
                    oLineItem.ExtraFields[7] = string.Empty;

                    if (oLineItem.ExtraDataClass != null && oLineItem.ExtraDataClass.ExtraFields != null && oLineItem.ExtraDataClass.ExtraFields.Count > 0)
                    {
                        foreach (clsNameValue nv in oLineItem.ExtraDataClass.ExtraFields)
                        {
                            // Names are matched case-insensitively. Unknown names are ignored.
                            switch (nv.Name.ToLower())
                            {
                                case "delayorder":
                                    oLineItem.ExtraFields[7] = nv.Value;
                                    break;
                                case "reviewrequired":
                                    oLineItem.ExtraFields[2] = nv.Value;
                                    break;
                                case "reviewquantityconditions":
                                    oLineItem.ExtraFields[3] = nv.Value;
                                    break;
                                case "defer":
                                    // A non-empty "defer" value marks every line in this master
                                    // with "DS". The check for HasDSLine only controls whether the
                                    // marking is repeated.
                                    if (!string.IsNullOrEmpty(nv.Value) && !string.Equals("HasDSLine", oLineItem.ExtraFields[10].ToString(), StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        sHasDSLineItem = "DS";
                                        foreach (clsLineItem oLoopLineItem in lim)
                                        {
                                            oLoopLineItem.ExtraFields[10] = sHasDSLineItem;
                                        }
                                    }
                                    break;
                                default:
                                    break;
                            }
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Check if the given line item matches super service workflow
        /// </summary>
        /// <param name="quote"></param>
        /// <param name="appObject"></param>
        /// <param name="lineItem"></param>
        /// <returns></returns>
        public static bool IsLineItemMatchSuperServiceWorkflow(clsQuotation quote, clsApplicationObject appObject, clsLineItem lineItem)
        {
            LorriTro.LorriTro oPCC = new LorriTro.LorriTro(appObject.AppConfig.CustomXML);
            XmlDocument doc = new XmlDocument();

            //if it's on the quote header level
            if (quote != null && quote.QuoteHeader != null && !string.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
                XmlNode nodetmp;
                nodetmp = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingbranch");
                // A quote shipping from a branch outside the configured workflow branches is never
                // reviewed. A missing branch node or attribute lets the remaining checks run.
                if (nodetmp != null && nodetmp.Attributes["Name"] != null
                    && !oPCC.CALRILIN_WFQShippingBranches.Contains(nodetmp.Attributes["Name"].Value))
                {
                    return false;
                }
            }

            //if it's on the line item level (checkbox)
            if (CheckLineItemExtraFieldSuperServiceFlag(lineItem))
                return true;

            // if it is a warranty exchange...
            if (quote.ChildType == ChildQuoteTypes.Warranty && CheckLineItemWarranty(lineItem))
                return true;
            
            //if a line item exceed certain total quantity
            if (oPCC.ReviewQuantityConditions != null)
            {
                IEnumerable<clsLineItem> allLineItems = quote.LineItemMasters.Cast<clsLineItemMaster>().SelectMany(lim => lim.LineItems.Cast<clsLineItem>());
                foreach (ReviewQuantityCondition condition in oPCC.ReviewQuantityConditions)
                {
                    // With no line item, any condition whose total is reached matches. With a line
                    // item, only conditions whose value appears in that line's ExtraFields[3] are
                    // considered.
                    if (lineItem == null // or line tem is not null and this current line item matches the given line item
                        || (lineItem != null && lineItem.ExtraFields[3].ToString().IndexOf(condition.value, StringComparison.OrdinalIgnoreCase) >= 0))
                    {
                        if (CheckReviewQuantitiyConditions(allLineItems, condition))
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        public static void ResetLIMExtraFieldsOnQuote(clsQuotation quote)
        {
            foreach (clsLineItemMaster oLIM in quote.LineItemMasters)
            {
                SetExtraFields(oLIM);
            }
        }

        /// <summary>
        /// Returns true if the quote matches one of the super service workflow criteria
        /// Returns false if none of the criteria are met
        /// </summary>
        public static bool IsMatchSuperServiceWorkflow(clsQuotation quote, clsApplicationObject appObject, ref string WFTriggers)
        {
            // try to reload the client config xml
            LorriTro.LorriTro oPCC = new LorriTro.LorriTro(appObject.AppConfig.CustomXML);
            // Every check is always evaluated and collects its trigger name, so WFTriggers lists
            // all reasons, not just the first one.
            bool bMatch = false;
            List<string> lstWFTriggers = new List<string>();
            WFTriggers = string.Empty;
            bool CreateByEDI = false;

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
            XmlNode createByEDI = doc.SelectSingleNode("QuoteHeaderXML/CreateByEDI");
            XmlNode nodetmp;
            nodetmp = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingbranch");
            if (nodetmp != null && nodetmp.Attributes["Name"] != null
                && !oPCC.CALRILIN_WFQShippingBranches.Contains(nodetmp.Attributes["Name"].Value))
            {
                return false;
            }
            // Only the exact text "TRUE" counts as an EDI order.
            if (createByEDI != null && createByEDI.InnerText == "TRUE")
            {
                CreateByEDI = true;
            }
            IEnumerable<clsLineItem> allLineItems = quote.LineItemMasters.Cast<clsLineItemMaster>().SelectMany(lim => lim.LineItems.Cast<clsLineItem>());
                        
            // if it's a order submmitted via EDI then I don't need to worry what the sales rep has set for price overrides
            if (!CreateByEDI)
            {
                foreach (clsLineItem AllLi in allLineItems)
                {
                    if (AllLi.OverrideDealerPrice || AllLi.OverrideDealerDiscount)
                    {
                        bMatch = true;
                        lstWFTriggers.Add("OverrideDealerPrice");
                        break;
                    }
                }                
            }

            //wfq workflow exceptions
            // if not manufacturer, then added checks
            if (!appObject.User.Manufacturer)
            {
                // if has additional notes at dealer credit approval
                if (oPCC.CALRILIN_WFQAdditionalNotes == "YES" || appObject.User.ValidateSecurity("CALRILIN_WFQAdditionalNotes"))
                {
                    if (HasQuoteNote(quote))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("QuoteNote");
                    }
                    if (HasOrderNote(quote))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("OrderNote");
                    }
                    if (HasLineLevelNote(quote))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("LineItemNote");
                    }
                }

                // if has at least one ship via at dealer credit approval
                XmlDocument doc2 = new XmlDocument();
                doc2.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
                XmlNode shippingmethodNode = doc2.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingmethod");
                if (shippingmethodNode != null)
                {
                    if (oPCC.CALRILIN_WFQShippingMethods.Contains(shippingmethodNode.Attributes["Name"].Value))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("ShippingMethod");
                    }
                }

                //if has Requested Date
                if (oPCC.CALRILIN_WFQRequestedDate == "YES" || appObject.User.ValidateSecurity("CALRILIN_WFQRequestedDate"))
                {
                    if (quote.DateRequested != DateTime.MinValue)
                    {
                        bMatch = true;
                        lstWFTriggers.Add("RequestedDate");
                    }
                }
            }// end of manufacturer's checks


            // this check is for both dealers and manufacturers
            // if one line item is marked with check box
            foreach (clsLineItem AllLi in allLineItems)
            {
                if (CheckLineItemExtraFieldSuperServiceFlag(AllLi))
                {
                    bMatch = true;
                    lstWFTriggers.Add("ReviewRequired question");
                    break;
                }
            }

            //if a line item exceed certain total quantity
            if (oPCC.ReviewQuantityConditions != null)
            {
                foreach (ReviewQuantityCondition condition in oPCC.ReviewQuantityConditions)
                {
                    if (CheckReviewQuantitiyConditions(allLineItems, condition))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("ReviewQuantitiy");
                        break;
                    }
                }
            }

            //if one line item is a warranty exchange
            if (!appObject.User.Manufacturer && quote.ChildType == ChildQuoteTypes.Warranty)
            {
                foreach (clsLineItem li in allLineItems)
                {
                    if (CheckLineItemWarranty(li))
                    {
                        bMatch = true;
                        lstWFTriggers.Add("Warranty");
                        break;
                    }
                }
            }

            // end of all checks
            if (lstWFTriggers.Count > 0)
            {
                // Triggers are joined with ";". WFTriggers stays empty when nothing matched.
                WFTriggers = string.Join(";", lstWFTriggers);
            }

            return bMatch;
        }

        private static bool HasQuoteNote(clsQuotation quote)
        {
            bool bMatch = false;
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(quote.Notes);

            XmlNode nodetmp;
            // Only note1 through note6 are examined.
            for (int i = 1; i < 7; i++)
            {
                nodetmp = doc.SelectSingleNode("notes/note" + i.ToString());
                if (nodetmp != null)
                {
                    if (!string.IsNullOrEmpty(nodetmp.InnerText))
                    {
                        bMatch = true;
                        break;
                    }
                }
            }
            return bMatch;
        }

        private static bool HasOrderNote(clsQuotation quote)
        {
            bool bMatch = false;
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
            XmlNode nodetmp;
            nodetmp = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/comment");
            if (nodetmp != null)
            {
                if (!string.IsNullOrEmpty(nodetmp.Attributes["Value"].Value))
                {
                    bMatch = true;
                }
            }
            return bMatch;
        }

        private static bool HasLineLevelNote(clsQuotation quote)
        {
            bool bMatch = false;
            XmlDocument doc2 = new XmlDocument();
            XmlNode nodetmp2 = null;

            foreach (clsLineItem li in quote.LineItemMasters.Cast<clsLineItemMaster>().SelectMany(lim => lim.LineItems.Cast<clsLineItem>()))
            {
                if (!string.IsNullOrEmpty(li.LINotes))
                {
                    doc2.LoadXml(li.LINotes);
                    for (int i = 1; i < 7; i++)
                    {
                        nodetmp2 = doc2.SelectSingleNode("notes/note" + i.ToString());
                        if (nodetmp2 != null)
                        {
                            if (!string.IsNullOrEmpty(nodetmp2.InnerText))
                            {
                                bMatch = true;
                                break;
                            }
                        }
                    }
                }
                if (bMatch)
                    break;
            }
            return bMatch;
        }

        public static bool IsMatchDelayedOrderWorkflow(clsQuotation quote)
        {
            if (quote != null && quote.LineItemMasters != null)
            {
                foreach (clsLineItemMaster LIM in quote.LineItemMasters)
                {
                    foreach (clsLineItem LI in LIM.LineItems)
                    {
                        if (IsLineItemMatchDelayedOrderWorkflow(LI))
                            return true;
                    }
                }
            }
            return false;
        }

        public static bool CheckLineItemWarranty(clsLineItem lineItem)
        {
            if (lineItem.Warranties.Count > 0)
            {
                // A warranty with no expiration date counts as active.
                return lineItem.Warranties.Any(w => w.ExpirationDate == DateTime.MinValue || w.ExpirationDate > DateTime.Now);
            }

            return false;
        }

        public static bool CheckReviewQuantitiyConditions(IEnumerable<clsLineItem> allLineItems, ReviewQuantityCondition condition)
        {
            if (GetTotalQuantityForReviewQuantityCondition(allLineItems, condition.value) >= condition.Quantity)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// if a line item is marked with delayed order
        /// </summary>        
        public static bool IsLineItemMatchDelayedOrderWorkflow(clsLineItem lineItem)
        {
            // Only the exact value "1" counts. SetExtraFields copies it from the line item's
            // "delayorder" extra data.
            return lineItem.ExtraFields[7].ToString() == "1";
        }

        /// <summary>
        /// if a line items has the ReviewRequired question (formally known as supper service check box in WS) is marked
        /// </summary>        
        public static bool CheckLineItemExtraFieldSuperServiceFlag(clsLineItem lineItem)
        {
            // Only the exact value "1" counts. SetExtraFields copies it from the line item's
            // "reviewrequired" extra data.
            return lineItem.ExtraFields[2].ToString() == "1";
        }

        /// <summary>
        /// If a line item's reason code or hardware collection provides the condition name
        /// and accumulate the total number of quantity of such condition
        /// </summary>
        /// <param name="lineItems"></param>
        /// <param name="conditionName"></param>
        /// <returns></returns>
        private static int GetTotalQuantityForReviewQuantityCondition(IEnumerable<clsLineItem> lineItems, string conditionName)
        {
            int quantity = 0;
            foreach (clsLineItem lineItem in lineItems)
            {
                // This is a substring match, so a condition name contained in a longer name also
                // matches.
                if (lineItem.ExtraFields[3].ToString().IndexOf(conditionName, StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    // The cast truncates any fractional quantity before it is summed.
                    quantity += (int)lineItem.Quantity;
                }
            }            
            return quantity;
        }

        public static NameGUIDList GetLicensedClientsForUser(clsApplicationObject appObject, Guid userID, bool manufacturer, string appName)
        {
            NameGUIDList oReturnList = new NameGUIDList();

            List<int> liLicenseIDs = appObject.RemoteDataAccessSQL.GetLicenseIDsForUser(userID, LicensedModules.WarrantyPortal.ToString());

            //Only need to filter if the security roles haven't been created yet
            //If the security roles have been created then WS will pick up the correct ones and approval queue
            //will be filtered based off the rules in the AlvevioSecureDataAccessSQL class so we don't need
            //to make extra calls.
            //However, we DO need to filter this method because factory users are licensed for client 0
            if (liLicenseIDs.Count > 0 && !manufacturer && !liLicenseIDs.Contains(0))
            {
                oReturnList = appObject.RemoteDataAccessSQL.GetAllClientsForUser(userID, manufacturer);

                // Iterates over a copy so that entries can be removed from oReturnList during the
                // loop.
                foreach (NameGUID ngClient in new NameGUIDList(oReturnList))
                {
                    int iClientLicenseID = appObject.RemoteDataAccessSQL.GetLicenseIDForClient(ngClient.ID, LicensedModules.WarrantyPortal.ToString());

                    if (!liLicenseIDs.Contains(iClientLicenseID))
                    {
                        oReturnList.Remove(ngClient);
                    }
                }
            }

            return oReturnList;
        }


        public static void UpdateCustomQuoteHeaderXML(clsQuotation oQuote, string customXML)
        {
            XmlDocument doc = new XmlDocument();

            if (!string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
            {
                doc.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                XmlNode nodetmp;
                nodetmp = doc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol");

                if (nodetmp != null)
                {
                    // Replaces all content under customcontrol. The quote XML is left as it was
                    // when that node is missing.
                    nodetmp.InnerXml = customXML;
                    oQuote.QuoteHeader.QuoteHeaderXML = doc.InnerXml;
                }
            }
        }

        public static void UpdateOriginalSubmissionTime(clsQuotation quote)
        {
            // Format "G" with the invariant culture matches the parse in CheckValidDate.
            quote.ExtraFields[9] = DateTime.Now.ToString("G", CultureInfo.InvariantCulture);
        }

        public static void ClearOriginalSubmissionTime(clsQuotation quote)
        {
            quote.ExtraFields[9] = string.Empty;
        }

        public static void HandleExtraField4OnAlternateAndCopy(clsQuotation quote)
        {
            // The propagate flag works once. A quote that has it set keeps the value with the flag
            // cleared, and any other quote has the field emptied.
            AlvevioExtraField4Data extraField4 = new AlvevioExtraField4Data(quote.ExtraFields[3].ToString());
            if (extraField4.PropagateValueToChildQuotes)
            {
                extraField4.PropagateValueToChildQuotes = false;
                quote.ExtraFields[3] = extraField4.ToString();
                return;
            }

            quote.ExtraFields[3] = string.Empty;
        }
    }
}
