/*
 * Defines catalogs of column definitions for scheduler views, plus two view types built from them.
 * Each static Table* class groups parameterless factory methods. Each call passes fixed literals
 * to ViewColumn.FillField and returns the resulting ViewField: a label, a field key, a source
 * column or element name, a number, a ViewFieldType category, a ViewFieldDBTable and a CLR type.
 * The factories keep no state of their own, so calling one twice simply repeats the FillField
 * call. AssemblyView and ContainerView derive from BaseView, set their view type in the
 * constructor, and build their default and available field lists by calling these factories in a
 * fixed order.
 */
using System;
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.View
{
    /// <summary>
    /// Shipment columns, all in the WorkOrder category on the Shipments or InternalShipments table.
    /// The internal variants reuse the same source names (ShipmentName, ShipDate, LoadDate,
    /// ShipmentID, DockNumber, DriverNameConcatenated) with keys prefixed Internal, so the table
    /// argument is what separates the two sources.
    /// </summary>
    public static class TableShipments
    {
        #region Shipments

        /// <summary>
        /// Returns the same label and key as ShpLoadDate; the only argument that differs is the
        /// number, 100 here against 80 there, so the key alone does not distinguish the two fields.
        /// </summary>
        public static ViewField ShipmentLoadDate()
        {
            return ViewColumn.FillField("Shipment Load Date", "LoadDate",
                "LoadDate", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(DateTime));
        }
        public static ViewField ShipmentName()
        {
            return ViewColumn.FillField("Shipment Name", "ShipmentName",
                "ShipmentName", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(string));
        }
        /// <summary>
        /// The key ShipmentShipDate differs from the source name ShipDate, whereas ShipmentLoadDate
        /// uses LoadDate for both.
        /// </summary>
        public static ViewField ShpShipDate()
        {
            return ViewColumn.FillField("Shipment Ship Date", "ShipmentShipDate", "ShipDate",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(DateTime));
        }
        public static ViewField ShpLoadDate()
        {
            return ViewColumn.FillField("Shipment Load Date", "LoadDate", "LoadDate",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(DateTime));
        }
        /// <summary>
        /// Key ShipmentNumber maps onto the ShipmentID column and is typed Int32;
        /// InternalShipmentNumber reads the same column name on the InternalShipments table.
        /// </summary>
        public static ViewField ShipmentNum()
        {
            return ViewColumn.FillField("Shipment #", "ShipmentNumber", "ShipmentID",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(Int32));
        }

        /// <summary>
        /// Same source column as ShipmentName but on InternalShipments; only the key, label and
        /// table argument differ between the two.
        /// </summary>
        public static ViewField InternalShipmentName()
        {
            return ViewColumn.FillField("Internal Shipment Name", "InternalShipmentName",
                "ShipmentName", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(string));
        }
        public static ViewField InternalShipmentShipDate()
        {
            return ViewColumn.FillField("Internal Shipment Ship Date", "InternalShipmentShipDate", "ShipDate",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(DateTime));
        }
        public static ViewField InternalShipmentLoadDate()
        {
            return ViewColumn.FillField("Internal Shipment Load Date", "InternalShipmentLoadDate", "LoadDate",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(DateTime));
        }
        public static ViewField InternalShipmentNumber()
        {
            return ViewColumn.FillField("Internal Shipment #", "InternalShipmentNumber", "ShipmentID",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(Int32));
        }

        /// <summary>
        /// Dock numbers are declared as string on both shipment tables, as is the quote header
        /// ShippingDockNumber.
        /// </summary>
        public static ViewField ShipmentDockNumber()
        {
            return ViewColumn.FillField("Shipment Dock #", "ShipmentDockNumber", "DockNumber",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments , typeof(string));
        }
        public static ViewField ShipmentDriverName()
        {
            // Reads the DriverNameConcatenated source rather than a column named after the key;
            // InternalShipmentDriverName uses the same source on the internal table.
            return ViewColumn.FillField("Shipment Driver Name", "ShipmentDriverName",
                "DriverNameConcatenated", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.Shipments, typeof(string)); 
        }
        public static ViewField InternalShipmentDockNumber()
        {
            return ViewColumn.FillField("Internal Shipment Dock #", "InternalShipmentDockNumber", "DockNumber",
                80, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(string)); 
        }
        public static ViewField InternalShipmentDriverName()
        {
            return ViewColumn.FillField("Internal Shipment Driver Name", "InternalShipmentDriverName",
                "DriverNameConcatenated", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.InternalShipments, typeof(string));
        }
        #endregion

    }

    /// <summary>
    /// Vendor part columns, all in the ItemMaster category on the VendorParts table; every one,
    /// including VendorCost, is declared with typeof(string).
    /// </summary>
    public static class TableVendorParts
    {
        #region VendorParts

        public static ViewField VendorCost()
        {
            return ViewColumn.FillField("Vendor Cost", "VendorCost", "Cost", 80, ViewFieldType.ItemMaster, ViewFieldDBTable.VendorParts, typeof(string));
        }
        public static ViewField VendorPartDesc()
        {
            return ViewColumn.FillField("Vendor Part Desc", "VendorPartDescription", "VendorPartDescription", 100, ViewFieldType.ItemMaster, ViewFieldDBTable.VendorParts, typeof(string));
        }
        public static ViewField VendorPartNum()
        {
            return ViewColumn.FillField("Vendor Part Number", "VendorPartNumber", "VendorPartNumber", 100, ViewFieldType.ItemMaster, ViewFieldDBTable.VendorParts, typeof(string));
        }
        public static ViewField DefaultVendor()
        {
            return ViewColumn.FillField("Default Vendor", "DefaultVendor", "DefaultVendor", 100, ViewFieldType.ItemMaster, ViewFieldDBTable.VendorParts, typeof(string));
        }

        #endregion
    }

    /// <summary>
    /// Holds a single factory backed by the ContactXML table.
    /// </summary>
    public static class TableContactXML
    {
        #region ContactXML

        public static ViewField JobName()
        {
            // Like the QuoteHeaderXML fields, the key is lowercase and differs from the third
            // argument, which here is Contact.
            return ViewColumn.FillField("Job Name", "jobname", "Contact", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.ContactXML, typeof(string));
        }

        #endregion
    }

    public static class TableExtraDataXML
    {
        #region ExtraDataXML

        public static ViewField ExtraDataXml()
        {
            // The only factory in this file that uses ViewFieldType.ReportOnly; its key and source
            // name are both ExtraData, with 60 as the number.
            return ViewColumn.FillField("Extra Data", "ExtraData", "ExtraData", 60, ViewFieldType.ReportOnly, ViewFieldDBTable.ExtraDataXML, typeof(string));
        }

        #endregion
    }

    /// <summary>
    /// Quote header fields all use the QuoteHeader category and QuoteHeaderXML table, with
    /// lowercase keys. Most pass QuoteHeader as the source name; ShippingDockNumber and
    /// ShippingDriverName pass their own source names instead.
    /// </summary>
    public static class TableQuoteHeaderXML
    {
        #region QuoteHeaderXML

        /// <summary>
        /// Sets how many ConfigurableNN fields GetConfigurableViewFields creates and that list's
        /// initial capacity. OrderedBy, OrderTakenBy and ShippingZip also pass this constant as
        /// their numeric argument, so changing it changes those three fields as well.
        /// </summary>
        const int MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS = 60;

        /// <summary>
        /// Shares the key shippingmethod with ShippingMethod below; the two differ only in label
        /// (Shp Method against Shp Method (QHeader)) and number (100 against 120).
        /// </summary>
        public static ViewField ShippingMethod_LI()
        {
            return ViewColumn.FillField("Shp Method", "shippingmethod", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField CMOOrderNum()
        {
            return ViewColumn.FillField("CMO Order#", "cmoordernumber", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField MarkCarton()
        {
            return ViewColumn.FillField("Mark Carton", "markcarton", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField OrderedBy()
        {
            return ViewColumn.FillField("Order Placed By", "orderplacedby", "QuoteHeader", MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField OrderTakenBy()
        {
            return ViewColumn.FillField("Order Taken By", "ordertakenby", "QuoteHeader", MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField ShippingInstructions()
        {
            return ViewColumn.FillField("Shp Instructions", "shippinginstructions", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField ShippingMethod()
        {
            return ViewColumn.FillField("Shp Method (QHeader)", "shippingmethod", "QuoteHeader", 120, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        /// <summary>
        /// Same label as TableWorkOrders.CustomerPONum, but this one reads key ponumber from the
        /// quote header while that one reads the PONumber column of WorkOrders, so the key and
        /// table tell them apart, not the label.
        /// </summary>
        public static ViewField CustomerPONum()
        {
            return ViewColumn.FillField("Customer PO #", "ponumber", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        /// <summary>
        /// Labelled as a ship date but keyed on dateneeded, and the only quote header field
        /// declared as DateTime.
        /// </summary>
        public static ViewField ShippingDate()
        {
            return ViewColumn.FillField("Shp Date", "dateneeded", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(DateTime));
        }
        public static ViewField SalesPerson()
        {
            return ViewColumn.FillField("Sales Person", "salesperson", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        /// <summary>
        /// Builds one generic field per slot, numbered 1 through
        /// MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS inclusive, so with the constant at 60 it returns
        /// exactly 60 fields, Configurable01 to Configurable60. Each call creates a new list, and
        /// every field's label and key are the same string.
        /// </summary>
        public static List<ViewField> GetConfigurableViewFields()
        {
            // The capacity equals the final count, so the Add calls never have to grow the list.
            List<ViewField> fields = new List<ViewField>(MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS);
            for (int i = 1; i <= MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS; i++)
            {
                string strConfigurableWithNumSuffix;
                // Zero padding gives every name two digits, so ordinal string sorting matches
                // numeric order. For example, i = 7 yields Configurable07, which sorts before
                // Configurable10, whereas Configurable7 would sort after it. The padding only
                // covers 1 to 99: with a constant above 99, Configurable100 would sort before
                // Configurable11.
                if (i < 10)  //convert 1-9 to 01-09 for proper alpha sorting
                    strConfigurableWithNumSuffix = "Configurable0" + i.ToString();
                else
                    strConfigurableWithNumSuffix = "Configurable" + i.ToString();

                // Every slot shares the source QuoteHeader, the number 110, the string type and
                // the QuoteHeader category, so only the generated name differs between them.
                fields.Add(ViewColumn.FillField(strConfigurableWithNumSuffix, strConfigurableWithNumSuffix, "QuoteHeader", 110, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string)));
            }
            return fields;
        }

        public static ViewField ShippingName()
        {
            return ViewColumn.FillField("Shp Name", "name", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingAddress1()
        {
            return ViewColumn.FillField("Shp Addr 1", "address1", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingAddress2()
        {
            return ViewColumn.FillField("Shp Addr 2", "address2", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingAddress3()
        {
            return ViewColumn.FillField("Shp Addr 3", "address3", "QuoteHeader", 100, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingCity()
        {
            return ViewColumn.FillField("Shp City", "city", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingState()
        {
            return ViewColumn.FillField("Shp State", "state", "QuoteHeader", 40, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingZip()
        {
            return ViewColumn.FillField("Shp Zip", "zip", "QuoteHeader", MAX_CONFIGURABLE_QUOTE_HEADER_FIELDS, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingPhone()
        {
            return ViewColumn.FillField("Shp Phone", "phone", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingFax()
        {
            return ViewColumn.FillField("Shp Fax", "fax", "QuoteHeader", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }

        public static ViewField ShippingDockNumber()
        {
            // Unlike most quote header fields, the source name is docknumber rather than
            // QuoteHeader.
            return ViewColumn.FillField("Shp Dock #", "docknumber", "docknumber", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string));
        }
        public static ViewField ShippingDriverName()
        { 
            // Key driver with source drivernameconcatenated; the shipment factories pass
            // DriverNameConcatenated, with capitals and under different keys.
            return ViewColumn.FillField("Shp Driver", "driver", "drivernameconcatenated", 80, ViewFieldType.QuoteHeader, ViewFieldDBTable.QuoteHeaderXML, typeof(string)); 
        }

        #endregion
    }

    /// <summary>
    /// Work order columns, mostly in the WorkOrder category on the WorkOrders table. The ID
    /// factories use the IDs category, WONum_Assm uses Assembly, and Area passes the LineItems
    /// table instead.
    /// </summary>
    public static class TableWorkOrders
    {
        #region Work Orders

        /// <summary>
        /// Same label and key as Number, but in the Assembly category and with number 100 instead
        /// of 120. Both declare the WorkOrder type rather than a scalar type.
        /// </summary>
        public static ViewField WONum_Assm()
        {
            return ViewColumn.FillField("WO #", "WorkOrderNumber", "WorkOrderNumber", 100, ViewFieldType.Assembly, ViewFieldDBTable.WorkOrders, typeof(WorkOrder));
        }
        /// <summary>
        /// The factories from here through WOGroupID use the IDs category with type String, and
        /// pass the number 40 or 90.
        /// </summary>
        public static ViewField ID()
        {
            return ViewColumn.FillField("WO ID", "WOID", "WorkOrderID", 40, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        public static ViewField PackagingID()
        {
            return ViewColumn.FillField("Packaging ID", "PackagingID", "PackagingID", 40, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        public static ViewField ShippingZoneID()
        {
            return ViewColumn.FillField("WO Shipping Zone ID", "WOShippingZoneID", "ShippingZoneID", 90, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        /// <summary>
        /// Reads the same ShippingMethodID column as ShippingMethod, but with key
        /// WOShippingMethodID and the IDs category. ShippingZoneID and ShippingZone pair up the
        /// same way on ShippingZoneID.
        /// </summary>
        public static ViewField ShippingMethodID()
        {
            return ViewColumn.FillField("WO Shipping Method ID", "WOShippingMethodID", "ShippingMethodID", 90, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        public static ViewField TruckingMethodID()
        {
            return ViewColumn.FillField("Trucking Method ID (WO)", "WOTruckingMethodID", "TruckingMethodID", 40, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        public static ViewField WOGroupID()
        {
            return ViewColumn.FillField("WorkOrderGroupID", "WorkOrderGroupID", "WorkOrderGroupID", 40, ViewFieldType.IDs, ViewFieldDBTable.WorkOrders, typeof(String));
        }

        /// <summary>
        /// CustomerID and CustomerName both read the ClientID column; only their labels and keys
        /// differ.
        /// </summary>
        public static ViewField CustomerID()
        {
            return ViewColumn.FillField("Customer ID", "CustomerID", "ClientID", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(String));
        }
        public static ViewField CustomerName()
        {
            return ViewColumn.FillField("Customer Name", "CustomerName", "ClientID", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(String));
        }

        public static ViewField ActualCompletionDate()
        {
            return ViewColumn.FillField("Actual Completion Date", "ActualDateCompleted", "ActualDateCompleted", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }

        /// <summary>
        /// CompletedDate and PlanCompletionDate both read the DateCompleted column, under the keys
        /// WOCompletedDate and DateCompleted; ActualCompletionDate reads the separate
        /// ActualDateCompleted column.
        /// </summary>
        public static ViewField CompletedDate()
        {
            return ViewColumn.FillField("Completed Date (WO)", "WOCompletedDate", "DateCompleted", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }

        public static ViewField ContainerCode() 
        { 
            return ViewColumn.FillField("ContainerCode", "ContainerCode", "ContainerCode", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }

        public static ViewField CustomerPONum()
        {
            return ViewColumn.FillField("Customer PO #", "PONumber", "PONumber", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField Description()
        {
            return ViewColumn.FillField("Description (WO)", "WODescription", "Description", 120, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// DropNum and Index are Int32, while LIQty and Qty are Single, so those quantities can
        /// hold fractional values.
        /// </summary>
        public static ViewField DropNum()
        {
            return ViewColumn.FillField("Drop #", "DropNumber", "DropNumber", 50, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Int32));
        }
        public static ViewField Index()
        {
            return ViewColumn.FillField("WO Index", "WOIndex", "WOIndex", 60, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Int32));
        }
        /// <summary>
        /// Invoiced, ManifestPrinted, PackingSlipPrinted, PickListPrinted, Confirmed and
        /// SplitAssembly are the Boolean fields of this class.
        /// </summary>
        public static ViewField IsInvoiced()
        {
            return ViewColumn.FillField("Invoiced", "Invoiced", "Invoiced", 60, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }
        public static ViewField LIQty()
        {
            return ViewColumn.FillField("LI Qty", "WOLIQuantity", "LIQuantity", 40, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Single));
        }
        public static ViewField LoadDate()
        {
            return ViewColumn.FillField("Load Date", "WOLoadDate", "LoadDate", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField Location()
        {
            return ViewColumn.FillField("Location (WO)", "WOLocation", "Location", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField SubLocation()
        {
            return ViewColumn.FillField("Sub Location (WO)", "SubWOLocation", "SubLocation", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ManifestPrinted()
        {
            return ViewColumn.FillField("ManifestPrinted", "ManifestPrinted", "ManifestPrinted", 40, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }
        /// <summary>
        /// Declared as ScheduledStatus rather than string, unlike Status, which reads the Status
        /// column as string.
        /// </summary>
        public static ViewField ManufacturingStatus()
        {
            return ViewColumn.FillField("Mfg Status (WO)", "WOManufacturingStatus", "ManufacturingStatus", 120, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(ScheduledStatus));
        }
        public static ViewField Notes()
        {
            return ViewColumn.FillField("Notes", "WOWONotes", "Notes", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// Key WOExpectedPurchaseDate reads ExpectedPurchaseDate, and StartByDate likewise maps its
        /// key to ExpectedReleaseToManufacturingDate, so label, key and column all differ for these
        /// two.
        /// </summary>
        public static ViewField OrderByDate()
        {
            return ViewColumn.FillField("Order By Date (WO)", "WOExpectedPurchaseDate", "ExpectedPurchaseDate", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField PackagingName()
        {
            return ViewColumn.FillField("Packaging Name", "PackagingName", "PackagingName", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// Declared Decimal, as is Area; the truck capacity fields use the same type.
        /// </summary>
        public static ViewField PackagingWeight()
        {
            return ViewColumn.FillField("Packaging Weight", "PackagingWeight", "PackagingWeight", 60, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Decimal));
        }
        public static ViewField PackingSlipPrinted()
        {
            return ViewColumn.FillField("PackingSlipPrinted", "PackingSlipPrinted", "PackingSlipPrinted", 40, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }
        public static ViewField PickListPrinted()
        {
            return ViewColumn.FillField("Printed PickList", "PickListPrinted", "PickListPrinted", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }
        public static ViewField PlanCompletionDate()
        {
            return ViewColumn.FillField("Plan Completion Date", "DateCompleted", "DateCompleted", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField PlanShipDate()
        {
            return ViewColumn.FillField("Plan Ship Date", "PlanShipDate", "PlanShipDate", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField Qty()
        {
            return ViewColumn.FillField("WO Qty", "WorkOrderQuantity", "WOQuantity", 60, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Single));
        }
        public static ViewField RouteCode()
        {
            return ViewColumn.FillField("Route Code", "RouteCode", "RouteCode", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField RoutingsXML()
        {
            return ViewColumn.FillField("Routings XML", "WORoutingsXML", "RoutingsXML", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField RoutingsXMLComp()
        {
            return ViewColumn.FillField("Routings XML Comp", "WORoutingsXMLComp", "RoutingsXMLComp", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// Reads ShipDate on the WorkOrders table, separate from TableShipments.ShpShipDate, which
        /// reads ShipDate on the Shipments table under key ShipmentShipDate.
        /// </summary>
        public static ViewField ShipDate()
        {
            return ViewColumn.FillField("Ship Date", "ShipDate", "ShipDate", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField ShippingName()
        {
            return ViewColumn.FillField("Shipping Name (WO)", "ShippingName", "ShippingName", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingAddress1()
        {
            return ViewColumn.FillField("Shipping Address1 (WO)", "ShippingAddress1", "ShippingAddress1", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingAddress2()
        {
            return ViewColumn.FillField("Shipping Address2 (WO)", "ShippingAddress2", "ShippingAddress2", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingAddress3()
        {
            return ViewColumn.FillField("Shipping Address3 (WO)", "ShippingAddress3", "ShippingAddress3", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingCity()
        {
            return ViewColumn.FillField("Shipping City (WO)", "ShippingCity", "ShippingCity", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingState()
        {
            return ViewColumn.FillField("Shipping State (WO)", "ShippingState", "ShippingState", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingZip()
        {
            return ViewColumn.FillField("Shipping Zip (WO)", "ShippingZipCode", "ShippingZipCode", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingPhone()
        {
            return ViewColumn.FillField("Shipping Phone (WO)", "ShippingPhone", "ShippingPhone", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingFax()
        {
            return ViewColumn.FillField("Shipping Fax (WO)", "ShippingFax", "ShippingFax", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// The key WOShippingMethod is also returned by WOShpMethod, which reads WOShippingMethodID
        /// instead of ShippingMethodID, so the key alone does not say which column backs the field.
        /// </summary>
        public static ViewField ShippingMethod()
        {
            return ViewColumn.FillField("Shipping Method", "WOShippingMethod", "ShippingMethodID", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField ShippingZone()
        {
            return ViewColumn.FillField("Shipping Zone", "WOShippingZone", "ShippingZoneID", 90, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField StartByDate()
        {
            return ViewColumn.FillField("Start By Date (WO)", "WOStartByDate", "ExpectedReleaseToManufacturingDate", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(DateTime));
        }
        public static ViewField Status()
        {
            return ViewColumn.FillField("Status (WO)", "WorkOrderStatus", "Status", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField WindowCount()
        {
            return ViewColumn.FillField("Window Count", "WOWindowCount", "WindowCount", 60, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Int32));
        }
        public static ViewField WOLoadedQty()
        {
            return ViewColumn.FillField("WorkOrderLoadedQty", "WorkOrderLoadedQty", "WorkOrderLoadedQty", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Int32));
        }

        /// <summary>
        /// This is the work order number factory that AssemblyView puts in its default field list.
        /// </summary>
        public static ViewField Number()
        {
            return ViewColumn.FillField("WO #", "WorkOrderNumber", "WorkOrderNumber", 120, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(WorkOrder));
        }

        public static ViewField WOShpMethod()
        {
            return ViewColumn.FillField("Shp Method (WO)", "WOShippingMethod", "WOShippingMethodID", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }

        public static ViewField WorkOrderComment()
        {
            return ViewColumn.FillField("WO Comment", "WOComment", "Comment", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }

        public static ViewField Confirmed()
        {
            return ViewColumn.FillField("Confirmed", "WOConfirmed", "IsConfirmed", 40, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }

        /// <summary>
        /// Sits among the work order factories but passes ViewFieldDBTable.LineItems; it is the
        /// only factory in this class that names another table.
        /// </summary>
        public static ViewField Area()
        {
            return ViewColumn.FillField("Total Area", "TotalArea", "TotalArea", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.LineItems, typeof(Decimal));
        }

        public static ViewField SplitAssembly()
        {
            return ViewColumn.FillField("Split Assembly", "HasSplitAssembly", "HasSplitAssembly", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(Boolean));
        }
        public static ViewField BoneyardMatch()
        {
            return ViewColumn.FillField("Boneyard Match", "BoneyardMatch", "BoneyardMatch", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        /// <summary>
        /// Declared with typeof(string), unlike WOLoadedQty, which is Int32.
        /// </summary>
        public static ViewField QtyShipped()
        {
            return ViewColumn.FillField("QtyShipped", "QtyShipped", "QtyShipped", 80, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }
        public static ViewField OtherReturnNotes()
        {
            // The number 8000 is far above every other factory in this file, where the values run
            // from 40 to 120.
            return ViewColumn.FillField("Other Return Notes", "OtherReturnComment", "OtherReturnComment", 8000, ViewFieldType.WorkOrder, ViewFieldDBTable.WorkOrders, typeof(string));
        }

        #endregion
    }

    /// <summary>
    /// Truck columns, all in the Trucks category on the Trucks table; TruckCapacity and
    /// AreaCapacity are decimal and the rest are string.
    /// </summary>
    public static class TableTruckTrailer
    {
        #region Truck
        public static ViewField TruckName()
        {
            // Key TruckName maps to the Name column, the only truck field whose key and source
            // name differ.
            return ViewColumn.FillField("Truck Name", "TruckName", "Name", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(string));
        }
        public static ViewField VinNumber()
        {
            return ViewColumn.FillField("VIN Number", "VinNumber", "VinNumber", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(string));
        }
        public static ViewField PlateNumber()
        {
            return ViewColumn.FillField("Plate Number", "PlateNumber", "PlateNumber", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(string));
        }
        public static ViewField TruckSize()
        {
            return ViewColumn.FillField("Truck Size", "TruckSize", "TruckSize", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(string));
        }
        public static ViewField TruckType()
        {
            return ViewColumn.FillField("Truck Type", "TruckType", "TruckType", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(string));
        }
        public static ViewField TruckCapacity()
        {
            return ViewColumn.FillField("Truck Capacity", "TruckCapacity", "TruckCapacity", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(decimal));
        }
        public static ViewField AreaCapacity()
        {
            return ViewColumn.FillField("Area Capacity", "AreaCapacity", "AreaCapacity", 100, ViewFieldType.Trucks, ViewFieldDBTable.Trucks, typeof(decimal));
        }
        #endregion
    }

    /// <summary>
    /// A BaseView of type ViewTypes.Assembly whose static members supply its default and available
    /// field lists.
    /// </summary>
    public class AssemblyView : BaseView
    {
        #region Constructor

        public AssemblyView()
        {
            // The constructor's only step sets the inherited m_eViewType. Every instance,
            // including the one GenerateDefaultView builds, therefore carries that type before any
            // fields are added.
            m_eViewType = ViewTypes.Assembly;
        }
        #endregion

        #region Static Methods

        public static List<ViewField> GetAvailableFields()
        {
            // Copies GetAssemblyViewFields into a new list, so each call runs every factory again
            // and the caller is free to modify the returned list.
            List<ViewField> fields = new List<ViewField>();
            fields.AddRange(GetAssemblyViewFields());
            return fields;
        }

        /// <summary>
        /// Builds a default view with ID 0, named Default and flagged Default. Fields is cleared
        /// before the defaults are added, so the view holds only the nine listed fields whatever it
        /// held before.
        /// </summary>
        public static AssemblyView GenerateDefaultView()
        {
            //Create the working default view
            AssemblyView view = new AssemblyView();
            view.ID = 0;
            view.Name = "Default";
            view.Description = "Default View";
            view.Default = true;
            view.Fields.Clear();

            view.Fields.AddRange(GetDefaultAssemblyViewFields());

            return view;
        }

        /// <summary>
        /// Nine fields in the order they are added. Shift, the work order Number and the
        /// QuoteHeaderXML ShippingMethod appear here but not in GetAssemblyViewFields. The default
        /// view therefore contains fields that GetAvailableFields does not return.
        /// </summary>
        private static List<ViewField> GetDefaultAssemblyViewFields()
        {
            return new List<ViewField>
            {
                TableAssembly.AssemblyName(),
                TableAssembly.AssemblyQty(),
                TableAssemblySeq.AssemblySeqNum(),

                TableBatch.Batch(),
                TableBatch.BatchNotes(),

                TableCompanyShift.Shift(),

                TableCurrent.StartDate(),

                TableWorkOrders.Number(),

                TableQuoteHeaderXML.ShippingMethod()
            };
        }

        /// <summary>
        /// The fourteen fields GetAvailableFields offers. It adds the description, bin, cart,
        /// location, sub location, start shift and two extra data fields that the default list
        /// leaves out.
        /// </summary>
        private static List<ViewField> GetAssemblyViewFields()
        {
            return new List<ViewField>
            {
                TableAssembly.AssemblyName(),
                TableAssembly.AssemblyDescription(),
                TableAssembly.AssemblyQty(),

                TableAssemblySeq.AssemblySeqNum(),

                TableBatch.Batch(),
                TableBatch.BatchNotes(),

                TableAssemblySeq.Bin(),
                TableAssemblySeq.Cart(),
                TableAssemblySeq.Location(),
                TableAssemblySeq.SubLocation(),

                TableCurrent.StartDate(),
                TableCurrent.StartShift(),

                TableAssemblySeq.ExtraData1(),
                TableAssemblySeq.ExtraData2()
            };
        }

        #endregion
    }

    /// <summary>
    /// A BaseView of type ViewTypes.Container whose default and available field lists come from
    /// TableContainer factories.
    /// </summary>
    public class ContainerView : BaseView
    {
        #region Constructor

        public ContainerView()
        {
            // Sets the inherited view type so that every instance, including the default view
            // below, is a container view from construction.
            m_eViewType = ViewTypes.Container;
        }

        /// <summary>
        /// Follows the same steps as AssemblyView.GenerateDefaultView: ID 0, the Default name and
        /// flag, and a cleared Fields list. Here the list is filled with five container fields, one
        /// Add at a time.
        /// </summary>
        public static ContainerView GenerateDefaultView()
        {
            //Create the working default view
            ContainerView view = new ContainerView();
            view.ID = 0;
            view.Name = "Default";
            view.Description = "Default View";
            view.Default = true;
            view.Fields.Clear();

            // These five match the first five entries of GetAvailableFields in the same order, so
            // the default view is a prefix of the available list.
            view.Fields.Add(TableContainer.ContainerCode());
            view.Fields.Add(TableContainer.ContainerType());
            view.Fields.Add(TableContainer.ParentContainer());
            view.Fields.Add(TableContainer.Branch());
            view.Fields.Add(TableContainer.ContainerDesc());

            return view;
        }

        /// <summary>
        /// Returns a new seven-field list on each call; IsActive and DateCreated are available but
        /// not part of the default view.
        /// </summary>
        public static List<ViewField> GetAvailableFields()
        {
            return new List<ViewField>
            {
                TableContainer.ContainerCode(),
                TableContainer.ContainerType(),
                TableContainer.ParentContainer(),
                TableContainer.Branch(),
                TableContainer.ContainerDesc(),
                TableContainer.IsActive(),
                TableContainer.DateCreated()
            };
        }

        #endregion
    }
}
