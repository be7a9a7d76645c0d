/*
 * Supplies column definitions for the LineItemMaster table. Each static method makes one
 * ViewColumn.FillField call with fixed arguments and returns the resulting ViewField, and no state
 * is shared between methods. The level argument groups a field (LineItem or WorkOrder here)
 * separately from dbTable, which is LineItemMaster for every member.
 */
using System;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the
	/// database table, LineItemMaster.
	/// </summary>
	//**************************************************************
	public static class TableLineItemMaster
	{
		public static ViewField Number()
		{
			return ViewColumn.FillField( displayName: "LIM #", displayFieldName: "LineItemMasterNumber", dbFieldName: "LineNumber",
					width: 50, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( Int32 ) );
		}

		/// <summary>
		/// Only the display name comes from the caller, and the rest is fixed. Calls with different
		/// names therefore still map to the same ReturnLIM column under the same display field
		/// name, LIMReturnLIM.
		/// </summary>
		public static ViewField Return( string DisplayName )
		{
			return ViewColumn.FillField(displayName: DisplayName, displayFieldName: "LIMReturnLIM", dbFieldName: "ReturnLIM",
					width: 50, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( Boolean ) );
		}

		public static ViewField LineItemMasterSKUNumber()
		{
			return ViewColumn.FillField(displayName: "SKU Number (LIM)", displayFieldName: "LIMSKUNumber", dbFieldName: "ClientSKUID",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( String ) );
		}

		/// <summary>
		/// Reads the same ClientSKUID column as LineItemMasterSKUNumber. Only displayFieldName
		/// (LIMSKUDescription versus LIMSKUNumber) and the display name tell the two fields apart.
		/// </summary>
		public static ViewField LineItemMasterSKUDescription()
		{
			return ViewColumn.FillField(displayName: "SKU Description (LIM)", displayFieldName: "LIMSKUDescription", dbFieldName: "ClientSKUID",
					width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( String ) );
		}

		/// <summary>
		/// Filed under the WorkOrder level although its table is LineItemMaster. The LIM suffix on
		/// displayFieldName keeps it distinct from the LineItems field that reads a column with the
		/// same name, UnitDrawingComp.
		/// </summary>
		public static ViewField DrawingComp()
		{
			return ViewColumn.FillField(displayName: "LineItemMasterImageComp", displayFieldName: "UnitDrawingCompLIM", dbFieldName: "UnitDrawingComp",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( String ) );
		}

		public static ViewField Drawing()
		{
			return ViewColumn.FillField(displayName: "LineItemMasterImage", displayFieldName: "UnitDrawingLIM", dbFieldName: "UnitDrawing",
					width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.LineItemMaster, dataType: typeof( String ) );
		}

    /// <summary>
    /// Typed as String and 40 wide over the Reorder column. TableQuotes.Reordered also reads a
    /// column named Reorder, but it is typed Boolean and uses displayFieldName QuoteReordered.
    /// </summary>
    public static ViewField LIMReorder()
    {
      return ViewColumn.FillField
      (
        displayName: "Line Reordered",
        displayFieldName: "LineReordered",
        dbFieldName: "Reorder",
        width: 40,
        level: ViewFieldType.WorkOrder,
        dbTable: ViewFieldDBTable.LineItemMaster,
        dataType: typeof( String )
      );
    }

    public static ViewField PKVersion()
    {
      return ViewColumn.FillField
      (
        displayName: "PK Version",
        displayFieldName: "PKVersion",
        dbFieldName: "PKVersion",
        width: 80,
        level: ViewFieldType.WorkOrder,
        dbTable: ViewFieldDBTable.LineItemMaster,
        dataType: typeof( int )
      );
    }
	}
}
