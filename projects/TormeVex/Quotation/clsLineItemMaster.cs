using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;

namespace TormeVex.Quotation
{
    /// <summary>A quote line: the master, the line items and sub-lines under it, and its drawings.</summary>
    public partial class clsLineItemMaster
    {
        public clsLineItemMaster()
        {
        }

        /// <summary>A master with the line number.</summary>
        public clsLineItemMaster(int number)
        {
            Number = number;
        }

        public Guid LineItemMasterID { get; set; } = Guid.NewGuid();

        public string LineItemMasterName { get; set; }
        public int Number { get; set; }
        public string Description { get; set; }
        public string Room { get; set; }
        public float Quantity { get; set; }
        public bool QuantityCanHaveDecimal { get; set; }
        public int LeadTime { get; set; }
        public int PurchasingLeadTime { get; set; }
        public Guid ConfiguratorID { get; set; }
        public Guid ConfiguratorVersion { get; set; }
        public string UnitConfiguration { get; set; }
        public string HashCode { get; set; }
        public string HashCodeNoLineNumbers { get; set; }
        public string HashCodeLineItemNumbers { get; set; }
        /// <summary>What the last repair of the unit configuration reported.</summary>
        public string LineItemControlErrorMessage { get; set; }

        public List<clsLineItem> LineItems { get; } = new List<clsLineItem>();

        public LineItemMasterList LineItemMasters { get; } = new LineItemMasterList();

        /// <summary>The names of the drawing files of this line.</summary>
        public List<string> DrawingFileNames { get; } = new List<string>();

        public int LineItemCount()
        {
            return LineItems.Count;
        }

        /// <summary>The line items, each followed by its sub-lines, at every depth.</summary>
        public List<clsLineItem> GetAllLineItems()
        {
            List<clsLineItem> all = new List<clsLineItem>();
            AddWithSubLines(LineItems, all);
            return all;
        }

        private static void AddWithSubLines(List<clsLineItem> items, List<clsLineItem> all)
        {
            foreach (clsLineItem item in items)
            {
                all.Add(item);
                AddWithSubLines(item.LineItems, all);
            }
        }

        /// <summary>The line items, in order.</summary>
        public IEnumerator<clsLineItem> GetEnumerator()
        {
            return LineItems.GetEnumerator();
        }

        public LineItemSourceType LineItemSourceType { get; set; }

        /// <summary>Whether the line may be used, or why it must be removed.</summary>
        public UseablePermissions UseablePermission { get; set; }
        public StopTypeEnum StopType { get; set; }
        public bool Deleted { get; set; }

        /// <summary>The product groups this line may be sold under; none means any.</summary>
        public List<string> AssociatedProductGroups { get; set; } = new List<string>();

        /// <summary>Whether every line item of the master is canceled.</summary>
        public bool AllLinesCanceled
        {
            get { return LineItems.TrueForAll(item => item.Canceled == CanceledStatus.Canceled); }
        }

        /// <summary>How many of the line items are shown as child lines under the master.</summary>
        public int ChildLineVisibleCount { get; private set; }

        /// <summary>Shows all the line items as child lines, or hides them all.</summary>
        public void SetChildLineItemVisible(bool visible)
        {
            ChildLineVisibleCount = visible ? LineItems.Count : 0;
        }

        /// <summary>The line item with this ID, or null when the line has none.</summary>
        public clsLineItem GetLineItem(Guid lineItemID)
        {
            return LineItems.Find(item => item.LineItemID == lineItemID);
        }

        /// <summary>
        /// &lt;LineItemMaster ID=".." ...&gt; with the line's fields, its number lock, source line, return state, stop type, configurator class and filter rule version as attributes (its drawing's primes in base64), a
        /// &lt;Drawing Name=".."/&gt; per drawing file, a &lt;LineItem ID=".." ...&gt; per line item (its place in its unit group, source line item, quantity, cancel state, configurator type and ID, special order flag, product and category codes, prices, modifiers, discounts, room, limitations, notes, charges, flags, drawing and BOM
        /// too, its sub-lines nested) and nested sub-lines.
        /// </summary>
        public string GetSerialization()
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(Write(doc));
            return doc.OuterXml;
        }

        internal XmlElement Write(XmlDocument doc)
        {
            XmlElement master = doc.CreateElement("LineItemMaster");
            master.SetAttribute("ID", LineItemMasterID.ToString());
            master.SetAttribute("Name", LineItemMasterName ?? string.Empty);
            master.SetAttribute("Number", XmlConvert.ToString(Number));
            master.SetAttribute("Description", Description ?? string.Empty);
            master.SetAttribute("Room", Room ?? string.Empty);
            master.SetAttribute("Quantity", XmlConvert.ToString(Quantity));
            master.SetAttribute("QuantityCanHaveDecimal", XmlConvert.ToString(QuantityCanHaveDecimal));
            master.SetAttribute("LeadTime", XmlConvert.ToString(LeadTime));
            master.SetAttribute("PurchasingLeadTime", XmlConvert.ToString(PurchasingLeadTime));
            master.SetAttribute("ConfiguratorID", ConfiguratorID.ToString());
            master.SetAttribute("ConfiguratorVersion", ConfiguratorVersion.ToString());
            master.SetAttribute("UnitConfiguration", UnitConfiguration ?? string.Empty);
            master.SetAttribute("HashCode", HashCode ?? string.Empty);
            master.SetAttribute("HashCodeNoLineNumbers", HashCodeNoLineNumbers ?? string.Empty);
            master.SetAttribute("HashCodeLineItemNumbers", HashCodeLineItemNumbers ?? string.Empty);
            master.SetAttribute("PKVersionNumber", XmlConvert.ToString(PKVersionNumber));
            master.SetAttribute("ProductKnowledgeVer", XmlConvert.ToString(ProductKnowledgeVer));
            master.SetAttribute("BrandID", XmlConvert.ToString(BrandID));
            master.SetAttribute("NumberLocked", XmlConvert.ToString(NumberLocked));
            master.SetAttribute("SourceLineItemMaster", SourceLineItemMaster.ToString());
            master.SetAttribute("ReturnLIM", XmlConvert.ToString((int)ReturnLIM));
            master.SetAttribute("CentralizedProductFilterRuleVersion", XmlConvert.ToString(CentralizedProductFilterRuleVersion));
            master.SetAttribute("StopType", XmlConvert.ToString((int)StopType));
            master.SetAttribute("ConfiguratorClass", XmlConvert.ToString((int)ConfiguratorClass));
            WriteDrawing(master, SerializedDrawingPrimes);
            foreach (string drawing in DrawingFileNames)
            {
                XmlElement element = doc.CreateElement("Drawing");
                element.SetAttribute("Name", drawing);
                master.AppendChild(element);
            }
            foreach (clsLineItem item in LineItems)
            {
                master.AppendChild(WriteLineItem(doc, item));
            }
            foreach (clsLineItemMaster sub in LineItemMasters)
            {
                master.AppendChild(sub.Write(doc));
            }
            return master;
        }

        private static XmlElement WriteLineItem(XmlDocument doc, clsLineItem item)
        {
            XmlElement element = doc.CreateElement("LineItem");
            element.SetAttribute("ID", item.LineItemID.ToString());
            element.SetAttribute("Number", XmlConvert.ToString(item.Number));
            element.SetAttribute("LineItemOrder", XmlConvert.ToString(item.LineItemOrder));
            element.SetAttribute("SourceLineItem", item.SourceLineItem.ToString());
            element.SetAttribute("Description", item.Description ?? string.Empty);
            element.SetAttribute("ProductionStatus", XmlConvert.ToString((int)item.productionStatus));
            element.SetAttribute("LeadTime", XmlConvert.ToString(item.LeadTime));
            element.SetAttribute("PurchasingLeadTime", XmlConvert.ToString(item.PurchasingLeadTime));
            element.SetAttribute("Quantity", XmlConvert.ToString(item.Quantity));
            element.SetAttribute("Canceled", XmlConvert.ToString((int)item.Canceled));
            element.SetAttribute("ConfiguratorType", XmlConvert.ToString((int)item.ConfiguratorType));
            element.SetAttribute("ItemConfiguratorID", item.ConfiguratorID.ToString());
            element.SetAttribute("SpecialOrderUnit", XmlConvert.ToString(item.SpecialOrderUnit));
            element.SetAttribute("ProductCode", item.ProductCode ?? string.Empty);
            element.SetAttribute("CategoryCode", item.CategoryCode ?? string.Empty);
            for (int i = 0; i < item.ExtraFields.Length; i++)
                element.SetAttribute("Field" + (i + 1), item.ExtraFields[i] ?? string.Empty);
            foreach (string name in LineItemPrices)
            {
                object value = typeof(clsLineItem).GetProperty(name).GetValue(item);
                element.SetAttribute(name, value is bool ? XmlConvert.ToString((bool)value) : XmlConvert.ToString((double)value));
            }
            foreach (string name in LineItemMods)
            {
                element.SetAttribute(name, ((NameValue.clsNameValueVisibleList)typeof(clsLineItem).GetProperty(name).GetValue(item)).GetSerialization(name.StartsWith("PricingModifiers")));
            }
            foreach (string name in LineItemValues)
            {
                object value = typeof(clsLineItem).GetProperty(name).GetValue(item);
                if (value != null)
                    element.SetAttribute(name, value is double ? XmlConvert.ToString((double)value) : Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            }
            WriteDrawing(element, item.SerializedDrawingPrimes);
            if (!string.IsNullOrEmpty(item.BOMXML))
            {
                element.SetAttribute("BOMXML", item.BOMXML);
            }
            if (item.ExtraDataNative != null)
            {
                element.SetAttribute("ExtraData", Convert.ToBase64String(item.ExtraDataNative));
            }
            if (item.POLineItem != null)
            {
                element.SetAttribute("BookDate", XmlConvert.ToString(item.POLineItem.BookDate, XmlDateTimeSerializationMode.RoundtripKind));
            }
            foreach (clsLineItem sub in item.LineItems)
            {
                element.AppendChild(WriteLineItem(doc, sub));
            }
            return element;
        }

        /// <summary>The line item's prices and price overrides that the serialization carries.</summary>
        private static readonly string[] LineItemPrices = { "DealerPrice", "CustomerPrice", "ListPrice", "CustomerListPrice", "ManufacturerPrice",
            "DealerExtendedPrice", "CustomerExtendedPrice", "OriginalDealerPrice", "OriginalCustomerPrice", "OriginalListPrice",
            "OverrideDealerPrice", "OverrideCustomerPrice", "OverrideDealerDiscount" };

        /// <summary>What the configurator works out for a line item beside its prices (its room, limitations, notes, charges, freight and flags), which the server's save reads, and its order date and special order state, which the session and 293 read.</summary>
        private static readonly string[] LineItemValues = { "Room", "Limitations", "PKNotes", "OriginalOrderNumber", "PackingCharge", "InstallationCharge", "ServiceCharge",
            "ManufacturerFreight", "CustomerDiscountableAmount", "SpecialOrderStatusID", "OSMCount", "Installable", "IsScreen", "IsDoor", "IsRemake", "HasPKCustomSetupCharge", "CanHaveServiceCharge",
            "OrderDate", "specialOrderStatus", "SpecialOrderApproval" };

        /// <summary>The line item's price modifiers (with their override types), customer price modifiers, discounts and cost modifiers.</summary>
        private static readonly string[] LineItemMods = { "PricingModifiers", "PricingModifiersCustomer", "Discounts", "CostMods" };

        private static void WriteDrawing(XmlElement element, MemoryStream drawing)
        {
            if (drawing != null)
            {
                element.SetAttribute("UnitDrawing", Convert.ToBase64String(drawing.ToArray()));
            }
        }

        private static MemoryStream ReadDrawing(XmlElement element)
        {
            return element.HasAttribute("UnitDrawing") ? new MemoryStream(Convert.FromBase64String(element.GetAttribute("UnitDrawing"))) : null;
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            Read(doc.DocumentElement);
        }

        internal void Read(XmlElement master)
        {
            LineItemMasterID = new Guid(master.GetAttribute("ID"));
            LineItemMasterName = master.GetAttribute("Name");
            Number = XmlConvert.ToInt32(master.GetAttribute("Number"));
            Description = master.GetAttribute("Description");
            Room = master.GetAttribute("Room");
            Quantity = XmlConvert.ToSingle(master.GetAttribute("Quantity"));
            QuantityCanHaveDecimal = XmlConvert.ToBoolean(master.GetAttribute("QuantityCanHaveDecimal"));
            LeadTime = XmlConvert.ToInt32(master.GetAttribute("LeadTime"));
            PurchasingLeadTime = XmlConvert.ToInt32(master.GetAttribute("PurchasingLeadTime"));
            ConfiguratorID = new Guid(master.GetAttribute("ConfiguratorID"));
            ConfiguratorVersion = new Guid(master.GetAttribute("ConfiguratorVersion"));
            UnitConfiguration = master.GetAttribute("UnitConfiguration");
            HashCode = master.GetAttribute("HashCode");
            HashCodeNoLineNumbers = master.GetAttribute("HashCodeNoLineNumbers");
            HashCodeLineItemNumbers = master.GetAttribute("HashCodeLineItemNumbers");
            PKVersionNumber = XmlConvert.ToInt32(master.GetAttribute("PKVersionNumber"));
            if (master.HasAttribute("ProductKnowledgeVer"))
                ProductKnowledgeVer = XmlConvert.ToInt32(master.GetAttribute("ProductKnowledgeVer"));
            if (master.HasAttribute("BrandID"))
                BrandID = XmlConvert.ToInt32(master.GetAttribute("BrandID"));
            if (master.HasAttribute("NumberLocked"))
                NumberLocked = XmlConvert.ToBoolean(master.GetAttribute("NumberLocked"));
            if (master.HasAttribute("ReturnLIM"))
            {
                SourceLineItemMaster = new Guid(master.GetAttribute("SourceLineItemMaster"));
                ReturnLIM = (ReturnLIMTypes)XmlConvert.ToInt32(master.GetAttribute("ReturnLIM"));
            }
            if (master.HasAttribute("StopType"))
                StopType = (StopTypeEnum)XmlConvert.ToInt32(master.GetAttribute("StopType"));
            if (master.HasAttribute("CentralizedProductFilterRuleVersion"))
                CentralizedProductFilterRuleVersion = XmlConvert.ToInt32(master.GetAttribute("CentralizedProductFilterRuleVersion"));
            if (master.HasAttribute("ConfiguratorClass"))
                ConfiguratorClass = (ConfiguratorClasses)XmlConvert.ToInt32(master.GetAttribute("ConfiguratorClass"));
            SerializedDrawingPrimes = ReadDrawing(master);
            LineItems.Clear();
            DrawingFileNames.Clear();
            LineItemMasters.Clear();
            foreach (XmlElement child in master.ChildNodes)
            {
                if (child.Name == "Drawing")
                {
                    DrawingFileNames.Add(child.GetAttribute("Name"));
                }
                else if (child.Name == "LineItem")
                {
                    LineItems.Add(ReadLineItem(child, new clsLineItem()));
                }
                else if (child.Name == "LineItemMaster")
                {
                    clsLineItemMaster sub = new clsLineItemMaster();
                    sub.Read(child);
                    LineItemMasters.Add(sub);
                }
            }
        }

        /// <summary>Reads a &lt;LineItem&gt; element into the line item given (a new one, or the line that loads its own serialization).</summary>
        internal static clsLineItem ReadLineItem(XmlElement element, clsLineItem item)
        {
            item.LineItemID = new Guid(element.GetAttribute("ID"));
            item.Number = XmlConvert.ToInt32(element.GetAttribute("Number"));
            if (element.HasAttribute("LineItemOrder"))
                item.LineItemOrder = XmlConvert.ToInt32(element.GetAttribute("LineItemOrder"));
            if (element.HasAttribute("SourceLineItem"))
                item.SourceLineItem = new Guid(element.GetAttribute("SourceLineItem"));
            item.Description = element.GetAttribute("Description");
            item.productionStatus = (ProductionStatus)XmlConvert.ToInt32(element.GetAttribute("ProductionStatus"));
            item.LeadTime = XmlConvert.ToInt32(element.GetAttribute("LeadTime"));
            item.PurchasingLeadTime = XmlConvert.ToInt32(element.GetAttribute("PurchasingLeadTime"));
            if (element.HasAttribute("Quantity"))
            {
                item.Quantity = XmlConvert.ToSingle(element.GetAttribute("Quantity"));
                item.Canceled = (CanceledStatus)XmlConvert.ToInt32(element.GetAttribute("Canceled"));
            }
            if (element.HasAttribute("ConfiguratorType"))
                item.ConfiguratorType = (ConfiguratorTypes)XmlConvert.ToInt32(element.GetAttribute("ConfiguratorType"));
            if (element.HasAttribute("ItemConfiguratorID"))
            {
                item.ConfiguratorID = new Guid(element.GetAttribute("ItemConfiguratorID"));
                item.SpecialOrderUnit = XmlConvert.ToBoolean(element.GetAttribute("SpecialOrderUnit"));
                item.ProductCode = element.GetAttribute("ProductCode");
                item.CategoryCode = element.GetAttribute("CategoryCode");
            }
            for (int i = 0; i < item.ExtraFields.Length; i++)
                item.ExtraFields[i] = element.GetAttribute("Field" + (i + 1));
            foreach (string name in LineItemPrices)
            {
                PropertyInfo price = typeof(clsLineItem).GetProperty(name);
                string value = element.GetAttribute(name);
                price.SetValue(item, price.PropertyType == typeof(bool) ? (object)XmlConvert.ToBoolean(value) : XmlConvert.ToDouble(value));
            }
            foreach (string name in LineItemMods)
            {
                if (element.HasAttribute(name))
                    ((NameValue.clsNameValueVisibleList)typeof(clsLineItem).GetProperty(name).GetValue(item)).LoadSerialization(element.GetAttribute(name), name.StartsWith("PricingModifiers"));
            }
            foreach (string name in LineItemValues)
            {
                PropertyInfo value = typeof(clsLineItem).GetProperty(name);
                if (element.HasAttribute(name))
                    value.SetValue(item, value.PropertyType.IsEnum ? Enum.Parse(value.PropertyType, element.GetAttribute(name)) : Convert.ChangeType(element.GetAttribute(name), value.PropertyType, System.Globalization.CultureInfo.InvariantCulture));
            }
            item.SerializedDrawingPrimes = ReadDrawing(element);
            if (element.HasAttribute("BOMXML"))
            {
                item.BOMXML = element.GetAttribute("BOMXML");
            }
            if (element.HasAttribute("ExtraData"))
            {
                item.ExtraDataNative = Convert.FromBase64String(element.GetAttribute("ExtraData"));
            }
            if (element.HasAttribute("BookDate"))
            {
                item.POLineItem = new clsPOLineItem { BookDate = XmlConvert.ToDateTime(element.GetAttribute("BookDate"), XmlDateTimeSerializationMode.RoundtripKind) };
            }
            foreach (XmlElement sub in element.ChildNodes)
            {
                item.LineItems.Add(ReadLineItem(sub, new clsLineItem()));
            }
            return item;
        }

        /// <summary>Where line item masters load and store their unit configurations.</summary>
        public static IUnitConfigurationDataAccess UnitConfigurationDataAccess { get; set; }

        /// <summary>UnitConfiguration zipped, or null when there is none.</summary>
        public byte[] UnitConfigurationNative
        {
            get { return UnitConfiguration == null ? null : Zip.ZipData(UnitConfiguration); }
            set { UnitConfiguration = value == null ? null : Zip.UnZipData(value); }
        }

        /// <summary>SerializedDrawingPrimes zipped, as the server stores it; null when the line has no drawing.</summary>
        public byte[] SerializedDrawingPrimesNative
        {
            get { return SerializedDrawingPrimes == null ? null : Zip.ZipData(SerializedDrawingPrimes.ToArray()); }
            set { SerializedDrawingPrimes = value == null ? null : new MemoryStream(Zip.UnZipDataByte(value)); }
        }

        public int ItemID { get; set; }
        public int BrandID { get; set; }
        public int ProductKnowledgeVer { get; set; }
        /// <summary>The canceled state as stored; int.MinValue when it was never set.</summary>
        public int CanceledValue { get; set; } = int.MinValue;
        public LineItemMasterDealerVendor DealerVendor { get; set; } = new LineItemMasterDealerVendor();

        /// <summary>Whether a line item, at any depth, has an overridden customer price, or, unless customerOnly, an overridden dealer price.</summary>
        public bool HasOverRiddenPrice(bool customerOnly)
        {
            return GetAllLineItems().Exists(item => item.OverrideCustomerPrice || (!customerOnly && item.OverrideDealerPrice));
        }

        /// <summary>
        /// A copy of the line with a new ID and the given number; its line items are copied with new IDs. Without keepDrawingData
        /// the copy has no drawing, without keepConfigData no unit configuration, without keepPrefPrice its items take the
        /// quote's margin preferences again.
        /// </summary>
        public clsLineItemMaster SmartClone(int number, bool keepConfigData, bool keepDrawingData, bool keepPrefPrice)
        {
            clsLineItemMaster clone = SmartClone(number);
            clone.ResetFieldsForCopy(false, false, false, !keepDrawingData, keepPrefPrice, false);
            if (!keepConfigData)
                clone.UnitConfiguration = null;
            if (!keepPrefPrice)
                clone.GetAllLineItems().ForEach(item => item.MarginPreferencesSet = false);
            return clone;
        }

        /// <summary>A copy of the line with a new ID and the given number; its line items are copied with new IDs, and its touch quote data is its own.</summary>
        public clsLineItemMaster SmartClone(int number)
        {
            clsLineItemMaster clone = new clsLineItemMaster();
            foreach (System.Reflection.PropertyInfo property in typeof(clsLineItemMaster).GetProperties())
            {
                if (property.CanRead && property.CanWrite)
                {
                    property.SetValue(clone, property.GetValue(this));
                }
            }
            clone.LineItemMasterID = Guid.NewGuid();
            clone.Number = number;
            clone.AssociatedProductGroups = new List<string>(AssociatedProductGroups);
            clone.TouchQuote = TouchQuote?.Clone();
            clone.DrawingFileNames.AddRange(DrawingFileNames);
            foreach (clsLineItem item in LineItems)
            {
                clone.LineItems.Add(item.SmartClone(false, true));
            }
            foreach (clsLineItemMaster sub in LineItemMasters)
            {
                clone.LineItemMasters.Add(sub.SmartClone(sub.Number));
            }
            return clone;
        }

        /// <summary>Drops the dealer price overrides of every line item, so the prices are worked out again.</summary>
        public void RemoveOverriddenDealerPricing()
        {
            GetAllLineItems().ForEach(item => item.OverrideDealerPrice = false);
        }

        /// <summary>Drops the customer price overrides of every line item, so the prices are worked out again.</summary>
        public void RemoveOverriddenCustomerPricing()
        {
            GetAllLineItems().ForEach(item => item.OverrideCustomerPrice = false);
        }

        /// <summary>Puts back the overridden dealer prices of a copy taken before they were removed, line item by line item in order.</summary>
        public void RestoreOverriddenDealerPricing(clsLineItemMaster copy)
        {
            List<clsLineItem> items = GetAllLineItems();
            List<clsLineItem> copied = copy.GetAllLineItems();
            for (int i = 0; i < items.Count && i < copied.Count; i++)
            {
                if (copied[i].OverrideDealerPrice)
                {
                    items[i].OverrideDealerPrice = true;
                    items[i].DealerPrice = copied[i].DealerPrice;
                }
            }
        }

        /// <summary>Puts back the overridden customer prices of a copy taken before they were removed, line item by line item in order.</summary>
        public void RestoreOverriddenCustomerPricing(clsLineItemMaster copy)
        {
            List<clsLineItem> items = GetAllLineItems();
            List<clsLineItem> copied = copy.GetAllLineItems();
            for (int i = 0; i < items.Count && i < copied.Count; i++)
            {
                if (copied[i].OverrideCustomerPrice)
                {
                    items[i].OverrideCustomerPrice = true;
                    items[i].CustomerPrice = copied[i].CustomerPrice;
                }
            }
        }

        /// <summary>Takes the service order line items off the line and returns them.</summary>
        public List<clsLineItem> RemoveServiceLines()
        {
            List<clsLineItem> serviceLines = LineItems.FindAll(item => item.ConfiguratorType == ConfiguratorTypes.ServiceOrder);
            LineItems.RemoveAll(serviceLines.Contains);
            return serviceLines;
        }

        /// <summary>Puts service lines taken off by RemoveServiceLines back at the end of the line.</summary>
        public void RestoreServiceLines(List<clsLineItem> serviceLines)
        {
            LineItems.AddRange(serviceLines);
        }
    }
}
