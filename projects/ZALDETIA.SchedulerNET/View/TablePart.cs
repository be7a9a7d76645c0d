/*
 * Supplies the Parts-table column definitions, each a single ViewColumn.FillField call at the Part
 * level and 100 wide. Their display names differ from the columns they read: Code, PartValue and
 * Description.
 */
using System;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the database
	/// table, Parts.
	/// </summary>
	//**************************************************************
	public static class TablePart
	{
		public static ViewField PartNum()
		{
			return ViewColumn.FillField(displayName: "Part #", displayFieldName: "PartNumber", dbFieldName: "Code",
					width: 100, level: ViewFieldType.Part, dbTable: ViewFieldDBTable.Part, dataType: typeof( String ) );
		}

		/// <summary>
		/// Part Qty reads PartValue and is typed String rather than a numeric type.
		/// </summary>
		public static ViewField PartQty()
		{
			return ViewColumn.FillField(displayName: "Part Qty", displayFieldName: "PartQuantity", dbFieldName: "PartValue",
					width: 100, level: ViewFieldType.Part, dbTable: ViewFieldDBTable.Part, dataType: typeof( String ) );
		}

		public static ViewField PartDescription()
		{
			return ViewColumn.FillField(displayName: "Part Desc", displayFieldName: "PartDescription", dbFieldName: "Description",
					width: 100, level: ViewFieldType.Part, dbTable: ViewFieldDBTable.Part, dataType: typeof( String ) );
		}
	}
}
