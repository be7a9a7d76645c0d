/*
 * Supplies Quotes-table column definitions, each a single ViewColumn.FillField call. Note is the
 * one method that builds names from its arguments, and it reads from QuoteNotes instead. Levels
 * range over IDs, InternalRequisition, LineItem, Quote and WorkOrder, and several methods expose
 * the QuoteNumber column under different levels and display field names. Several quote-number
 * fields pass SortByQuoteNumber as dataType rather than String.
 */
using System;
using TormeVex.Quotation;
using ZALDETIA.Controls.GroupGrid;


namespace ZALDETIA.View
{
	//**************************************************************
	/// <summary>
	/// Defines the available <see cref="ViewField"/> objects from the database
	/// table, Quotes.
	/// </summary>
	//**************************************************************
	public static class TableQuotes
	{
		public static ViewField QuoteID()
		{
			return ViewColumn.FillField(displayName: "Quote ID", displayFieldName: "QuoteID", dbFieldName: "QuoteID",
							width: 40, level: ViewFieldType.IDs, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// The Q prefix in displayFieldName (QTruckingMethodID) keeps it apart from the LineItems
		/// field over a TruckingMethodID column.
		/// </summary>
		public static ViewField TruckingMethodID()
		{
			return ViewColumn.FillField(displayName: "Trucking Method ID (Q)", displayFieldName: "QTruckingMethodID", dbFieldName: "TruckingMethodID",
							width: 40, level: ViewFieldType.IDs, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Reads QuoteNumber at the InternalRequisition level as displayFieldName SalesOrder.
		/// Number() reads the same column at the Quote level as SalesOrderNumber.
		/// </summary>
		public static ViewField SONum_InternalReq()
		{
			return ViewColumn.FillField(displayName: "S0 #", displayFieldName: "SalesOrder", dbFieldName: "QuoteNumber",
							width: 80, level: ViewFieldType.InternalRequisition, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField OrderDate()
		{
			return ViewColumn.FillField(displayName: "Order Date", displayFieldName: "OrderDate", dbFieldName: "OrderDate",
							width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( DateTime ) );
		}

		/// <summary>
		/// Quoted By is the UserId column.
		/// </summary>
		public static ViewField QuotedBy()
		{
			return ViewColumn.FillField(displayName: "Quoted By", displayFieldName: "QuotedBy", dbFieldName: "UserId",
							width: 100, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Has the same display name, displayFieldName, column and SortByQuoteNumber type as
		/// QuoteNum_Int and QuoteNum_String. The only difference is the LineItem level instead of
		/// Quote.
		/// </summary>
		public static ViewField QuoteNum()
		{
			return ViewColumn.FillField(displayName: "Quote #", displayFieldName: "QuoteNumber", dbFieldName: "QuoteNumber",
							width: 80, level: ViewFieldType.LineItem, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( SortByQuoteNumber ) );
		}

		/// <summary>
		/// Grouped at the IDs level but 100 wide, wider than the other ID fields here.
		/// </summary>
		public static ViewField ClientID()
		{
			return ViewColumn.FillField(displayName: "ClientID", displayFieldName: "ClientID", dbFieldName: "ClientID",
							width: 100, level: ViewFieldType.IDs, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField IntegrationStatus()
		{
			return ViewColumn.FillField(displayName: "Integration Status", displayFieldName: "QIntegrationStatus", dbFieldName: "IntegrationStatus",
							width: 60, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField CustomerPONum()
		{
			return ViewColumn.FillField(displayName: "Customer PO#", displayFieldName: "QPONumber", dbFieldName: "PONumber",
							width: 100, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField DealerPONum()
		{
			return ViewColumn.FillField(displayName: "Dealer PO#", displayFieldName: "QDealerPONumber", dbFieldName: "DealerPONumber",
							width: 100, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Display name QuoteHeaderXML over the QuoteHeader column, typed String.
		/// </summary>
		public static ViewField QuoteHeader()
		{
			return ViewColumn.FillField(displayName: "QuoteHeaderXML", displayFieldName: "QuoteHeader", dbFieldName: "QuoteHeader",
							width: 120, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Requested Date reads DateRequestedSmall and is typed DateTime.
		/// </summary>
		public static ViewField RequestedDate()
		{
			return ViewColumn.FillField(displayName: "Requested Date", displayFieldName: "RequestedDate", dbFieldName: "DateRequestedSmall",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( DateTime ) );
		}

		public static ViewField FirstOrderDate()
		{
			return ViewColumn.FillField(displayName: "First Order Date", displayFieldName: "FirstOrderDate", dbFieldName: "FirstOrderDate",
							width: 100, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( DateTime ) );
		}

		public static ViewField FOB()
		{
			return ViewColumn.FillField(displayName: "FOB", displayFieldName: "FOB", dbFieldName: "FOB",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField ShippingBranch()
		{
			return ViewColumn.FillField(displayName: "Shipping Branch", displayFieldName: "ShippingBranch", dbFieldName: "ShippingBranchID",
							width: 100, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Shipping Lot reads the Lot column.
		/// </summary>
		public static ViewField ShippingLot()
		{
			return ViewColumn.FillField(displayName: "Shipping Lot", displayFieldName: "ShippingLot", dbFieldName: "Lot",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// Quote Type reads ChildType and is typed ChildQuoteTypes.
		/// </summary>
		public static ViewField QuoteType()
		{
			return ViewColumn.FillField(displayName: "Quote Type", displayFieldName: "QuoteType", dbFieldName: "ChildType",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( ChildQuoteTypes ) );
		}

		/// <summary>
		/// Mirrors TableLineItems.Note, but with a quote suffix and the QuoteNotes table. For
		/// example, FieldNumber 2 with DisplayName Terms gives "Terms - quote", QuoteNote2 and
		/// note2. Column note2 has the same form as the line-item one, so dbTable is what separates
		/// them. FieldNumber is not range-checked.
		/// </summary>
		public static ViewField Note( int FieldNumber, string DisplayName )
		{
			return ViewColumn.FillField(displayName: DisplayName + " - quote", displayFieldName: "QuoteNote" + FieldNumber, dbFieldName: "note" + FieldNumber,
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.QuoteNotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// From here to Rush the fields sit at the WorkOrder level, except QuoteNum_Int and
		/// QuoteNum_String.
		/// </summary>
		public static ViewField PayTerms()
		{
			return ViewColumn.FillField(displayName: "Pay Terms", displayFieldName: "PayTermsCode", dbFieldName: "PayTermsCode",
							width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		public static ViewField ProjectName()
		{
			return ViewColumn.FillField(displayName: "Project Name", displayFieldName: "ProjectName", dbFieldName: "ProjectName",
							width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// The displayFieldName is the bare ShipDate, matching the column.
		/// </summary>
		public static ViewField QPlanShipDate()
		{
			return ViewColumn.FillField(displayName: "Quotes Plan Ship Date", displayFieldName: "ShipDate", dbFieldName: "ShipDate",
							width: 80, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( DateTime ) );
		}

		public static ViewField QuoteName()
		{
			return ViewColumn.FillField(displayName: "Quote Name", displayFieldName: "QuoteName", dbFieldName: "QuoteName",
							width: 60, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}

		/// <summary>
		/// QuoteNum_Int and QuoteNum_String pass identical arguments, including SortByQuoteNumber
		/// as dataType. Nothing in their arguments distinguishes one from the other.
		/// </summary>
		public static ViewField QuoteNum_Int()
		{
			return ViewColumn.FillField(displayName: "Quote #", displayFieldName: "QuoteNumber", dbFieldName: "QuoteNumber",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( SortByQuoteNumber ) );
		}

		public static ViewField QuoteNum_String()
		{
			return ViewColumn.FillField(displayName: "Quote #", displayFieldName: "QuoteNumber", dbFieldName: "QuoteNumber",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( SortByQuoteNumber ) );
		}

		/// <summary>
		/// Reads Reorder as Boolean, with displayFieldName QuoteReordered.
		/// TableLineItemMaster.LIReorder also reads a Reorder column, but as String.
		/// </summary>
		public static ViewField Reordered()
		{
			return ViewColumn.FillField(displayName: "Quote Reordered", displayFieldName: "QuoteReordered", dbFieldName: "Reorder",
							width: 40, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( Boolean ) );
		}

		/// <summary>
		/// The displayFieldName QRush keeps this apart from TableNone.Rush, whose display field is
		/// Rush.
		/// </summary>
		public static ViewField Rush()
		{
			return ViewColumn.FillField(displayName: "Rush", displayFieldName: "QRush", dbFieldName: "Rush",
							width: 70, level: ViewFieldType.WorkOrder, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( Boolean ) );
		}

		/// <summary>
		/// Shown as SO #, over QuoteNumber as String at the Quote level, with displayFieldName
		/// SalesOrderNumber.
		/// </summary>
		public static ViewField Number()
		{
			return ViewColumn.FillField(displayName: "SO #", displayFieldName: "SalesOrderNumber", dbFieldName: "QuoteNumber",
							width: 80, level: ViewFieldType.Quote, dbTable: ViewFieldDBTable.Quotes, dataType: typeof( String ) );
		}
	}
}
