/*
 * Builds column descriptors for grid views of assemblies, assembly sequences, back orders,
 * batches, clients, shifts, containers, internal requisitions and item master records. Every
 * factory method in the Table classes passes fixed literals to ViewColumn.FillField, which
 * constructs a new ViewField on each call, so a caller can change a returned descriptor without
 * affecting later calls. A descriptor pairs a caption, a backend field name and a database column
 * name with a width, a field group (FieldType), a source table (DBTable) and a value type. The
 * classes hold no state, so the methods can be called in any order. Backend names and captions
 * repeat across classes, so the DBTable and FieldType values are what separate descriptors such as
 * the two DateCreated fields.
 */
using System;
using System.Windows.Forms;
using TormeVex.Scheduling;
using System.ComponentModel;

namespace ZALDETIA.View
{
    #region ViewColumn

    /// <summary>
    /// Holds the single builder that every descriptor factory below goes through, so a change to
    /// how a ViewField is populated needs editing only here.
    /// </summary>
    public static class ViewColumn
    {
        /// <summary>
        /// Maps each argument onto one ViewField property. The second argument becomes BackendName
        /// and the third becomes DBColumnName, and both are strings, so swapping them in a call
        /// still compiles but silently exchanges the two names. The level argument fills FieldType
        /// and dataType fills ColumnType. For example, FillField("Assm Name", "AssemblyName",
        /// "Name", 100, ...) yields Name "Assm Name", BackendName "AssemblyName", DBColumnName
        /// "Name" and ColumnWidth 100.
        /// </summary>
        public static ViewField FillField(string displayName, string displayFieldName, string dbFieldName, int width, ViewFieldType level, ViewFieldDBTable dbTable, Type dataType)
        {
            // A new object is created on every call, and any ViewField property not named in this
            // initializer keeps the default that ViewField gives it.
            return new ViewField() { Name = displayName, BackendName = displayFieldName, ColumnWidth = width, FieldType = level, DBTable = dbTable, DBColumnName = dbFieldName, ColumnType = dataType };
        }
    }

    #endregion ViewColumn

    #region TableAssembly

    /// <summary>
    /// Descriptors for the Assembly table, all grouped under FieldType Assembly. The backend names
    /// AssemblyName, AssemblyDescription and AssemblyQuantity differ from their database columns
    /// Name, Description and AssmValue, while Status uses the same name in both places.
    /// </summary>
    public static class TableAssembly
    {
        public static ViewField AssemblyName()
        {
            // The database column "Name" is also used by the Batch and Container descriptors,
            // which read it from their own DBTable values, so here the backend name "AssemblyName"
            // is what sets this field apart.
            return ViewColumn.FillField("Assm Name", "AssemblyName", "Name", 100, ViewFieldType.Assembly,
            ViewFieldDBTable.Assembly, typeof(string));
        }

        public static ViewField AssemblyDescription()
        {
            return ViewColumn.FillField("Assm Desc", "AssemblyDescription", "Description", 100,
            ViewFieldType.Assembly, ViewFieldDBTable.Assembly, typeof(string));
        }

        public static ViewField AssemblyQty()
        {
            // ColumnType is float, and the width of 60 is narrower than the 100 given to the two
            // text columns above.
            return ViewColumn.FillField("Assm Qty", "AssemblyQuantity", "AssmValue", 60, ViewFieldType.Assembly,
            ViewFieldDBTable.Assembly, typeof(float));
        }

        public static ViewField Status()
        {
            // ColumnType is the AssemblyStatus enum rather than string. The backend name "Status"
            // also appears on TableInternalReq.IntReqStatus, which differs in its DBTable and its
            // enum type.
            return ViewColumn.FillField("Assm Status", "Status", "Status", 80, ViewFieldType.Assembly, ViewFieldDBTable.Assembly,
            typeof(AssemblyStatus));
        }
    }

    #endregion TableAssembly

    #region TableAssemblySeq

    /// <summary>
    /// Eight descriptors read from the AssemblySequence table but are still grouped under FieldType
    /// Assembly. In each one the backend name equals the database column name, and all of them use
    /// width 80.
    /// </summary>
    public static class TableAssemblySeq
    {
        public static ViewField AssemblySeqNum()
        {
            // This is the only int column in this group. The others are string, except the bool
            // outstanding-parts field.
            return ViewColumn.FillField("Assm Instance #", "InstanceNumber", "InstanceNumber", 80, ViewFieldType.Assembly,
            ViewFieldDBTable.AssemblySequence, typeof(int));
        }

        public static ViewField Bin()
        {
            return ViewColumn.FillField("Bin", "Bin", "Bin", 80, ViewFieldType.Assembly, ViewFieldDBTable.AssemblySequence,
            typeof(string));
        }

        public static ViewField Cart()
        {
            return ViewColumn.FillField("Cart", "Cart", "Cart", 80, ViewFieldType.Assembly,
            ViewFieldDBTable.AssemblySequence, typeof(string));
        }

        public static ViewField Location()
        {
            return ViewColumn.FillField("Location", "Location", "Location", 80, ViewFieldType.Assembly,
            ViewFieldDBTable.AssemblySequence, typeof(string));
        }

        public static ViewField SubLocation()
        {
            return ViewColumn.FillField("Sub Location", "SubLocation", "SubLocation", 80, ViewFieldType.Assembly, ViewFieldDBTable.AssemblySequence,
            typeof(string));
        }

        public static ViewField OutstandingPurchasedPartsStatus()
        {
            // ColumnType is bool, unlike the string columns around it.
            return ViewColumn.FillField("Outstanding part status", "OutstandingPurchasedPartsStatus", "OutstandingPurchasedPartsStatus", 80, ViewFieldType.Assembly, ViewFieldDBTable.AssemblySequence,
            typeof(bool));
        }

        public static ViewField ExtraData1()
        {
            // ExtraData1 and ExtraData2 differ only in their trailing digit. TableItemMaster has a
            // similar pair, ExtraField1 and ExtraField2, which map to the columns Field1 and
            // Field2.
            return ViewColumn.FillField("Extra Data 1", "ExtraData1", "ExtraData1", 80, ViewFieldType.Assembly, ViewFieldDBTable.AssemblySequence,
            typeof(string));
        }

        public static ViewField ExtraData2()
        {
            return ViewColumn.FillField("Extra Data 2", "ExtraData2", "ExtraData2", 80, ViewFieldType.Assembly, ViewFieldDBTable.AssemblySequence,
            typeof(string));
        }
    }

    #endregion TableAssemblySeq

    #region TableBackOrder

    /// <summary>
    /// Descriptors grouped under FieldType BackOrders. All of them read DBTable BackOrders except
    /// BackOrderReason. PreviousShipmentName and PreviousShipDate map to database columns named
    /// ShipmentName and ShipDate.
    /// </summary>
    public static class TableBackOrder
    {
        public static ViewField BackOrdered()
        {
            return ViewColumn.FillField("Back Ordered", "BackOrdered", "BackOrdered", 60, ViewFieldType.BackOrders,
            ViewFieldDBTable.BackOrders, typeof(string));
        }

        public static ViewField BackOrderReason()
        {
            // Reads column "Reason" from DBTable BackOrderReasons rather than BackOrders, while
            // FieldType stays BackOrders. This shows that FillField sets the field group and the
            // source table independently of each other.
            return ViewColumn.FillField("Back Order Reason", "BackOrderReason", "Reason", 100, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrderReasons,
            typeof(string));
        }

        public static ViewField BackOrderComment()
        {
            return ViewColumn.FillField("Back Order Comment", "BackOrderComment", "BackOrderComment", 100, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrders,
            typeof(string));
        }

        public static ViewField BackOrderDate()
        {
            return ViewColumn.FillField("Back Order Date", "BackOrderDate", "BackOrderDate", 60, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrders,
            typeof(DateTime));
        }

        public static ViewField PreviousShipmentNumber()
        {
            // The backend and database names both end in ID while the caption says Number.
            // ColumnType is int.
            return ViewColumn.FillField("Previous Shipment Number", "PreviousShipmentID", "PreviousShipmentID", 60, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrders,
            typeof(int));
        }

        public static ViewField PreviousShipmentName()
        {
            // The backend name adds a Previous prefix to the database column "ShipmentName".
            return ViewColumn.FillField("Previous Shipment Name", "PreviousShipmentName", "ShipmentName", 60, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrders,
            typeof(string));
        }

        public static ViewField PreviousShipmentDate()
        {
            // The backend name is PreviousShipDate over the database column "ShipDate", typed
            // DateTime with width 60.
            return ViewColumn.FillField("Previous Shipment ShipDate", "PreviousShipDate", "ShipDate", 60, ViewFieldType.BackOrders, ViewFieldDBTable.BackOrders,
            typeof(DateTime));
        }
    }

    #endregion TableBackOrder

    #region TableBatch

    /// <summary>
    /// Batch columns are grouped under FieldType Assembly even though their DBTable is Batch.
    /// </summary>
    public static class TableBatch
    {
        public static ViewField Batch()
        {
            // Reads the generic column "Name" again, here exposed under the backend name "Batch".
            return ViewColumn.FillField("Batch", "Batch", "Name", 60, ViewFieldType.Assembly, ViewFieldDBTable.Batch,
            typeof(string));
        }

        public static ViewField BatchNotes()
        {
            // Unlike Batch above, this backend name "Notes" has no Batch prefix, so it is the same
            // as the database column name.
            return ViewColumn.FillField("Batch Notes", "Notes", "Notes", 80, ViewFieldType.Assembly, ViewFieldDBTable.Batch,
            typeof(string));
        }
    }

    #endregion TableBatch

    #region WorkOrders

    /// <summary>
    /// Client columns grouped under FieldType WorkOrder with DBTable Clients. In every one of the
    /// six, the backend name equals the database column name.
    /// </summary>
    public static class TableClients
    {
        public static ViewField BillName()
        {
            return ViewColumn.FillField("Bill Name", "BillName", "BillName", 100, ViewFieldType.WorkOrder,
            ViewFieldDBTable.Clients, typeof(string));
        }

        public static ViewField ClientDropNum()
        {
            // The caption says Customer, while the captions of the neighbouring client fields say
            // Client.
            return ViewColumn.FillField("Customer Drop Number", "DropNumber", "DropNumber", 100, ViewFieldType.WorkOrder, ViewFieldDBTable.Clients,
            typeof(string));
        }

        public static ViewField ClientName()
        {
            return ViewColumn.FillField("Client Name", "ClientName", "ClientName", 100,
            ViewFieldType.WorkOrder, ViewFieldDBTable.Clients, typeof(string));
        }

        public static ViewField CreditHold()
        {
            // Flags in this class, CreditHold and UsedForTesting, are typed bool, whereas the
            // ItemMaster flags such as HasOwner are typed int.
            return ViewColumn.FillField("Credit Hold", "CreditHold", "CreditHold", 80,
            ViewFieldType.WorkOrder, ViewFieldDBTable.Clients, typeof(bool));
        }

        public static ViewField CustomerNum()
        {
            // The caption "Client Number" sits over the IntegrationID column, which is used under
            // that name for both the backend and the database.
            return ViewColumn.FillField("Client Number", "IntegrationID", "IntegrationID", 100,
            ViewFieldType.WorkOrder, ViewFieldDBTable.Clients, typeof(string));
        }

        public static ViewField UsedForTesting()
        {
            return ViewColumn.FillField("Used for Testing", "UsedForTesting", "UsedForTesting", 80,
            ViewFieldType.WorkOrder, ViewFieldDBTable.Clients, typeof(bool));
        }
    }

    #endregion WorkOrders

    #region Table

    /// <summary>
    /// Holds a single descriptor from DBTable CompanyShift, grouped under FieldType Assembly.
    /// </summary>
    public static class TableCompanyShift
    {
        public static ViewField Shift()
        {
            // The caption "Shift" is also used by TableCurrent.StartShift. The two differ in
            // backend name (Description versus StartShift), in source table and in width (80
            // versus 60).
            return ViewColumn.FillField("Shift", "Description", "Description", 80, ViewFieldType.Assembly, ViewFieldDBTable.CompanyShift,
            typeof(string));
        }
    }

    #endregion Table

    #region TableContainer

    /// <summary>
    /// Container columns grouped under FieldType Container. All widths are 100 except the
    /// description, which is 120.
    /// </summary>
    public static class TableContainer
    {
        public static ViewField Branch()
        {
            // Reads the column "Name" but exposes it under the backend name "Branch". The Assembly
            // and Batch descriptors use the same column name for their own tables.
            return ViewColumn.FillField("Branch", "Branch", 
                "Name", 100, ViewFieldType.Container,
                ViewFieldDBTable.Container, typeof(string));
        }

        public static ViewField ContainerCode()
        {
            return ViewColumn.FillField("Container Code", "ContainerCode",
                "ContainerCode", 100, ViewFieldType.Container, 
                ViewFieldDBTable.Container, typeof(string));
        }
            public static ViewField ContainerDesc()
        {
            // The backend name "Description" also appears on TableCompanyShift.Shift, where a
            // different DBTable and FieldType tell the two apart.
            return ViewColumn.FillField("Container Description", "Description", 
                "Description", 120, ViewFieldType.Container, 
                ViewFieldDBTable.Container, typeof(string));
        }
        public static ViewField ContainerType()
        {
            return ViewColumn.FillField("Container Type", "ContainerType",
                "ContainerType", 100, ViewFieldType.Container,
                ViewFieldDBTable.Container, typeof(string));
        }
        public static ViewField DateCreated()
        {
            // Uses the same backend and column names as TableInternalReq.DateCreated, which
            // differs in its width of 80, its FieldType and its DBTable.
            return ViewColumn.FillField("Date Created", "DateCreated",
                "DateCreated", 100, ViewFieldType.Container,
                ViewFieldDBTable.Container, typeof(DateTime));
        }
        public static ViewField IsActive()
        {
            // The caption "IsActive" keeps the code name without a space, unlike the other
            // captions in this class.
            return ViewColumn.FillField("IsActive", "IsActive",
                "IsActive", 100, ViewFieldType.Container,
                ViewFieldDBTable.Container, typeof(bool));
        }
        public static ViewField ParentContainer()
        {
            return ViewColumn.FillField("Parent Container", "ParentContainer",
                "ParentContainer", 100, ViewFieldType.Container,
                ViewFieldDBTable.Container, typeof(string));
        }
    }

    #endregion TableContainer

    #region TableCurrent

    /// <summary>
    /// Columns from DBTable Current, grouped under FieldType Assembly. StartDate is typed DateTime
    /// and StartShift is typed string.
    /// </summary>
    public static class TableCurrent
    {
        public static ViewField StartDate()
        {
            return ViewColumn.FillField("Start Date", "StartDate", "StartDate", 80, ViewFieldType.Assembly, ViewFieldDBTable.Current,
            typeof(DateTime));
        }

        public static ViewField StartShift()
        {
            return ViewColumn.FillField("Shift", "StartShift", "StartShift", 60, ViewFieldType.Assembly, ViewFieldDBTable.Current,
            typeof(string));
        }
    }

    #endregion TableCurrent

    #region TableInternalReq

    /// <summary>
    /// Requisition columns, all with FieldType and DBTable set to InternalRequisition. Several of
    /// their backend names differ from the database columns they read.
    /// </summary>
    public static class TableInternalReq
    {
        public static ViewField DateCreated()
        {
            return ViewColumn.FillField("Date Created", "DateCreated", "DateCreated", 80, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(DateTime));
        }

        public static ViewField IntReqNum()
        {
            // The backend name "InternalRequisitionID" maps to the database column
            // "InternalRequisitionNumber", and ColumnType is string.
            return ViewColumn.FillField("IntReq #", "InternalRequisitionID", "InternalRequisitionNumber", 100, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField IntReqQty()
        {
            return ViewColumn.FillField("IntReq Qty", "Quantity", "Quantity", 80, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField IntReqStatus()
        {
            // The enum type is written fully qualified from the ZALDETIA.SchedulerNET namespace.
            return ViewColumn.FillField("IntReq Status", "Status", "Status", 80, ViewFieldType.InternalRequisition, ViewFieldDBTable.InternalRequisition,
            typeof(ZALDETIA.SchedulerNET.InternalRequisitionStatus));
        }

        public static ViewField ManufacturingLocation()
        {
            // The backend ManufacturingLocation reads BranchID, just as RequestedLocation below
            // reads RequestingLocID. Both are typed string with width 120.
            return ViewColumn.FillField("Mfg Location", "ManufacturingLocation", "BranchID", 120, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField PartType()
        {
            // The backend name "ItemType" maps to the column "RequisitionType" with type string.
            // TableItemMaster.ItemType uses the same backend name for the column ItemType, but
            // with an enum type.
            return ViewColumn.FillField("Part Type", "ItemType", "RequisitionType", 80, ViewFieldType.InternalRequisition, ViewFieldDBTable.InternalRequisition,
            typeof(string));
        }

        public static ViewField PONum()
        {
            return ViewColumn.FillField("PO #", "PurchaseOrderNumber", "PurchaseOrderNumber", 80, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField PurchaseDecision()
        {
            return ViewColumn.FillField("Purchase Decision", "PurchaseDecision", "PurchaseDecision", 110, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField RequestedLocation()
        {
            return ViewColumn.FillField("Rqst Location", "RequestingLocation", "RequestingLocID", 120, ViewFieldType.InternalRequisition, ViewFieldDBTable.InternalRequisition,
            typeof(string));
        }

        public static ViewField UserEntered()
        {
            return ViewColumn.FillField("User Entered", "UserEntered", "UserEntered", 100, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField Vendor()
        {
            // The backend name is Vendor while the database column is VendorName.
            return ViewColumn.FillField("Vendor", "Vendor", "VendorName", 90, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.InternalRequisition, typeof(string));
        }

        public static ViewField Comment()
        {
            return ViewColumn.FillField("Comment", "Comment", "Comment", 90, ViewFieldType.InternalRequisition, ViewFieldDBTable.InternalRequisition,
            typeof(string));
        }
        public static ViewField IntReqUOM()
        {
            // The caption suffix "(IR)" sets this apart from TableItemMaster.UOM, whose caption is
            // "UOM (IM)". This field reads UnitOfMeasureID into the backend IntReqUOM.
            return ViewColumn.FillField("UOM (IR)", "IntReqUOM", "UnitOfMeasureID", 60, ViewFieldType.InternalRequisition, ViewFieldDBTable.InternalRequisition,
            typeof(string));
        }
    }

    #endregion TableInternalReq

    #region ItemMaster

    /// <summary>
    /// Item master columns, all from DBTable ItemMaster. Most use FieldType ItemMaster, but
    /// InventoryMethod and PartCode are grouped under InternalRequisition.
    /// </summary>
    public static class TableItemMaster
    {
        public static ViewField InventoryMethod()
        {
            return ViewColumn.FillField("Inventory Method", "InventoryMethod", "InventoryMethod", 100, ViewFieldType.InternalRequisition,
            ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField PartCode()
        {
            // Reads the same Code column as Code() below. This one exposes it as backend "PartID"
            // under FieldType InternalRequisition with width 90, while Code() exposes it as "Code"
            // under FieldType ItemMaster with width 100.
            return ViewColumn.FillField("Part Code", "PartID", "Code", 90, ViewFieldType.InternalRequisition, ViewFieldDBTable.ItemMaster,
            typeof(string));
        }

        public static ViewField AllowDecimal()
        {
            // AllowDecimal is typed int, as are HasOwner, Perpetual, Purchase, Resell and
            // SpecialOrder, rather than the bool used by TableClients.CreditHold.
            return ViewColumn.FillField("Allow Decimal in Qty", "QuantityCanHaveDecimal", "QuantityCanHaveDecimal", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField Category()
        {
            // The caption and backend name carry IM or ItemMaster marks, while the database column
            // is plain "Category". Description, UOM and Weight below follow the same pattern.
            return ViewColumn.FillField("Category (IM)", "ItemMasterCategory", "Category", 100,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Class()
        {
            return ViewColumn.FillField("Class", "Class", "Class", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Code()
        {
            return ViewColumn.FillField("Code", "Code", "Code", 100,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Cost()
        {
            return ViewColumn.FillField("Cost", "Cost", "Cost", 50, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField CostingMethod()
        {
            // The caption "Costing Method" sits over backend and column names both spelled
            // CostMethod, and ColumnType is int.
            return ViewColumn.FillField("Costing Method", "CostMethod", "CostMethod", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField Description()
        {
            return ViewColumn.FillField("ItemMaster Desc", "ItemMasterDescription", "Description", 100,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField ExtraField1()
        {
            // The caption "Extra Field 1" is backed by the column Field1 under the same backend
            // name. ExtraField2 below follows the same pattern with Field2.
            return ViewColumn.FillField("Extra Field 1", "Field1", "Field1", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField ExtraField2()
        {
            return ViewColumn.FillField("Extra Field 2", "Field2", "Field2", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField HasOwner()
        {
            return ViewColumn.FillField("Has Owner", "HasOwner", "HasOwner", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField ItemType()
        {
            // The enum type comes from the ZALDETIA.SchedulerNET.ToUser namespace and is written
            // fully qualified.
            return ViewColumn.FillField("ItemType", "ItemType", "ItemType", 100, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(ZALDETIA.SchedulerNET.ToUser.ItemType));
        }

        public static ViewField LeadTime()
        {
            return ViewColumn.FillField("Lead Time", "PurchaseLeadTime", "PurchaseLeadTime", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField Length()
        {
            return ViewColumn.FillField("Length", "Length", "Length", 50, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField ManufacturedType()
        {
            // The enum type comes from the ZALDETIA.InventoryManager namespace rather than the
            // scheduler namespaces used elsewhere in this document.
            return ViewColumn.FillField("Mfg Type", "ManufacturedType", "ManufacturedType", 80,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(ZALDETIA.InventoryManager.ManufacturedType));
        }

        public static ViewField OwnerName()
        {
            return ViewColumn.FillField("Owner Name", "OwnerName", "OwnerName", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Perpetual()
        {
            return ViewColumn.FillField("Perpetual", "Perpetual", "Perpetual", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField Planner()
        {
            return ViewColumn.FillField("Planner", "Planner", "Planner", 100,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Purchase()
        {
            return ViewColumn.FillField("Purchase", "Purchase", "Purchase", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField PurchaseDesc1()
        {
            // The two purchase descriptions are given width 250, the largest width in the
            // document.
            return ViewColumn.FillField("Purchase Desc 1", "PurchaseDescription1", "PurchaseDescription1", 250,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField PurchaseDesc2()
        {
            return ViewColumn.FillField("Purchase Desc 2", "PurchaseDescription2", "PurchaseDescription2", 250,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField PurchaseUOM()
        {
            return ViewColumn.FillField("Purchase UOM", "PurchaseUOM", "PurchaseUOM", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField PUOMConvFactor()
        {
            // Both conversion factors, PUOMConvFactor here and RUOMConvFactor below, are typed
            // double, like the other measures in this class.
            return ViewColumn.FillField("Purchase UOM Conv Factor", "PUOMConvFactor", "PUOMConvFactor", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField Resell()
        {
            return ViewColumn.FillField("Resell", "Resell", "Resell", 50, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField ResellUOM()
        {
            return ViewColumn.FillField("Resell UOM", "ResellUOM", "ResellUOM", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField RUOMConvFactor()
        {
            return ViewColumn.FillField("Resell UOM Conv Factor", "RUOMConvFactor", "RUOMConvFactor", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField SpecialOrder()
        {
            return ViewColumn.FillField("Special Order", "SpecialOrder", "SpecialOrder", 50, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(int));
        }

        public static ViewField UOM()
        {
            return ViewColumn.FillField("UOM (IM)", "ItemMasterUOM", "UOM", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }

        public static ViewField Volume()
        {
            return ViewColumn.FillField("Volume", "Volume", "Volume", 50, ViewFieldType.ItemMaster,
            ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField Weight()
        {
            return ViewColumn.FillField("Weight (IM)", "ItemMasterWeight", "Weight", 50,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(double));
        }

        public static ViewField ItemMasterImage()
        {
            // The caption "UnitDrawing" matches its backend and column names. ColumnType is string
            // with width 80.
            return ViewColumn.FillField("UnitDrawing", "UnitDrawing", "UnitDrawing", 80,
            ViewFieldType.ItemMaster, ViewFieldDBTable.ItemMaster, typeof(string));
        }
    }

    #endregion ItemMaster
}
