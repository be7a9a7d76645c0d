using System;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the
	/// database table, PartSpecialOrderStatus.
	/// </summary>
	//**************************************************************
	public static class TablePartSpecialOrderStatus
	{
		/// <summary>
		/// The only column of this table. Its value comes from the SpecialOrder field and is
		/// grouped at PartSequence level.
		/// </summary>
		public static ViewField SpecialOrderStatus()
		{
			return ViewColumn.FillField(displayName: "Special Order Status", displayFieldName: "SpecialOrderStatus", dbFieldName: "SpecialOrder",
					width: 80, level: ViewFieldType.PartSequence, dbTable: ViewFieldDBTable.PartSpecialOrderStatus, dataType: typeof( String ) );
		}
	}
}
