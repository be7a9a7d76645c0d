/*
 * Supplies column definitions whose dbTable is ViewFieldDBTable.None, each built by one
 * ViewColumn.FillField call with fixed arguments. Unlike the per-table classes, the level argument
 * here spans LineItem, Reject, Rework, Rush, WorkOrder and ItemMaster, so a field's grouping comes
 * from level alone. In every member except ItemGroup, displayFieldName and dbFieldName are the
 * same string.
 */
using System;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from
	/// sources other than LineItems, LineItemMaster, MasterPart, MasterAssembly,
	/// or MasterFactory DB tables.
	/// </summary>
	//**************************************************************
	public static class TableNone
	{
		public static ViewField HasBOM()
		{
			return ViewColumn.FillField(displayName: "Has Bom", displayFieldName: "HasBOM", dbFieldName: "HasBOM",
					width: 50, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.None, dataType: typeof( Boolean ) );
		}

		/// <summary>
		/// TotalWeight is typed Int64, while TotalWindowCount below is Single and
		/// TableLineItems.Weight is Decimal.
		/// </summary>
		public static ViewField TotalWeight()
		{
			return ViewColumn.FillField(displayName: "TotalWeight", displayFieldName: "TotalWeight", dbFieldName: "TotalWeight",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.None, dataType: typeof( Int64 ) );
		}

		public static ViewField TotalWindowCount()
		{
			return ViewColumn.FillField(displayName: "TotalWindowCount", displayFieldName: "TotalWindowCount", dbFieldName: "TotalWindowCount",
					width: 60, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.None, dataType: typeof( Single ) );
		}

		/// <summary>
		/// Reject, Rework and Rush each sit at a level of their own name. The Rework level also
		/// covers ReworkReasonCode and ReworkComment.
		/// </summary>
		public static ViewField Reject()
		{
			return ViewColumn.FillField(displayName: "Reject", displayFieldName: "Reject", dbFieldName: "Reject",
					width: 60, level: ViewFieldType.Reject, dbTable: ViewFieldDBTable.None, dataType: typeof( Boolean ) );
		}

		public static ViewField Rework()
		{
			return ViewColumn.FillField(displayName: "Rework", displayFieldName: "Rework", dbFieldName: "Rework",
					width: 60, level: ViewFieldType.Rework, dbTable: ViewFieldDBTable.None, dataType: typeof( Boolean ) );
		}

		public static ViewField ReworkReasonCode()
		{
			return ViewColumn.FillField(displayName: "Rework Reason Code", displayFieldName: "ReworkReasonCode", dbFieldName: "ReworkReasonCode",
					width: 120, level: ViewFieldType.Rework, dbTable: ViewFieldDBTable.None, dataType: typeof( String ) );
		}

    public static ViewField ReworkComment()
    {
      return ViewColumn.FillField
      (
        displayName: "Rework Comment",
        displayFieldName: "ReworkComment",
        dbFieldName: "ReworkComment",
        width: 100,
        level: ViewFieldType.Rework,
        dbTable: ViewFieldDBTable.None,
        dataType: typeof( String )
      );
    }

		/// <summary>
		/// Both the column and the display field are Rush, unlike TableQuotes.Rush (QRush) and
		/// TableLineItems.Rush (LIRushOrder).
		/// </summary>
		public static ViewField Rush()
		{
			return ViewColumn.FillField(displayName: "Rush", displayFieldName: "Rush", dbFieldName: "Rush",
					width: 80, level: ViewFieldType.Rush, dbTable: ViewFieldDBTable.None, dataType: typeof( Boolean ) );
		}

  	public static ViewField InvoicedDate()
		{
			return ViewColumn.FillField(displayName: "Invoiced Date", displayFieldName: "DateInvoiced", dbFieldName: "DateInvoiced",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.None, dataType: typeof( DateTime ) );
		}

  	public static ViewField IsLoaded()
		{
			return ViewColumn.FillField(displayName: "IsLoaded", displayFieldName: "IsLoaded", dbFieldName: "IsLoaded",
					width: 40, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.None, dataType: typeof( Boolean ) );
		}

		/// <summary>
		/// The dataType names CommonLibrary.Scheduling.ScheduledStatus by its full path. The
		/// LineItems status field uses displayFieldName LIManufacturingStatus, so the two display
		/// field names differ.
		/// </summary>
		public static ViewField ManufacturingStatus()
		{
			return ViewColumn.FillField(displayName: "Mfg Status", displayFieldName: "ManufacturingStatus", dbFieldName: "ManufacturingStatus",
					width: 120, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.None, dataType: typeof( CommonLibrary.Scheduling.ScheduledStatus ) );
		}

		/// <summary>
		/// The dataType is the CommonLibrary.Scheduling.WorkOrder type rather than String. The
		/// line-level TableLineItems.WONum, by contrast, is a String read from Field2.
		/// </summary>
		public static ViewField WONum()
		{
			return ViewColumn.FillField(displayName: "WO #", displayFieldName: "WorkOrderNumber", dbFieldName: "WorkOrderNumber",
					width: 120, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.None, dataType: typeof( CommonLibrary.Scheduling.WorkOrder ) );
		}

		/// <summary>
		/// Shown as Item Group but reads a column named Name, at the ItemMaster level.
		/// TablePartSeq.POVendor also reads a column called Name, so dbFieldName alone does not
		/// identify the field.
		/// </summary>
		public static ViewField ItemGroup()
		{
			return ViewColumn.FillField(displayName: "Item Group", displayFieldName: "ItemGroup", dbFieldName: "Name",
					width: 80, level: ViewFieldType.ItemMaster, dbTable: ViewFieldDBTable.None, dataType: typeof( String ) );
		}
	}
}
