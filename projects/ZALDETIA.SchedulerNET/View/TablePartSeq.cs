/*
 * Supplies PartSequence column definitions, each a single ViewColumn.FillField call at the
 * PartSequence level and mostly 100 wide. Every member except POCreationDate names PartSequence as
 * its dbTable. POCreationDate reads DateRequested from PurchasedPartsGroups while keeping the
 * PartSequence level. The two backflush fields pass an empty dbFieldName, unlike the rest.
 */
using System;
using TormeVex.Scheduling;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the database
	/// table, PartSequence.
	/// </summary>
	//**************************************************************
	public static class TablePartSeq
	{
		public static ViewField AccountCode()
		{
			return ViewColumn.FillField(displayName: "Account Code", displayFieldName: "AccCode", dbFieldName: "AccCode",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

  	/// <summary>
  	/// ActualReceivedDate and LastReceivedDate are typed DateTime, whereas POExpectedDate and
  	/// POCreationDate are typed String.
  	/// </summary>
  	public static ViewField ActualReceivedDate()
		{
			return ViewColumn.FillField(displayName: "Actual Received Date", displayFieldName: "ActualReceivedDate", dbFieldName: "ActualReceivedDate",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( DateTime ) );
		}

  	public static ViewField LastReceivedDate()
		{
			return ViewColumn.FillField(displayName: "Last Received Date", displayFieldName: "LastReceivedDate", dbFieldName: "LastReceivedDate",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( DateTime ) );
		}

		/// <summary>
		/// Part Seq # reads SequenceNumber and is the only Int32 field in this class.
		/// </summary>
		public static ViewField PartSeqNum()
		{
			return ViewColumn.FillField(displayName: "Part Seq #", displayFieldName: "PartSequenceNumber", dbFieldName: "SequenceNumber",
					width: 80, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( Int32 ) );
		}

		/// <summary>
		/// Named as a date but typed String, as POCreationDate is.
		/// </summary>
		public static ViewField POExpectedDate()
		{
			return ViewColumn.FillField(displayName: "PO Expected Date", displayFieldName: "POExpectedDate", dbFieldName: "POExpectedDate",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		public static ViewField PONum()
		{
			return ViewColumn.FillField(displayName: "PO #(s)", displayFieldName: "PONumbers", dbFieldName: "PONumbers",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		/// <summary>
		/// Rack and Slot are narrower, at 50 wide, with display field names RackNumber and
		/// SlotNumber over the columns Rack and Slot.
		/// </summary>
		public static ViewField RackNumber()
		{
			return ViewColumn.FillField(displayName: "Rack", displayFieldName: "RackNumber", dbFieldName: "Rack",
					width: 50, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		/// <summary>
		/// Shown as Purchase Status, read from the Status column, and typed
		/// PurchasedPartStatusEnum.
		/// </summary>
		public static ViewField PurchaseStatus()
		{
			return ViewColumn.FillField(displayName: "Purchase Status", displayFieldName: "PurchaseStatus", dbFieldName: "Status",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( PurchasedPartStatusEnum ) );
		}

		public static ViewField SlotNumber()
		{
			return ViewColumn.FillField(displayName: "Slot", displayFieldName: "SlotNumber", dbFieldName: "Slot",
					width: 50, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		/// <summary>
		/// The only member here whose dbTable is PurchasedPartsGroups rather than PartSequence. It
		/// keeps the PartSequence level, reads DateRequested and is typed String.
		/// </summary>
		public static ViewField POCreationDate()
		{
			return ViewColumn.FillField(displayName: "PO Creation Date", displayFieldName: "POCreationDate", dbFieldName: "DateRequested",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PurchasedPartsGroups, dataType: typeof( String ) );
		}

		public static ViewField WarehouseLocation()
		{
			return ViewColumn.FillField(displayName: "Warehouse Location", displayFieldName: "WarehouseLocation", dbFieldName: "WarehouseLocation",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		/// <summary>
		/// PO Vendor reads a column called Name, the same column name that TableNone.ItemGroup
		/// uses. Their dbTable and displayFieldName are what set them apart.
		/// </summary>
		public static ViewField POVendor()
		{
			return ViewColumn.FillField(displayName: "PO Vendor", displayFieldName: "POVendor", dbFieldName: "Name",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		public static ViewField Location()
		{
			return ViewColumn.FillField(displayName: "Location", displayFieldName: "Location", dbFieldName: "Location",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

		public static ViewField SubLocation()
		{
			return ViewColumn.FillField(displayName: "Sub Location", displayFieldName: "SubLocation", dbFieldName: "SubLocation",
					width: 100, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSequence, dataType: typeof( String ) );
		}

    /// <summary>
    /// Passes string.Empty as dbFieldName, so this field gives no database column name.
    /// BackflushWarehouseSubLocation does the same.
    /// </summary>
    public static ViewField BackflushWarehouseLocation()
    {
      return ViewColumn.FillField
      (
        displayName: "Backflush Warehouse Location",
        displayFieldName: "BackflushWarehouseLocation",
        dbFieldName: string.Empty,
        width: 100,
        level: ViewFieldType.PartSequence,
        dbTable: ViewFieldDBTable.PartSequence,
        dataType: typeof( String )
      );
    }

    public static ViewField BackflushWarehouseSubLocation()
    {
      return ViewColumn.FillField
      (
        displayName: "Backflush Warehouse Sub Location",
        displayFieldName: "BackflushWarehouseSubLocation",
        dbFieldName: string.Empty,
        width: 100,
        level: ViewFieldType.PartSequence,
        dbTable: ViewFieldDBTable.PartSequence,
        dataType: typeof( String )
      );
    }
	}
}
