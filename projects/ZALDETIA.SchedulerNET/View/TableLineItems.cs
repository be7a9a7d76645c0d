/*
 * Supplies column definitions mostly drawn from the LineItems table, plus line-item note fields
 * from LineItemNotes. Each static method makes one ViewColumn.FillField call with fixed arguments,
 * except Note, which builds its names from its parameters. Fields are grouped by level: IDs for
 * key columns, LineItem for most line data, and WorkOrder for the category, pricing, drawing and
 * descriptive fields near the end. Several methods read the same database column under different
 * displayFieldName values, so displayFieldName rather than dbFieldName is what distinguishes them.
 */
using System;
using TormeVex.Scheduling;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the database
	/// table, LineItems.
	/// </summary>
	//**************************************************************
	public static class TableLineItems
	{
		/// <summary>
		/// Grouped under the IDs level with TruckingMethodID, and typed as String although it maps
		/// to LineItemID.
		/// </summary>
		public static ViewField ID()
		{
			return ViewColumn.FillField(displayName: "LI ID", displayFieldName: "LIID", dbFieldName: "LineItemID",
					width: 40, level: ViewFieldType.IDs, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// The LI prefix and (LI) suffix separate it from TableQuotes.TruckingMethodID, which reads
		/// a column of the same name from Quotes.
		/// </summary>
		public static ViewField TruckingMethodID()
		{
			return ViewColumn.FillField(displayName: "Trucking Method ID (LI)", displayFieldName: "LITruckingMethodID", dbFieldName: "TruckingMethodID",
					width: 40, level: ViewFieldType.IDs, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// The displayFieldName is the bare Category, without the LI prefix that most fields here
		/// use.
		/// </summary>
		public static ViewField CategoryCode()
		{
			return ViewColumn.FillField(displayName: "Category Code", displayFieldName: "Category", dbFieldName: "CategoryCode",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

    /// <summary>
    /// Maps to the Quantity column, the same one that Qty and LoadedQty read. The three differ only
    /// in displayFieldName (QuantityCompleted, LILIQuantity, QuantityLoaded) and in display name,
    /// so displayFieldName is all that separates them here.
    /// </summary>
    public static ViewField CompletedQty()
    {
      return ViewColumn.FillField
      (
        displayName: "Completed Qty",
        displayFieldName: "QuantityCompleted",
        dbFieldName: "Quantity",
        width: 80,
        level: ViewFieldType.LineItem,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( int )
      );
    }

		/// <summary>
		/// The customer price fields here use Double, while DealerPrice further down uses Decimal.
		/// </summary>
		public static ViewField CustomerExtendedPrice()
		{
			return ViewColumn.FillField(displayName: "Customer Extended Price", displayFieldName: "LICustomerExtendedPrice", dbFieldName: "CustomerExtendedPrice",
					width: 120, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Double ) );
		}

		public static ViewField CustomerPrice()
		{
			return ViewColumn.FillField(displayName: "Customer Price", displayFieldName: "LICustomerPrice", dbFieldName: "CustomerPrice",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Double ) );
		}

		/// <summary>
		/// The displayFieldName and dbFieldName are both LITaxExempt, so the column name carries
		/// the LI prefix itself. DealerTaxExempt follows the same pattern.
		/// </summary>
		public static ViewField CustomerTaxExempt()
		{
			return ViewColumn.FillField(displayName: "Customer Tax Exempt", displayFieldName: "LITaxExempt", dbFieldName: "LITaxExempt",
					width: 120, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Boolean ) );
		}

		public static ViewField DealerTaxExempt()
		{
			return ViewColumn.FillField(displayName: "Dealer Tax Exempt", displayFieldName: "LIDealerTaxExempt", dbFieldName: "LIDealerTaxExempt",
					width: 120, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Boolean ) );
		}

		public static ViewField Description()
		{
			return ViewColumn.FillField(displayName: "Description", displayFieldName: "LIDescription", dbFieldName: "Description",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField IntegrationID()
		{
			return ViewColumn.FillField(displayName: "LI Integration ID", displayFieldName: "LIIntegrationID", dbFieldName: "IntegrationID",
					width: 120, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Typed as Single, unlike the Int32 and int quantity fields in this class.
		/// </summary>
		public static ViewField InvoicedQty()
		{
			return ViewColumn.FillField(displayName: "Invoiced Qty", displayFieldName: "InvoicedQuantity", dbFieldName: "InvoicedQuantity",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Single ) );
		}

		public static ViewField Number()
		{
			return ViewColumn.FillField(displayName: "LI #", displayFieldName: "LILineNumber", dbFieldName: "LineNumber",
					width: 40, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Int32 ) );
		}

		/// <summary>
		/// The display name repeats LI, as in LI Qty (LI). Its displayFieldName is LILIQuantity,
		/// while its dbFieldName is the shared Quantity column.
		/// </summary>
		public static ViewField Qty()
		{
			return ViewColumn.FillField(displayName: "LI Qty (LI)", displayFieldName: "LILIQuantity", dbFieldName: "Quantity",
					width: 50, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Int32 ) );
		}

		public static ViewField LeadTime()
		{
			return ViewColumn.FillField(displayName: "Lead Time", displayFieldName: "LILeadTime", dbFieldName: "LeadTime",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Int32 ) );
		}

    /// <summary>
    /// The third reader of the Quantity column, alongside Qty and CompletedQty, told apart by
    /// displayFieldName QuantityLoaded.
    /// </summary>
    public static ViewField LoadedQty()
    {
      return ViewColumn.FillField
      (
        displayName: "Loaded Qty",
        displayFieldName: "QuantityLoaded",
        dbFieldName: "Quantity",
        width: 80,
        level: ViewFieldType.LineItem,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( int )
      );
    }

		public static ViewField Location()
		{
			return ViewColumn.FillField(displayName: "Location (LI)", displayFieldName: "LILocation", dbFieldName: "Location",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// The dataType is the unqualified ScheduledStatus. TableNone.ManufacturingStatus instead
		/// names CommonLibrary.Scheduling.ScheduledStatus by its full path and uses
		/// displayFieldName ManufacturingStatus rather than LIManufacturingStatus.
		/// </summary>
		public static ViewField ManufacturingStatus()
		{
			return ViewColumn.FillField(displayName: "Mfg Status (LI)", displayFieldName: "LIManufacturingStatus", dbFieldName: "ManufacturingStatus",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( ScheduledStatus ) );
		}

		/// <summary>
		/// Shown as Order By Date but stored in ExpectedPurchaseDate, so look up the database
		/// column by dbFieldName, not by display name.
		/// </summary>
		public static ViewField OrderByDate()
		{
			return ViewColumn.FillField(displayName: "Order By Date (LI)", displayFieldName: "LIExpectedPurchaseDate", dbFieldName: "ExpectedPurchaseDate",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( DateTime ) );
		}

		public static ViewField ProductCode()
		{
			return ViewColumn.FillField(displayName: "Product Code", displayFieldName: "ProductCode", dbFieldName: "ProductCode",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Sits beside LeadTime with the same width and Int32 type, but reads PurchasingLeadTime.
		/// </summary>
		public static ViewField PurchasingLeadTime()
		{
			return ViewColumn.FillField(displayName: "Purch Lead Time", displayFieldName: "LIPurchasingLeadTime", dbFieldName: "PurchasingLeadTime",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Int32 ) );
		}

		/// <summary>
		/// Typed with the unqualified PurchasedStatus, just as ManufacturingStatus uses
		/// ScheduledStatus.
		/// </summary>
		public static ViewField PurchasingStatus()
		{
			return ViewColumn.FillField(displayName: "Purch Status", displayFieldName: "LIPurchasingStatus", dbFieldName: "PurchasingStatus",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( PurchasedStatus ) );
		}

		public static ViewField Room()
		{
			return ViewColumn.FillField(displayName: "Room", displayFieldName: "LIRoom", dbFieldName: "Room",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Uses display field LIRushOrder over the RushOrder column. TableNone.Rush and
		/// TableQuotes.Rush are separate fields, with displayFieldNames Rush and QRush.
		/// </summary>
		public static ViewField Rush()
		{
			return ViewColumn.FillField(displayName: "Rush (LI)", displayFieldName: "LIRushOrder", dbFieldName: "RushOrder",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Boolean ) );
		}

    /// <summary>
    /// The column is DateSplitted, while displayFieldName is LISplitDate.
    /// </summary>
    public static ViewField SplitDate()
    {
      return ViewColumn.FillField
      (
        displayName: "Splitted Date",
        displayFieldName: "LISplitDate",
        dbFieldName: "DateSplitted",
        width: 80,
        level: ViewFieldType.LineItem,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( DateTime )
      );
    }

    public static ViewField SplitFlag()
    {
      return ViewColumn.FillField
      (
        displayName: "Split Flag",
        displayFieldName: "SplitFlag",
        dbFieldName: "SplitFlag",
        width: 80,
        level: ViewFieldType.LineItem,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( bool )
      );
    }

		/// <summary>
		/// Start By Date maps to the ExpectedReleaseToManufacturingDate column.
		/// </summary>
		public static ViewField StartByDate()
		{
			return ViewColumn.FillField(displayName: "Start By Date", displayFieldName: "LIStartByDate", dbFieldName: "ExpectedReleaseToManufacturingDate",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( DateTime ) );
		}

		/// <summary>
		/// Shown as Total Dealer Due but read from DealerExtendedPrice.
		/// </summary>
		public static ViewField TotalDealerDue()
		{
			return ViewColumn.FillField(displayName: "Total Dealer Due", displayFieldName: "LIDealerExtendedPrice", dbFieldName: "DealerExtendedPrice",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Double ) );
		}

		public static ViewField TrackingNum()
		{
			return ViewColumn.FillField(displayName: "Tracking #", displayFieldName: "TrackingNumber", dbFieldName: "TrackingNumber",
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

    /// <summary>
    /// Window Count is held in the generic Field9 column. WONum and UOM likewise map to Field2 and
    /// Field1, so these numbered columns carry meanings that their names do not show.
    /// </summary>
    public static ViewField WindowCount()
    {
      return ViewColumn.FillField
      (
        displayName: "Window Count (LI)",
        displayFieldName: "LIWindowCount",
        dbFieldName: "Field9",
        width: 60,
        level: ViewFieldType.LineItem,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( int )
      );
    }

		/// <summary>
		/// Both LI SKU fields read ClientSKUID, as do the two LineItemMaster SKU fields. The LI
		/// versus LIM prefix in displayFieldName keeps all four distinct.
		/// </summary>
		public static ViewField LineItemSKUNumber()
		{
			return ViewColumn.FillField(displayName: "SKU Number (LI)", displayFieldName: "LISKUNumber", dbFieldName: "ClientSKUID",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField LineItemSKUDescription()
		{
			return ViewColumn.FillField(displayName: "SKU Description (LI)", displayFieldName: "LISKUDescription", dbFieldName: "ClientSKUID",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Builds all three names from the arguments and reads from the LineItemNotes table instead
		/// of LineItems. For example, FieldNumber 3 with DisplayName Color gives display name
		/// "Color - line", displayFieldName LineItemNote3 and dbFieldName note3. FieldNumber is not
		/// range-checked, so 0 or -1 yield note0 or note-1. A null DisplayName concatenates as
		/// empty, giving just " - line".
		/// </summary>
		public static ViewField Note( int FieldNumber, string DisplayName )
		{
			return ViewColumn.FillField(displayName: DisplayName + " - line", displayFieldName: "LineItemNote" + FieldNumber, dbFieldName: "note" + FieldNumber,
					width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItemNotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// The displayFieldName is ManufacturingBranch, while the value comes from the
		/// ManufacturingBranchID column, typed String.
		/// </summary>
		public static ViewField ManufacturingBranch()
		{
			return ViewColumn.FillField(displayName: "Manufacturing Branch", displayFieldName: "ManufacturingBranch", dbFieldName: "ManufacturingBranchID",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Category1 through Category5 share one pattern: the same name for display, display field
		/// and column, a width of 80, and the WorkOrder level.
		/// </summary>
		public static ViewField Category1()
		{
			return ViewColumn.FillField(displayName: "Category1", displayFieldName: "Category1", dbFieldName: "Category1",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField Category2()
		{
			return ViewColumn.FillField(displayName: "Category2", displayFieldName: "Category2", dbFieldName: "Category2",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField Category3()
		{
			return ViewColumn.FillField(displayName: "Category3", displayFieldName: "Category3", dbFieldName: "Category3",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField Category4()
		{
			return ViewColumn.FillField(displayName: "Category4", displayFieldName: "Category4", dbFieldName: "Category4",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField Category5()
		{
			return ViewColumn.FillField(displayName: "Category5", displayFieldName: "Category5", dbFieldName: "Category5",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// The dataType is the CommonLibrary.ConfiguratorTypes type, named by its full path.
		/// </summary>
		public static ViewField ConfiguratorType()
		{
			return ViewColumn.FillField(displayName: "Configurator Type", displayFieldName: "ConfiguratorType", dbFieldName: "ConfiguratorType",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( CommonLibrary.ConfiguratorTypes ) );
		}

		/// <summary>
		/// Uses Decimal, whereas CustomerPrice and CustomerExtendedPrice use Double.
		/// </summary>
		public static ViewField DealerPrice()
		{
			return ViewColumn.FillField(displayName: "DealerPrice", displayFieldName: "DealerPrice", dbFieldName: "DealerPrice",
					width: 100, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Decimal ) );
		}

    /// <summary>
    /// The displayFieldName LineItems_ExtraData uses an underscore form. The column itself is
    /// ExtraData, and the display name is ExtraDataXML.
    /// </summary>
    public static ViewField ExtraDataXML()
    {
      return ViewColumn.FillField
      (
        displayName: "ExtraDataXML",
        displayFieldName: "LineItems_ExtraData",
        dbFieldName: "ExtraData",
        width: 80,
        level: ViewFieldType.WorkOrder,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( string )
      );
    }

		public static ViewField Family()
		{
			return ViewColumn.FillField(displayName: "Family", displayFieldName: "Family", dbFieldName: "Family",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// A work order number shown at the LineItem level and read from the generic Field2 column.
		/// TableNone.WONum is a separate WorkOrder-level field with displayFieldName
		/// WorkOrderNumber.
		/// </summary>
		public static ViewField WONum()
		{
			return ViewColumn.FillField(displayName: "WO # (LI)", displayFieldName: "LIWorkOrderNumber", dbFieldName: "Field2",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Reads UnitDrawing from LineItems, while TableLineItemMaster.Drawing reads a column of
		/// the same name from LineItemMaster. The LI and LIM suffixes in displayFieldName keep the
		/// two apart.
		/// </summary>
		public static ViewField Drawing()
		{
			return ViewColumn.FillField(displayName: "LineItemImage", displayFieldName: "UnitDrawingLI", dbFieldName: "UnitDrawing",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField DrawingComp()
		{
			return ViewColumn.FillField(displayName: "LineItemImageComp", displayFieldName: "UnitDrawingCompLI", dbFieldName: "UnitDrawingComp",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Shares the Room column with Room(), but uses displayFieldName Room instead of LIRoom and
		/// the WorkOrder level instead of LineItem. They are therefore separate fields over one
		/// column.
		/// </summary>
		public static ViewField LIRoom()
		{
			return ViewColumn.FillField(displayName: "Room", displayFieldName: "Room", dbFieldName: "Room",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField Series()
		{
			return ViewColumn.FillField(displayName: "Series", displayFieldName: "Series", dbFieldName: "Series",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// The column name itself carries the LI prefix: LITruckingMethodName.
		/// </summary>
		public static ViewField TruckingMethodName()
		{
			return ViewColumn.FillField(displayName: "Trucking Method Name", displayFieldName: "LITruckingMethodName", dbFieldName: "LITruckingMethodName",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		public static ViewField UnitType()
		{
			return ViewColumn.FillField(displayName: "UnitType", displayFieldName: "UnitType", dbFieldName: "UnitType",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Reads the generic Field1 column and is 40 wide.
		/// </summary>
		public static ViewField UOM()
		{
			return ViewColumn.FillField(displayName: "UOM", displayFieldName: "UOM", dbFieldName: "Field1",
					width: 40, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

    /// <summary>
    /// Cut Length reads the LineItemQuantity column rather than Quantity, and is typed float.
    /// </summary>
    public static ViewField CutLength()
    {
      return ViewColumn.FillField
      (
        displayName: "Cut Length",
        displayFieldName: "CutLength",
        dbFieldName: "LineItemQuantity",
        width: 60,
        level: ViewFieldType.WorkOrder,
        dbTable: ViewFieldDBTable.LineItems,
        dataType: typeof( float )
      );
    }

		public static ViewField Warehouse()
		{
			return ViewColumn.FillField(displayName: "Warehouse", displayFieldName: "Warehouse", dbFieldName: "Warehouse",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( String ) );
		}

		/// <summary>
		/// Uses the LineItem level, unlike the WorkOrder-level Warehouse field before it, and is
		/// typed Decimal. TableNone.TotalWeight is a separate Int64 field.
		/// </summary>
		public static ViewField Weight()
		{
			return ViewColumn.FillField(displayName: "Weight", displayFieldName: "Weight", dbFieldName: "Weight",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItems, dataType: typeof( Decimal ) );
		}
	}
}
