/*
 * Builds pieces of SQL Server query text for configurable data views. Each method takes a view
 * field and the column expressions the caller already has in scope, such as a work order, assembly
 * or window ID. It returns a selection expression, extra LEFT JOIN or OUTER APPLY clauses, or a
 * whole correlated subquery as a string. The FieldInBase... methods and ViewTableAllowedInContext
 * decide whether a field or table can be read directly from one of the four base views, and
 * GetSystemViewField maps column enum values to their table and allowed contexts. Most of the
 * scheduler and assembly-instruction builders pick one of two shapes from ViewOptimizationMethod:
 * a LEFT JOIN over a ROW_NUMBER-ranked derived table, or a correlated OUTER APPLY with TOP 1. Both
 * shapes give at most one row per outer row, and derived-table names include field.Alias so
 * several fields can add joins to one query; the class keeps no state beyond constants and a
 * static operator table.
 */
using System;
using System.Data;
using System.ComponentModel;
using System.Data.SqlClient;

namespace ZALDETIA.View
{
	/// <summary>
	/// Helper functions used for working with views and related DataSets.
	/// </summary>
	public static class ViewHelper
	{

		/// <summary>
		/// Name of the Base Purchasing view, which is also the name of the table
		/// used in the DataSet
		/// </summary>
		public const string BASE_PURCHASING_VIEW_NAME = "v_BasePurchasingView";

		/// <summary>
		/// Name of the Base Work Order view, which is also the name of the table
		/// used in the DataSet
		/// </summary>
		public const string BASE_WORKORDER_VIEW_NAME = "v_BaseWorkOrderView";

		/// <summary>
		/// Name of the Base Assembly view, which is also the name of the table
		/// used in the DataSet
		/// </summary>
		public const string BASE_ASSEMBLY_VIEW_NAME = "v_BaseAssemblyView";

		/// <summary>
		/// Name of the Base Shipping view, which is also the name of the table
		/// used in the DataSet
		/// </summary>
		public const string BASE_SHIPPING_VIEW_NAME = "v_BaseShippingView";

        public const string LINEITEM_NOTES_ALIAS = "LineItem_Notes";

        public const string QUOTE_NOTES_ALIAS = "Quote_Notes";

        /// <summary>
        /// Marker used by the flat window and wrap joins when a field names no assembly. It becomes
        /// part of the quoted derived-table alias and is also the literal compared with the flat
        /// table's AssemblyName column. The code uses the whole string only as a literal and never
        /// splits or parses it.
        /// </summary>
        public const string ANY_ASSEMBLY_KEYWORD = "!$#ANY_ASSEMBLY!$#";

		public const string LINEITEM_TABLE_ALIAS = "LI";

		public const string LINEITEMMASTER_TABLE_ALIAS = "LIM";

		/// <summary>
		/// Prefix for the first derived table (or OUTER APPLY result) of a scheduler field;
		/// field.Alias is appended to it. The prefixes below name the second or only table. Because
		/// each field gets its own alias, two scheduler fields in one view produce differently
		/// named joins, and one field's two joins never share a name.
		/// </summary>
		private const string c_ATMS_AssemblyMatchTable = "ATMS_AssemblyMatch";

		private const string c_ATMS_WindowMatchTable = "ATMS_WindowMatch";

		/// <summary>
		/// Prefix that the OUTER APPLY builder uses for every Unrelated* scheduler field and that
		/// both builders use for UnrelatedScheduleStatus. In those cases only one table is joined,
		/// and the selection reads it directly without a RowNumber test.
		/// </summary>
		private const string c_ATMS_WorkOrderMatchTable = "ATMS_WorkOrderMatch";

		private const string c_ATMS_ParentsAndChildrenTable = "ATMS_ParentsAndChildren";

		/// <summary>
		/// Prefix for the fallback join used when a field is limited to directly related
		/// assemblies, in place of the window match.
		/// </summary>
		private const string c_ATMS_DirectlyRelatedTable = "ATMS_DirectlyRelated";


		/// <summary>
		/// Reports whether a field is a column of the base purchasing view, and through
		/// dbColumnName gives the name to read it by. Matching is two-level: first on
		/// field.DBTable, then on the exact, case-sensitive BackendName. A case that only returns
		/// true keeps the field's own DBColumnName. A case that assigns BackendName first means the
		/// view exposes that column under its backend name. For example, a LineItems field with
		/// BackendName LILineNumber returns true with dbColumnName "LILineNumber". A null field
		/// throws when its first property is read.
		/// </summary>
		public static bool FieldInBasePurchasingView(ViewField field, out string dbColumnName)
		{
			// The out parameter is assigned before any test, as C# requires on every return path.
			// So on a false result the caller still receives the field's DBColumnName, not an
			// empty value.
			dbColumnName = field.DBColumnName;

			// Only the DBTable values with a case below can return true. Any other table leaves
			// the switch and reaches the final return false.
			switch(field.DBTable)
			{
				case ViewFieldDBTable.AssemblySequence:
					switch(field.BackendName)
					{
						case "InstanceNumber":
							return true;
					}
					break;
				// Within each table, a BackendName with no case breaks out of the inner switch and
				// then out of the outer switch to the final false. An unlisted name on a listed
				// table is therefore rejected the same way an unlisted table is.
				case ViewFieldDBTable.LineItems:
					switch(field.BackendName)
					{													  
						case "LILineNumber":
							dbColumnName = field.BackendName;
							return true;
						case "LIID":
						case "InvoicedQuantity":
						case "ProductCode":
							return true;
					}
					break;
				// LineItemMasterNumber is renamed to its backend name; PKVersion keeps
				// DBColumnName.
				case ViewFieldDBTable.LineItemMaster:
					switch(field.BackendName)
					{
						case "LineItemMasterNumber":
							dbColumnName = field.BackendName;
							return true;
						case "PKVersion":
							return true;
					}
					break;
				// Fields with no backing table (DBTable None) are accepted only for Rush and
				// Rework, and dbColumnName stays as the field's DBColumnName.
				case ViewFieldDBTable.None:
					switch(field.BackendName)
					{
						case "Rush":
						case "Rework":
							return true;
					}
					break;
				// Both Part groups assign BackendName, so PartNumber, PartDescription and
				// PartQuantity are read under their backend names in this view.
				case ViewFieldDBTable.Part:
                    switch(field.BackendName)
					{
						case "PartNumber":
							dbColumnName = field.BackendName;
							return true;
						case "PartDescription":
						case "PartQuantity":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				// PurchaseStatus and PartSequenceNumber are renamed to their backend names. No
				// other PartSequence field is in this view.
				case ViewFieldDBTable.PartSequence:
					switch(field.BackendName)
					{
						case "PurchaseStatus":
						case "PartSequenceNumber":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				// Only QuoteReordered is renamed here; the other Quotes names that are accepted
				// keep DBColumnName.
				case ViewFieldDBTable.Quotes:
					switch(field.BackendName)
					{
						case "QuoteReordered":
							dbColumnName = field.BackendName;
							return true;
						case "QuoteID":
						case "QuoteNumber":
						case "FirstOrderDate":
						case "OrderDate":
							return true;
						case "SalesOrderNumber":
						case "SalesOrder":
							return true;
						case "QuotedBy":
							return true;
						case "ClientID":
							return true;
					}
					break;
				// The WorkOrders names split into two groups. The first five are renamed to
				// BackendName. PlanShipDate, WorkOrderNumber, WOManufacturingStatus and WOID are
				// accepted under DBColumnName.
				case ViewFieldDBTable.WorkOrders:
					switch(field.BackendName)
					{
						case "WOCompletedDate":
						case "WOConfirmed":
						case "WorkOrderQuantity":
						case "WOShippingMethodID":
						case "WOShippingZoneID":
							dbColumnName = field.BackendName;
							return true;
						case "PlanShipDate":
						case "WorkOrderNumber":
						case "WOManufacturingStatus":
							return true;
						case "WOID":
							return true;
					}
					break;
			}

			// Reached for every table or name not listed above. dbColumnName still holds
			// field.DBColumnName.
			return false;
		}


		/// <summary>
		/// Same check as FieldInBasePurchasingView, for the base work order view. It accepts only
		/// LineItems, LineItemMaster, Quotes and WorkOrders fields. Compared with the purchasing
		/// view, it adds Category and ConfiguratorType on LineItems, WOStartByDate, Invoiced and
		/// WOIndex on WorkOrders, and the Quotes names are all kept under DBColumnName. A Part or
		/// AssemblySequence field returns false here even though the purchasing view accepts some.
		/// </summary>
		public static bool FieldInBaseWorkOrdersView(ViewField field, out string dbColumnName)
		{
			dbColumnName = field.DBColumnName;

			// dbColumnName was set above, so every false result also carries DBColumnName.
			switch(field.DBTable)
			{
				case ViewFieldDBTable.LineItems:
					switch(field.BackendName)
					{													  
						case "LILineNumber":
							dbColumnName = field.BackendName;
							return true;
						case "LIID":
						case "InvoicedQuantity":
						case "ProductCode":
						case "Category":
						case "ConfiguratorType":
							return true;
					}
					break;
				case ViewFieldDBTable.LineItemMaster:
					switch(field.BackendName)
					{
						case "LineItemMasterNumber":
							dbColumnName = field.BackendName;
							return true;
						case "PKVersion":
							return true;
					}
					break;
				case ViewFieldDBTable.Quotes:
					switch(field.BackendName)
					{
						case "QuoteID":
						case "QuoteNumber":
						case "SalesOrder":
						case "SalesOrderNumber":
						case "QuotedBy":
						case "ClientID":
							return true;
					}
					break;
				case ViewFieldDBTable.WorkOrders:
					switch(field.BackendName)
					{
						case "WOCompletedDate":
						case "WOConfirmed":
						case "WorkOrderQuantity":
						case "WOShippingMethodID":
						case "WOShippingZoneID":
							dbColumnName = field.BackendName;
							return true;
						// WOStartByDate is renamed to its backend name like the five WorkOrders
						// names before it. It is accepted by this view only.
						case "WOStartByDate":
							dbColumnName = field.BackendName;
							return true;
						case "PlanShipDate":
						case "WOManufacturingStatus":
						case "WOID":
						case "WorkOrderNumber":
						case "Invoiced":
						case "WOIndex":
							return true;
					}
					break;
			}

			return false;
		}


		/// <summary>
		/// Same check for the base assembly view. It is the only one of the four that accepts
		/// Assembly, Clients and Current fields. It also maps the backend name DateCompleted to the
		/// fixed column WOCompletedDate rather than to DBColumnName or BackendName.
		/// </summary>
		public static bool FieldInBaseAssemblyView(ViewField field, out string dbColumnName)
		{
			dbColumnName = field.DBColumnName;

			switch(field.DBTable)
			{
				// Bin, Cart and InstanceNumber are accepted under DBColumnName. The purchasing
				// view accepts only InstanceNumber from this table.
				case ViewFieldDBTable.AssemblySequence:
					switch(field.BackendName)
					{
						case "Bin":
						case "Cart":
						case "InstanceNumber":
							return true;
					}
					break;
				// All three Assembly names are read under their backend names.
				case ViewFieldDBTable.Assembly:
					switch(field.BackendName)
					{
						case "AssemblyName":
						case "AssemblyDescription":
						case "AssemblyQuantity":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				case ViewFieldDBTable.LineItems:
					switch(field.BackendName)
					{
						case "LILineNumber":
						case "LIWorkOrderNumber":
							dbColumnName = field.BackendName;
							return true;
						case "Series":
						case "LIID":
							return true;
					}
					break;
				case ViewFieldDBTable.LineItemMaster:
					switch(field.BackendName)
					{
						case "LineItemMasterNumber":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				case ViewFieldDBTable.WorkOrders:
					switch(field.BackendName)
					{
						case "WOCompletedDate":
						case "WOConfirmed":
						case "WOLoadDate":
						case "WOShippingMethodID":
						case "WOShippingZoneID":
							dbColumnName = field.BackendName;
							return true;
						// This case uses a fixed name. A WorkOrders field with BackendName
						// DateCompleted returns true with dbColumnName "WOCompletedDate", whatever
						// its DBColumnName was. The shipping view has the same mapping.
						case "DateCompleted":
							dbColumnName = "WOCompletedDate";
							return true;
						case "PlanShipDate":
						case "WOIndex":
						case "WOID":
						case "ShipDate":
						case "ActualDateCompleted":
						case "WorkOrderNumber":
						case "WOManufacturingStatus":
							return true;
					}
					break;
				case ViewFieldDBTable.Quotes:
					switch(field.BackendName)									  
					{
						case "QuoteID":
						case "QuoteNumber":
						case "SalesOrder":
						case "SalesOrderNumber":
						case "QuotedBy":
						case "ClientID":
							return true;
					}
					break;
				// Clients fields are accepted in this view and in the shipping view; the shipping
				// view also accepts BillName.
				case ViewFieldDBTable.Clients:
					switch(field.BackendName)									  
					{
						case "ClientName":
						case "IntegrationID":
							return true;
					}
					break;
				// Current-table fields StartShift and StartDate are accepted only by this view.
				case ViewFieldDBTable.Current:
					switch(field.BackendName)									  
					{
						case "StartShift":
						case "StartDate":
							return true;
					}
					break;
			}

			return false;
		}

		/// <summary>
		/// Same check for the base shipping view. It is the one with the most renames to fixed
		/// names: LIWindowCount reads WindowCount, LILocation reads WOLocation and DateCompleted
		/// reads WOCompletedDate. It accepts None-table fields only for TotalWindowCount, which is
		/// read under its backend name.
		/// </summary>
		public static bool FieldInBaseShippingView(ViewField field, out string dbColumnName)
		{
			dbColumnName = field.DBColumnName;

			switch(field.DBTable)
			{
				case ViewFieldDBTable.LineItems:
					switch(field.BackendName)
					{
						case "LILineNumber":
						case "LILIQuantity":
						case "LIManufacturingStatus":
						case "LIWorkOrderNumber":
							dbColumnName = field.BackendName;
							return true;
						// Example: a LineItems field with BackendName LIWindowCount returns true
						// with dbColumnName "WindowCount", however DBColumnName was set.
						case "LIWindowCount":
							dbColumnName = "WindowCount";
							return true;
						// LILocation is answered from the work order location column, so the name
						// handed back is WOLocation.
						case "LILocation":
							dbColumnName = "WOLocation";
							return true;
						case "ConfiguratorType":
						case "TrackingNumber":
						case "SplitFlag":
						case "Weight":
						case "LIID":
							return true;
					}
					break;
				case ViewFieldDBTable.LineItemMaster:
					switch(field.BackendName)
					{
						// Both LineItemMaster groups assign BackendName, so LineReordered,
						// LIMReturnLIM and LineItemMasterNumber are all read by their backend
						// names.
						case "LineReordered":
							dbColumnName = field.BackendName;
							return true;
						case "LIMReturnLIM":
						case "LineItemMasterNumber":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				// TotalWindowCount is the only table-less field this view accepts.
				case ViewFieldDBTable.None:
					switch(field.BackendName)
					{
						case "TotalWindowCount":
							dbColumnName = field.BackendName;
							return true;
					}
					break;
				case ViewFieldDBTable.WorkOrders:
					switch(field.BackendName)
					{
						case "WOCompletedDate":
						case "WOConfirmed":
						case "WOLoadDate":
						case "WOLocation":
						case "WorkOrderQuantity":
						case "WOShippingMethodID":
						case "WOShippingZoneID":
							dbColumnName = field.BackendName;
							return true;
						// Same fixed mapping as in the assembly view: DateCompleted is read from
						// WOCompletedDate.
						case "DateCompleted":
							dbColumnName = "WOCompletedDate";
							return true;
						case "PlanShipDate":
						case "WOIndex":
						case "WOID":
						case "ShipDate":
						case "WorkOrderNumber":
						case "WOManufacturingStatus":
						case "PackagingID":
						case "WOWindowCount":
						case "HasSplitAssembly":
						case "Invoiced":
							return true;
					}
					break;
				case ViewFieldDBTable.Quotes:
					switch(field.BackendName)
					{
						case "QuoteID":
						case "QuoteNumber":
						case "SalesOrder":
						case "SalesOrderNumber":
						case "ClientID":
							return true;
					}
					break;
				case ViewFieldDBTable.Clients:
					switch(field.BackendName)
					{
						case "ClientName":
						case "BillName":
						case "IntegrationID":
							return true;
					}
					break;
			}

			return false;
		}

		/// <summary>
		/// Builds the selection and joins for a field that reads one column of
		/// WorkOrdersToMasterSchedules for a given schedule. The row is joined by work order ID
		/// plus field.ScheduleID, and for batch numbers a second join to Batches is added. For
		/// example, alias F1, ScheduleID 7, type Status and workOrderIDField WO.WorkOrderID give
		/// the selection "WTMS_F1.Status" and the join "LEFT JOIN WorkOrdersToMasterSchedules
		/// WTMS_F1 WITH (NOLOCK) ON WTMS_F1.WorkOrderID = WO.WorkOrderID AND
		/// WTMS_F1.MasterScheduleID = 7". Because it is a LEFT JOIN, work orders without a schedule
		/// row show NULL.
		/// </summary>
		public static ViewFieldProcessingResults ProcessWorkOrdersToMasterSchedulesField(ViewField field, string workOrderIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			// A field of any other table gets the results object exactly as constructed. This
			// method adds no join and sets no selection name for it.
			if(field.DBTable != ViewFieldDBTable.AssemblyToMasterSchedule) 
			{
				return results;
			}
			// Success is set here and then set again at the end: true for the six handled
			// SchedulerFieldType values and false for any other.
			results.Success = true;



			bool isExpectedType = true;
			string alias = field.Alias;
			// Both aliases include the field alias. That lets two fields read different schedules
			// or columns in one query without the join names clashing.
			string tableAlias = "WTMS_" + alias;
			string tableAlias2 = "WTMS_Batches_" + alias;
			string selectionFieldName = string.Empty;
			bool needNamesProcessing = false;
			
			// Each handled type selects a single column of the joined row. Every type except
			// BatchNumber reads the first alias.
			switch(field.SchedulerFieldType)
			{
				case SchedulerFieldType.Status:
					selectionFieldName = tableAlias + ".Status";
					break;
				case SchedulerFieldType.StartDate:
					selectionFieldName = tableAlias + ".StartDate";
					break;
				case SchedulerFieldType.PaperWorkDate:
					selectionFieldName = tableAlias + ".PaperWorkDate";
					break;
				case SchedulerFieldType.MachineDate:
					selectionFieldName = tableAlias + ".MachineDate";
					break;
				case SchedulerFieldType.LabelDate:
					selectionFieldName = tableAlias + ".LabelDate";
					break;
				// A batch number is not stored on the schedule row, so it is read as Batches.Name
				// through the row's BatchID. needNamesProcessing flags that the second join is
				// required.
				case SchedulerFieldType.BatchNumber:
					selectionFieldName = tableAlias2 + ".Name";
					needNamesProcessing = true;
					break;
				// Any other type leaves isExpectedType false, so no join is added and Success ends
				// up false.
				default:
					isExpectedType = false;
					break;
			}

			if(isExpectedType == true)
			{
				// ScheduleID is written into the text as plain digits by ToString, and
				// workOrderIDField is inserted as given. The caller must therefore pass a column
				// expression that is valid at the point where the join is appended.
				string joinClause = " LEFT JOIN WorkOrdersToMasterSchedules " + tableAlias
									+ " WITH (NOLOCK) "
									+ " ON " + tableAlias + ".WorkOrderID = " + workOrderIDField
									+ " AND " + tableAlias + ".MasterScheduleID = " + field.ScheduleID.ToString()
									+ " ";
				
				// The Batches join is appended to the same string after the schedule join, because
				// its ON clause refers to the schedule alias. Putting it first, or in a separate
				// list entry that could be placed elsewhere, would reference an alias not yet in
				// scope.
				if(needNamesProcessing == true)
				{
					joinClause += " LEFT JOIN Batches " + tableAlias2
									+ " WITH (NOLOCK)"
									+ " ON " + tableAlias + ".BatchID = " + tableAlias2 + ".BatchID ";
				}
			
				// Both joins go in as one list entry, which keeps them adjacent and in order.
				results.AdditionalJoins.Add(joinClause);

				results.SelectionFieldName = selectionFieldName;
				results.Success = true;
			}
			else
			{
				results.Success = false;
			}

			return results;
		}

		/// <summary>
		/// Processes the fields for the AssemblyToMasterSchedule database table. Creates a left join
		/// (or an outer apply for small result sets) for each one and returns a combination of the
		/// expression needed in the select statement (to retrieve the data), the join expression in a
		/// list, along with a value indicating whether or not the processing was successful.
		/// </summary>
		/// <param name="field">The ViewField to process.</param>
		/// <returns>Whether or not the processing was successful, along with the new select command
		/// expression and the new join to add</returns>
		public static ViewFieldProcessingResults ProcessAssemblyToMasterScheduleField(ViewField field, 
			string workOrderIDField, string assemblyIDField, string assemblyInstanceIDField, 
            string sourceWindow, ViewOptimizationMethod optimizationMethod)
		{
			// SmallResultSet gets the correlated OUTER APPLY form, which runs per outer row; every
			// other optimization method gets the LEFT JOIN form over ranked derived tables. The
			// private builders take assemblyInstanceIDField before assemblyIDField, the reverse of
			// this method's parameter order, and both calls pass them in the builders' order.
			if(optimizationMethod == ViewOptimizationMethod.SmallResultSet)
			{
				return ProcessAssemblyToMasterScheduleFieldAsOuterApply(field, workOrderIDField, 
					assemblyInstanceIDField, assemblyIDField, sourceWindow);
			}
			else
			{
				return ProcessAssemblyToMasterScheduleFieldAsLeftJoin(field, workOrderIDField, 
					assemblyInstanceIDField, assemblyIDField, sourceWindow);
			}
		}


		/// <summary>
		/// Alternative form that adds no joins and puts all the work in a scalar function. The
		/// selection becomes a call to dbo.GetAssemblyToMasterScheduleValue with the instance ID,
		/// the schedule ID, the integer value of SchedulerFieldType, the work order ID and three
		/// NULLs. Because the enum is passed as its integer, reordering or renumbering
		/// SchedulerFieldType members changes what the function receives.
		/// </summary>
		private static ViewFieldProcessingResults ProcessAssemblyToMasterScheduleFieldAsUDF(ViewField field, 
			string workOrderIDField, string assemblyInstanceIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			// As in the other scheduler builders, a field of another table returns the results
			// object untouched.
			if(field.DBTable != ViewFieldDBTable.AssemblyToMasterSchedule) 
			{
				return results;
			}

			results.Success = true;

			// Example: instance column AI.ID, schedule 7, a type whose integer is 2 and work order
			// WO.ID give "dbo.GetAssemblyToMasterScheduleValue(AI.ID,'7',2,WO.ID,NULL,NULL,NULL)".
			// The schedule ID is written as a quoted string, the type as an unquoted number.
			results.SelectionFieldName = "dbo.GetAssemblyToMasterScheduleValue(" 
				+ assemblyInstanceIDField 
				+ ",'" + field.ScheduleID.ToString() + "'"
				+ "," + ((int)field.SchedulerFieldType).ToString()
				+ "," + workOrderIDField
				+ ",NULL,NULL,NULL)";

			return results;
		}


		/// <summary>
		/// LEFT JOIN form for AssemblyToMasterSchedule fields. Most types add two joins. The first
		/// looks for schedule rows of the same assembly on the same work order. The second is a
		/// fallback that matches either the same window or, when DirectlyRelatedAssembliesOnly is
		/// set, the parent or child assemblies. The selection takes the first join's value when it
		/// matched and otherwise the fallback's. Unrelated* types add a single join keyed only by
		/// work order, and Bin and Cart key their first join by assembly instance.
		/// </summary>
		private static ViewFieldProcessingResults ProcessAssemblyToMasterScheduleFieldAsLeftJoin(ViewField field, 
			string workOrderIDField, string assemblyInstanceIDField, string assemblyIDField,
			string sourceWindow)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			// A field of another table returns the results object as constructed, with Success not
			// set here.
			if(field.DBTable != ViewFieldDBTable.AssemblyToMasterSchedule) 
			{
				return results;
			}

			results.Success = true;

			// Every join alias below is a fixed prefix plus this alias, so the CASE expressions
			// can name the same tables that the join strings create.
			string alias = field.Alias;
			string resultsTable = string.Empty;

            string resultsTableAndColumn;
            string partitionSort;
            string resultsTable2;

			// Each case sets the column to rank and its sort. Status sorts ascending so the lowest
			// status wins. The dates, batch order, batch name, bin and cart sort descending so the
			// highest value wins. The join helpers keep only the row ranked 1, so the sort decides
			// which schedule row supplies the value when several match.
			switch(field.SchedulerFieldType)
			{
				case SchedulerFieldType.Status:
                    // For the first and window joins the column keeps its RelatedAMS qualifier,
                    // because those derived tables select straight from the inner aliases.
                    resultsTableAndColumn = "RelatedAMS.Status";
					partitionSort = resultsTableAndColumn + " ASC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    // The first join is ranked per assembly and work order, so it finds the
                    // schedule row of this exact assembly.
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));
                    
                    // Fallback choice: the window join covers every assembly in the same window on
                    // the work order, while the directly-related join covers only the immediate
                    // parent and children of this assembly.
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        // The directly-related helper sorts on a derived table that exposes the
                        // column under its bare name. It therefore gets "Status ASC" rather than
                        // the qualified partitionSort.
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Status ASC", workOrderIDField, assemblyIDField, false));
                    }

                    // Each join keeps only rows with RowNumber = 1, so the first table's RowNumber
                    // is 1 when it matched and NULL when the LEFT JOIN found nothing. The CASE
                    // therefore falls back to the second table only when this assembly has no
                    // schedule row, not when its row holds a NULL value. The Status, BatchOrder,
                    // BatchNumber, Bin and Cart cases all use this same selection shape.
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Status ELSE " + resultsTable2 + ".Status END";
					break;
				// StartDate has the same two-join shape with a descending sort, so the latest
				// start date wins within each match.
				case SchedulerFieldType.StartDate:
                    resultsTableAndColumn = "RelatedAMS.StartDate";
                    partitionSort = resultsTableAndColumn + " DESC";
					
                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "StartDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					// The chosen date is turned into text with CONVERT style 101, which SQL Server
					// writes as mm/dd/yyyy. The view column is therefore a string, not a date. The
					// PaperWorkDate, MachineDate and LabelDate cases format the same way.
					results.SelectionFieldName = "Convert(varchar, CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".StartDate ELSE " + resultsTable2 + ".StartDate END, 101)";
					break;
                // Unrelated* types ignore the assembly and window. They take the top-ranked
                // schedule row of any non-rejected instance on the work order, through one join
                // and no CASE.
                case SchedulerFieldType.UnrelatedStartDate:
                    resultsTableAndColumn = "RelatedAMS.StartDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    // Only the work order join is added, so for these types the sourceWindow,
                    // assemblyIDField and assemblyInstanceIDField arguments are not used.
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, false));

					// With a single table there is nothing to fall back to, so its column is read
					// directly.
					results.SelectionFieldName = "Convert(varchar, " + resultsTable + ".StartDate, 101)";
					break;
                case SchedulerFieldType.PaperWorkDate:
                    resultsTableAndColumn = "RelatedAMS.PaperworkDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, 
                            "PaperworkDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".PaperworkDate ELSE " + resultsTable2 + ".PaperworkDate END, 101)";
					break;
                case SchedulerFieldType.UnrelatedPaperWorkDate:
                    resultsTableAndColumn = "RelatedAMS.PaperworkDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

					results.SelectionFieldName = "Convert(varchar, " + resultsTable + ".PaperworkDate, 101)";
					break;
				case SchedulerFieldType.MachineDate:
                    resultsTableAndColumn = "RelatedAMS.MachineDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, 
                            "MachineDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".MachineDate ELSE " + resultsTable2 + ".MachineDate END, 101)";
					break;
				case SchedulerFieldType.UnrelatedMachineDate:
                    resultsTableAndColumn = "RelatedAMS.MachineDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

					results.SelectionFieldName = "Convert(varchar, " + resultsTable + ".MachineDate, 101)";
					break;
				case SchedulerFieldType.UnrelatedLabelDate:
                    resultsTableAndColumn = "RelatedAMS.LabelDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, false));

					results.SelectionFieldName = "Convert(varchar, " + resultsTable + ".LabelDate, 101)";
					break;
				case SchedulerFieldType.LabelDate:
                    resultsTableAndColumn = "RelatedAMS.LabelDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, 
                            "LabelDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".LabelDate ELSE " + resultsTable2 + ".LabelDate END, 101)";
					break;
                case SchedulerFieldType.UnrelatedBatchOrder:
                    resultsTableAndColumn = "RelatedAMS.BatchOrder";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = resultsTable + ".BatchOrder";

                    break;
                // BatchOrder uses the same two-join shape; its value is selected without date
                // formatting.
                case SchedulerFieldType.BatchOrder:
                    resultsTableAndColumn = "RelatedAMS.BatchOrder";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));
                    
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "BatchOrder DESC", 
                            workOrderIDField, assemblyIDField, false));
                    }
                    
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".BatchOrder ELSE " + resultsTable2 + ".BatchOrder END";

                    break;
                case SchedulerFieldType.UnrelatedBatchnumber:
                    resultsTableAndColumn = "RelatedBatches.Name";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, true));

                    results.SelectionFieldName = resultsTable + ".Name";

                    break;
				// Batch names are read from Batches, so the helpers are called with includeBatches
				// true. That adds an inner join to Batches, and schedule rows without a matching
				// BatchID drop out before ranking.
				case SchedulerFieldType.BatchNumber:
                    resultsTableAndColumn = "RelatedBatches.Name";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    // The first join ranks by RelatedBatches.Name DESC, and the selection below
                    // reads the Name column that the derived table exposes.
                    results.AdditionalJoins.Add(LeftJoinOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, true));
                    
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, true));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Name DESC", 
                            workOrderIDField, assemblyIDField, true));
                    }

					// The CASE reads .Name because the derived tables expose RelatedBatches.Name
					// under that bare column name.
					results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Name ELSE " + resultsTable2 + ".Name END";

					break;

                case SchedulerFieldType.UnrelatedScheduleStatus:
                    resultsTableAndColumn = "RelatedAMS.Status";
                    partitionSort = resultsTableAndColumn + " DESC";

                    // UnrelatedScheduleStatus is the one Unrelated* case here that uses the
                    // WorkOrderMatch prefix; the other Unrelated* cases in this method use the
                    // AssemblyMatch prefix with their single join.
                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;          
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = resultsTable + ".Status";
                    break; 

                // Bin and Cart are columns of the assembly instance row, not the schedule row,
                // which is why the column is qualified with RelatedAI.
                case SchedulerFieldType.UnrelatedBin:
                    resultsTableAndColumn = "RelatedAI.Bin";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn,  
                        partitionSort, workOrderIDField, false));
                    results.SelectionFieldName = resultsTable + ".Bin";
 
                    break;
                // For Bin and Cart the first lookup is by assembly instance, not by assembly and
                // work order. The value therefore comes from the exact instance being shown when
                // that instance is on the schedule.
                case SchedulerFieldType.Bin:
                    resultsTableAndColumn = "RelatedAI.Bin";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    // The instance join does not take workOrderIDField; the instance ID already
                    // fixes the work order.
                    results.AdditionalJoins.Add(LeftJoinOnInstanceForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, assemblyInstanceIDField));
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Bin DESC", workOrderIDField, assemblyIDField, false));
                    }
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Bin ELSE " + resultsTable2 + ".Bin END";
 
                    break;
                case SchedulerFieldType.UnrelatedCart:
                    resultsTableAndColumn = "RelatedAI.cart";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn,  
                        partitionSort, workOrderIDField, false));
                    results.SelectionFieldName = resultsTable + ".cart";
 
                    break;
                case SchedulerFieldType.Cart:
                    resultsTableAndColumn = "RelatedAI.Cart";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(LeftJoinOnInstanceForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, assemblyInstanceIDField));
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(LeftJoinOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Cart DESC", workOrderIDField, assemblyIDField, false));
                    }
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Cart ELSE " + resultsTable2 + ".Cart END";

                    break;

				// An unhandled SchedulerFieldType adds no joins and reports failure.
				default:
					results.Success = false;
					break;
			}

			return results;
		}

        /// <summary>
        /// Returns a LEFT JOIN to a derived table. It holds every non-rejected instance on the
        /// given schedule, numbered within each (AssemblyID, WorkOrderID) pair by partitionSort.
        /// The ON clause keeps only number 1, so each outer row joins to at most one row and the
        /// view's row count is not multiplied. For example, three scheduled instances of assembly 5
        /// on work order 9, sorted by StartDate DESC, yield one joined row carrying the latest
        /// StartDate.
        /// </summary>
        private static string LeftJoinOnAssemblyForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, string assemblyIDField, bool includeBatches)
        {
            // includeBatches must be true whenever resultsTableAndColumn or partitionSort names
            // RelatedBatches. Otherwise the alias does not exist in the inner query and the
            // statement fails to compile. It is an inner join, so schedule rows without a batch
            // are excluded.
            string additionalJoins = " LEFT JOIN "
                                    + "(   SELECT	RelatedAssemblies.AssemblyID, RelatedAI.WorkOrderID, " + resultsTableAndColumn
                                    + " ,ROW_NUMBER() over(PARTITION BY RelatedAssemblies.AssemblyID, RelatedAI.WorkOrderID ORDER BY " 
                                    + partitionSort + ") RowNumber "
                                    + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                    + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                    + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                    + "INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) "
                                    + "   ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
                                    + (includeBatches == true? 
										" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
										+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                    + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                    + " AND (RelatedAI.Reject = 0)) AS " 
                                    + resultsTable + " ON " 
                                    + resultsTable + ".WorkOrderID = " + workOrderIDField + " "
                                    + " AND " + resultsTable + ".AssemblyID = " + assemblyIDField + " "
                                    + " AND " + resultsTable + ".RowNumber = 1 ";

            return additionalJoins;
        }

        /// <summary>
        /// Same ranked derived table, but partitioned by the assembly's WindowID and the work
        /// order. The outer row is joined through sourceWindow, so every assembly in one window on
        /// one work order sees the same top-ranked value. An outer row whose window is NULL never
        /// matches, because NULL = NULL is not true in SQL.
        /// </summary>
        private static string LeftJoinOnWindowForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, string sourceWindow, bool includeBatches)
        {
            // The derived table exposes WindowID and WorkOrderID for the ON clause, and RowNumber
            // for the RowNumber = 1 filter.
            string additionalJoins = " LEFT JOIN (   SELECT	RelatedAssemblies.WindowID, RelatedAI.WorkOrderID, " + resultsTableAndColumn
                                    + ",ROW_NUMBER() over(PARTITION BY RelatedAssemblies.WindowID, RelatedAI.WorkOrderID ORDER BY " 
                                    + partitionSort + ") RowNumber "
                                    + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                    + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                    + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                    + "INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) "
                                    + "   ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
                                    + (includeBatches == true? 
										" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
										+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                    + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                    + " AND (RelatedAI.Reject = 0)) AS " 
                                    + resultsTable + " ON " 
                                    + resultsTable + ".WorkOrderID = " + workOrderIDField + " "
                                    + " AND " + resultsTable + ".WindowID = " + sourceWindow + " "
                                    + " AND " + resultsTable + ".RowNumber = 1 ";

            return additionalJoins;
        }

        /// <summary>
        /// Ranked derived table keyed by AssemblyInstanceID alone, used for Bin and Cart. It does
        /// not join Assemblies, so resultsTableAndColumn and partitionSort may refer only to
        /// RelatedAMS or RelatedAI. It has no includeBatches option.
        /// </summary>
        private static string LeftJoinOnInstanceForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string assemblyInstanceIDField)
        {
            // Because it is partitioned by instance, the ROW_NUMBER only matters when one instance
            // has several rows on the same schedule.
            string additionalJoins = " LEFT JOIN "
                                    + "(   SELECT	RelatedAI.AssemblyInstanceID, " + resultsTableAndColumn
                                    + ",ROW_NUMBER() over(PARTITION BY RelatedAI.AssemblyInstanceID ORDER BY " 
                                    + partitionSort + ") RowNumber "
                                    + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                    + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                    + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                    + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                    + " AND (RelatedAI.Reject = 0)) AS " 
                                    + resultsTable + " ON " 
                                    + resultsTable + ".AssemblyInstanceID = " + assemblyInstanceIDField + " "
                                    + " AND " + resultsTable + ".RowNumber = 1 ";

            return additionalJoins;
        }

        /// <summary>
        /// Ranked derived table keyed by work order alone, used by the Unrelated* types. The value
        /// is the top-ranked one across every non-rejected instance of any assembly on that work
        /// order and schedule.
        /// </summary>
        private static string LeftJoinOnWorkOrderForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, bool includeBatches)
        {
            // Assemblies is not joined here, so partitionSort and the selected column must come
            // from RelatedAMS, RelatedAI or, with includeBatches, RelatedBatches.
            string additionalJoins = " LEFT JOIN " 
                                + "(   SELECT	RelatedAI.WorkOrderID, " + resultsTableAndColumn
                                + ",ROW_NUMBER() over(PARTITION BY RelatedAI.WorkOrderID ORDER BY " 
                                + partitionSort + ") RowNumber "
                                + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                + (includeBatches == true? 
									" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
									+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                + " AND (RelatedAI.Reject = 0)) AS " 
                                + resultsTable + " ON " 
                                + resultsTable + ".WorkOrderID = " + workOrderIDField + " "
                                + " AND " + resultsTable + ".RowNumber = 1 ";

            return additionalJoins;
        }

        /// <summary>
        /// Fallback join that links an assembly to the schedule rows of its immediate parent and
        /// its immediate children. The inner query unions two branches into
        /// ATMS_AllDirectlyRelated, each producing an AssemblyIDKey. The outer query numbers rows
        /// per key and work order, and the ON clause matches the key to assemblyIDField with
        /// RowNumber = 1. Grandparents and grandchildren are not reached. partitionColumnAndSort
        /// must be a bare column name with its direction, such as "StartDate DESC", because it is
        /// prefixed with ATMS_AllDirectlyRelated.
        /// </summary>
        private static string LeftJoinOnDirectlyRelatedAssembliesForATMS(string resultsTable, int scheduleID, 
            string resultsTableAndColumn, string partitionColumnAndSort, string workOrderIDField, string assemblyIDField,
            bool includeBatches)
        {
            // In the first branch the scheduled assembly is the parent and the key is each child's
            // AssemblyID, so a child row finds its parent's value. In the second branch the
            // scheduled assembly is the child and the key is its ParentAssemblyID, so a parent row
            // finds its children's values. The second branch skips top-level assemblies, which
            // have no parent. UNION drops identical rows from the two branches before ranking.
            string tableJoin = "  LEFT JOIN ( SELECT *    "
                               +"               ,ROW_NUMBER() over(PARTITION BY ATMS_AllDirectlyRelated.AssemblyIDKey, ATMS_AllDirectlyRelated.WorkOrderID  ORDER BY ATMS_AllDirectlyRelated." + partitionColumnAndSort + ") RowNumber " 
                               +"             FROM("
                               +"                SELECT	RelatedChildAssemblies.AssemblyID AS AssemblyIDKey, RelatedAI.WorkOrderID, " + resultsTableAndColumn
                               +"                   FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                               +"                   INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                               +"                   INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
							   +"                   INNER JOIN Assemblies RelatedChildAssemblies WITH (NOLOCK) "
							   +"                   ON RelatedAssemblies.AssemblyID = RelatedChildAssemblies.ParentAssemblyID "
                               + (includeBatches == true? 
									" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
									+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
					           +"                   WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() + " AND (RelatedAI.Reject = 0)"
					           +"                   UNION"
                               +"                SELECT	RelatedChildAssemblies.ParentAssemblyID AS AssemblyIDKey, RelatedAI.WorkOrderID, " + resultsTableAndColumn
                               +"                   FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                               +"                   INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
							   +"                   INNER JOIN Assemblies RelatedChildAssemblies WITH (NOLOCK) "
							   +"                   ON RelatedAI.AssemblyID = RelatedChildAssemblies.AssemblyID "
                               + (includeBatches == true? 
									" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
									+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                               +"                   WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() + " AND (RelatedAI.Reject = 0) " 
					           +"                      AND RelatedChildAssemblies.ParentAssemblyID IS NOT NULL "
                               +"                   )AS ATMS_AllDirectlyRelated "
					           +"         ) AS " + resultsTable + " ON " 
                               + resultsTable + ".WorkOrderID = " + workOrderIDField + " "
                               + " AND " + resultsTable + ".AssemblyIDKey = " + assemblyIDField + " "
                               + " AND " + resultsTable + ".RowNumber = 1 ";


            return tableJoin;
        }

		/// <summary>
		/// Doubles single quotes so that a value can be placed inside a SQL string literal.
		/// </summary>
		private static string EscapeSqlString(string value)
		{
			return value == null ? null : value.Replace("'", "''");
		}

		/// <summary>
		/// "A, B" gives "A','B" for an IN list: each name is trimmed, as lists are typed with
		/// spaces after the commas.
		/// </summary>
		private static string EscapeSqlInList(string value)
		{
			// Callers only pass names they have checked with string.IsNullOrEmpty. A null would
			// come back from EscapeSqlString as null, and the Split call would then throw.
			return string.Join("','", Array.ConvertAll(EscapeSqlString(value).Split(','), s => s.Trim()));
		}

		#region Processing Fields that Come From Assembly Instructions

		/// <summary>
		/// Entry point for assembly-instruction fields. Two flags choose among three shapes. With
		/// useFlatTable and at most one assembly name, it joins a flattened instructions table and
		/// returns immediately. Otherwise SmallResultSet selects a correlated OUTER APPLY with TOP
		/// 1, and any other method selects a LEFT JOIN to a ranked derived table. In each shape
		/// field.PullFrom picks the current, parent or grandparent assembly, the current window or
		/// the current wrap. An unhandled PullFrom leaves Success false and adds no join.
		/// </summary>
		public static ViewFieldProcessingResults ProcessAssemblyInstructionField(ViewField field,
			string assemblyIDField, string parentAssemblyIDField, string windowIDField, string workOrderIDField, 
			ViewOptimizationMethod optimizationMethod, bool useFlatTable)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			// The flat tables hold one row per assembly, window or work order and one column per
			// instruction. They can only filter on a single AssemblyName value, so a
			// comma-separated list falls through to the non-flat builders below.
			if(useFlatTable)
			{
				// If Assembly might hold more than one instance(say it's '1 , 2' etc.)
				if(!(string.IsNullOrEmpty(field.AssemblyName)) && field.AssemblyName.IndexOf(",") >= 0)
				{
					// then have to do manual, won't be using flat table
					// DO NOTHING HERE
				}
				else
				{
					// On the flat path the parent and grandparent builders receive
					// parentAssemblyIDField and join the flat table one level up from it. On the
					// non-flat path the same PullFrom values receive assemblyIDField, and the SQL
					// walks up from the current assembly itself.
					switch(field.PullFrom)
					{
						case ViewPullFrom.CurrentAssembly:
							results = LeftJoinFlatAssemblyInstructionsForCurrentAssembly(field, assemblyIDField);
							break;
						case ViewPullFrom.ParentAssembly:
							results = LeftJoinFlatAssemblyInstructionsForParentAssembly(field, parentAssemblyIDField);
							break;
						case ViewPullFrom.GrandParentAssembly:
							results = LeftJoinFlatAssemblyInstructionsForGrandParentAssembly(field, parentAssemblyIDField);
							break;
						// CurrentWindow is given windowIDField on every path. CurrentWrap is given
						// workOrderIDField on every path.
						case ViewPullFrom.CurrentWindow:
							results = LeftJoinFlatAssemblyInstructionsForCurrentWindow(field, windowIDField);
							break;
						case ViewPullFrom.CurrentWrap:
							results = LeftJoinFlatAssemblyInstructionsForCurrentWrap(field, workOrderIDField);
							break;
						default:
							results.Success = false;
							break;
					}

					// Returning here keeps a flat-table result from being replaced by the non-flat
					// dispatch below.
					return results;
				}
			}

			// Reached when useFlatTable is false, or when AssemblyName holds a comma-separated
			// list.
			if(optimizationMethod == ViewOptimizationMethod.SmallResultSet)
			{
				switch(field.PullFrom)
				{
					case ViewPullFrom.CurrentAssembly:
						results = OuterApplyAssemblyInstructionsForCurrentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.ParentAssembly:
						results = OuterApplyAssemblyInstructionsForParentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.GrandParentAssembly:
						results = OuterApplyAssemblyInstructionsForGrandParentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.CurrentWindow:
						results = OuterApplyAssemblyInstructionsForCurrentWindow(field, windowIDField);
						break;
					case ViewPullFrom.CurrentWrap:
						results = OuterApplyAssemblyInstructionsForCurrentWrap(field, workOrderIDField, false);
						break;
					default:
						results.Success = false;
						break;
				}
			}
			else
			{
				// LEFT JOIN builders: each computes a derived table over all matching rows and
				// keeps RowNumber = 1 per key.
				switch(field.PullFrom)
				{
					case ViewPullFrom.CurrentAssembly:
						results = LeftJoinAssemblyInstructionsForCurrentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.ParentAssembly:
						results = LeftJoinAssemblyInstructionsForParentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.GrandParentAssembly:
						results = LeftJoinAssemblyInstructionsForGrandParentAssembly(field, assemblyIDField);
						break;
					case ViewPullFrom.CurrentWindow:
						results = LeftJoinAssemblyInstructionsForCurrentWindow(field, windowIDField);
						break;
					case ViewPullFrom.CurrentWrap:
						results = LeftJoinAssemblyInstructionsForCurrentWrap(field, workOrderIDField);
						break;
					default:
						results.Success = false;
						break;
				}
			}

			return results;
		}

		/// <summary>
		/// Reads one named instruction of the current assembly. The derived table holds every
		/// AssemblyInstructions row with that name, numbered per AssemblyID. The join keeps number
		/// 1 for the outer assembly, so an assembly with several same-named instructions still adds
		/// one row. An assembly without one gives NULL.
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForCurrentAssembly(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			// The alias includes field.Alias, so two instruction fields in one view get separate
			// derived tables.
			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		

			// The ROW_NUMBER orders by AssemblyID, the same column it partitions by. All rows in a
			// partition tie, so which same-named instruction gets number 1 is left to the server.
			// BackendName is embedded as a quoted literal after EscapeSqlString doubles its single
			// quotes.
			results.AdditionalJoins.Add("LEFT JOIN\r\n" +
                "                    (   SELECT AI.AssemblyID, AI.InstructionValue\r\n" +
                "                                ,ROW_NUMBER() over(PARTITION BY AI.AssemblyID ORDER BY AI.AssemblyID) RowNumber\r\n" +
                "                        FROM dbo.AssemblyInstructions AI WITH (NOLOCK) WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " 
				+ resultsTable + " ON " + resultsTable + ".AssemblyID = " + assemblyIDField
				+ " AND " + resultsTable + ".RowNumber = 1");

			return results;
		}

		/// <summary>
		/// Flat-table read for the current assembly. The instruction is a column named "AI_" plus
		/// BackendName, and AssemblyInstructionsFlat is joined on AssemblyID.
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinFlatAssemblyInstructionsForCurrentAssembly(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			// The alias is fixed rather than built from field.Alias. Every current-assembly flat
			// field therefore adds the same join text and reads a different column through it.
			string resultsTable = "AIF";
			// The column name is wrapped in double quotes, with embedded double quotes doubled. A
			// BackendName of Width gives AIF."AI_Width".
			results.SelectionFieldName = resultsTable + ".\"AI_" + field.BackendName.Replace("\"", "\"\"") + "\"";		
            
		    // The join is keyed on assemblyIDField alone, so it assumes at most one flat row per
		    // assembly.
		    results.AdditionalJoins.Add("LEFT JOIN AssemblyInstructionsFlat AIF WITH (NOLOCK) ON AIF.AssemblyID = " + assemblyIDField);

			return results;
		}

		/// <summary>
		/// Flat-table read one level up: the flat row is joined on the parent assembly ID the
		/// caller already has, under the fixed alias AIF_Parent.
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinFlatAssemblyInstructionsForParentAssembly(
			ViewField field, string parentAssemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AIF_Parent";
			results.SelectionFieldName = resultsTable + ".\"AI_" + field.BackendName.Replace("\"", "\"\"") + "\"";		
            
			results.AdditionalJoins.Add("LEFT JOIN AssemblyInstructionsFlat AIF_Parent WITH (NOLOCK) ON AIF_Parent.AssemblyID = " + parentAssemblyIDField);

			return results;
		}

		/// <summary>
		/// Flat-table read two levels up. It receives the parent ID and reaches the grandparent
		/// through the parent's own ParentAssemblyID.
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinFlatAssemblyInstructionsForGrandParentAssembly(
			ViewField field, string parentAssemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AIF_GrandParent";
			results.SelectionFieldName = resultsTable + ".\"AI_" + field.BackendName.Replace("\"", "\"\"") + "\"";		
            
			// The Assemblies join under alias A_Parent must come before the flat join, because the
			// flat join's ON clause uses A_Parent.ParentAssemblyID. If the parent is missing or
			// has no parent, both LEFT JOINs yield NULL and the field shows NULL.
			results.AdditionalJoins.Add("LEFT JOIN Assemblies A_Parent WITH (NOLOCK) ON A_Parent.AssemblyID = " + parentAssemblyIDField);
			results.AdditionalJoins.Add("LEFT JOIN AssemblyInstructionsFlat AIF_GrandParent WITH (NOLOCK) ON AIF_GrandParent.AssemblyID = A_Parent.ParentAssemblyID");

			return results;
		}

		/// <summary>
		/// Flat-table read for all assemblies of a window. The flat window table is filtered by
		/// WindowID and by AssemblyName. A field with no assembly name filters on the
		/// ANY_ASSEMBLY_KEYWORD rows; otherwise it filters on the trimmed name.
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinFlatAssemblyInstructionsForCurrentWindow(
			ViewField field, string windowIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			// The alias carries the assembly name or the keyword, in double quotes. Fields asking
			// for the same assembly name share one alias, and fields for different names get
			// separate joins.
			string resultsTable = "\"AIF_Window_";
			if(string.IsNullOrEmpty(field.AssemblyName))
			{
				resultsTable += ViewHelper.ANY_ASSEMBLY_KEYWORD + "\"";
			}
			else
			{
				resultsTable += field.AssemblyName.Trim().Replace("\"", "\"\"") + "\"";
			}

			results.SelectionFieldName = resultsTable + ".\"AI_" + field.BackendName.Replace("\"", "\"\"") + "\"";		
            
			string newJoin = "LEFT JOIN AssemblyInstructionsFlatWindow " + resultsTable 
								+ " WITH (NOLOCK) ON " + resultsTable + ".WindowID = " + windowIDField;

			// The same choice is repeated for the filter, so the alias and the AssemblyName
			// literal always refer to the same name.
			if(string.IsNullOrEmpty(field.AssemblyName))
			{
                newJoin += " AND " + resultsTable + ".AssemblyName = '" + ViewHelper.ANY_ASSEMBLY_KEYWORD + "'";
			}
			else
			{
				newJoin += " AND " + resultsTable + ".AssemblyName = '" + EscapeSqlString(field.AssemblyName.Trim()) + "'";
			}

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// Same as the window version, but keyed by work order on AssemblyInstructionsFlatWrap,
		/// with aliases starting "AIF_Wrap_".
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinFlatAssemblyInstructionsForCurrentWrap(ViewField field, 
			string workOrderIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "\"AIF_Wrap_";

			if(string.IsNullOrEmpty(field.AssemblyName))
			{
				resultsTable += ViewHelper.ANY_ASSEMBLY_KEYWORD + "\"";
			}
			else
			{
				resultsTable += field.AssemblyName.Replace("\"", "\"\"") + "\"";
			}

			results.SelectionFieldName = resultsTable + ".\"AI_" + field.BackendName.Replace("\"", "\"\"") + "\"";		
			
			string newJoin = "LEFT JOIN AssemblyInstructionsFlatWrap " + resultsTable 
								+ " WITH (NOLOCK) ON " + resultsTable + ".WorkOrderID = " + workOrderIDField;

			// An empty assembly name filters on the keyword, otherwise on the trimmed name with
			// single quotes doubled.
			if(string.IsNullOrEmpty(field.AssemblyName))
			{
				newJoin += " AND " + resultsTable + ".AssemblyName = '" + ViewHelper.ANY_ASSEMBLY_KEYWORD + "'";
			}
			else
			{
				newJoin += " AND " + resultsTable + ".AssemblyName = '" + EscapeSqlString(field.AssemblyName.Trim()) + "'";
			}

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the current-assembly instruction read. The subquery runs once per
		/// outer row, filtered by the outer assembly ID and the instruction name, and TOP 1 keeps
		/// one value. When no instruction exists the applied columns are NULL and the outer row is
		/// kept.
		/// </summary>
		public static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForCurrentAssembly(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// The subquery has no ORDER BY, so when an assembly has several instructions with this
			// name, which one TOP 1 returns is left to the server.
			results.AdditionalJoins.Add("OUTER APPLY\r\n" +
                "                    (   SELECT TOP 1 InstructionValue\r\n" +
                "                        FROM dbo.AssemblyInstructions AI WITH (NOLOCK) WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "' AND AI.AssemblyID = " + assemblyIDField + ") AS " 
				+ resultsTable);

			return results;
		}

		/// <summary>
		/// Reads a named instruction of the parent assembly. Each Assemblies row is joined to the
		/// instructions whose AssemblyID equals its ParentAssemblyID, and the result is keyed by
		/// the child's AssemblyID. The outer row can then be joined on its own assembly ID, and the
		/// lowest InstructionID wins when several share the name.
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForParentAssembly(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// Top-level assemblies have no parent, so the inner join yields nothing for them and
			// the LEFT JOIN leaves the field NULL.
			results.AdditionalJoins.Add("LEFT JOIN\r\n" +
                "                    (   SELECT Asm.AssemblyID, AI.InstructionValue\r\n" +
                "                                ,ROW_NUMBER() over(PARTITION BY Asm.AssemblyID ORDER BY AI.InstructionID) RowNumber\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.ParentAssemblyID = AI.AssemblyID WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " 
				+ resultsTable + " ON " + resultsTable + ".AssemblyID = " + assemblyIDField
				+ " AND " + resultsTable + ".RowNumber = 1");

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the parent read. The same child-to-parent join is filtered to the
		/// outer assembly and the instruction name, with TOP 1 and no ORDER BY.
		/// </summary>
		public static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForParentAssembly(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			results.AdditionalJoins.Add("OUTER APPLY\r\n" +
                "                    (   SELECT TOP 1 AI.InstructionValue\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.ParentAssemblyID = AI.AssemblyID WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "' AND Asm.AssemblyID = " + assemblyIDField + ") AS "
				+ resultsTable);

			return results;
		}

		/// <summary>
		/// Reads a named instruction two levels up. Asm is the outer assembly, ParentAsm is its
		/// parent, and the instructions belong to ParentAsm's parent. Rows are keyed by
		/// Asm.AssemblyID with the lowest InstructionID first, and assemblies fewer than two levels
		/// deep get NULL.
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForGrandParentAssembly(
			ViewField field, string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// Both inner joins must succeed, so a missing parent or grandparent removes the row
			// from the derived table rather than producing a partial one.
			results.AdditionalJoins.Add("LEFT JOIN\r\n" +
                "                    (   SELECT Asm.AssemblyID, AI.InstructionValue\r\n" +
                "                                ,ROW_NUMBER() over(PARTITION BY Asm.AssemblyID ORDER BY AI.InstructionID) RowNumber\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.Assemblies ParentAsm WITH (NOLOCK) ON Asm.ParentAssemblyID = ParentAsm.AssemblyID\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON ParentAsm.ParentAssemblyID = AI.AssemblyID WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " 
				+ resultsTable + " ON " + resultsTable + ".AssemblyID = " + assemblyIDField
				+ " AND " + resultsTable + ".RowNumber = 1");

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the grandparent read, correlated on the outer assembly ID, with TOP
		/// 1 and no ORDER BY.
		/// </summary>
		public static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForGrandParentAssembly(
			ViewField field, string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			results.AdditionalJoins.Add("OUTER APPLY\r\n" +
                "                    (   SELECT TOP 1 AI.InstructionValue\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.Assemblies ParentAsm WITH (NOLOCK) ON Asm.ParentAssemblyID = ParentAsm.AssemblyID\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON ParentAsm.ParentAssemblyID = AI.AssemblyID WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "' AND Asm.AssemblyID = " + assemblyIDField + ") AS "
				+ resultsTable);

			return results;
		}

		/// <summary>
		/// Reads a named instruction from any assembly in a window. The second argument is compared
		/// with the derived table's WindowID, and ProcessAssemblyInstructionField passes
		/// windowIDField here. Rows are numbered per window in InstructionValue order, so the
		/// alphabetically smallest non-empty value wins. For example, values "B" and "A" in one
		/// window give "A".
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForCurrentWindow(ViewField field, 
			string assemblyIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// Null and empty values are excluded before ranking, so an empty instruction on one
			// assembly cannot hide a real value on another assembly in the window.
			string newJoin = "LEFT JOIN\r\n" +
                "                    (   SELECT Asm.WindowID, AI.InstructionValue\r\n" +
                "                                ,ROW_NUMBER() over(PARTITION BY Asm.WindowID ORDER BY AI.InstructionValue) RowNumber\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.AssemblyID = AI.AssemblyID\r\n" +
                "                        WHERE (AI.InstructionValue IS NOT NULL AND AI.InstructionValue <> '')";

			// A name containing a comma becomes an IN list: "Top, Side" filters on Asm.Name IN
			// ('Top','Side'). The test is IndexOf > 0, so a comma at the very first position does
			// not count and the whole name is matched as one literal.
			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			// The name filter is added last, closing the WHERE clause and the derived table before
			// the alias and the ON clause.
			newJoin += " AND  AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " + resultsTable + " ON " 
				+ resultsTable + ".WindowID = " + assemblyIDField
				+ " AND " + resultsTable + ".RowNumber = 1";

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the window read. It is correlated on Asm.WindowID and filtered to
		/// non-empty values, the optional assembly names and the instruction name. TOP 1 has no
		/// ORDER BY here, so with several candidates it need not return the alphabetically smallest
		/// value that the LEFT JOIN form picks.
		/// </summary>
		public static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForCurrentWindow(
			ViewField field, string windowIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// If windowIDField is NULL for an outer row, WindowID = NULL is never true, and the
			// applied value is NULL.
			string newJoin = "OUTER APPLY\r\n" +
                "                    (   SELECT TOP 1 AI.InstructionValue\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.AssemblyID = AI.AssemblyID\r\n" +
                "                        WHERE (AI.InstructionValue IS NOT NULL AND AI.InstructionValue <> '')\r\n" +
                "                        AND Asm.WindowID = " + windowIDField;

			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			newJoin += " AND  AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " + resultsTable;

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// The LEFT JOIN wrap read delegates with window assemblies excluded and wrapping
		/// assemblies included. That restricts it to assemblies whose WindowID is NULL.
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForCurrentWrap(ViewField field, 
			string workOrderIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = ViewHelper.LeftJoinAssemblyInstructions(
				field, workOrderIDField, false, true);

			return results;
		}

		/// <summary>
		/// Reads a named instruction from assemblies that have an instance on the outer work order.
		/// Rows are numbered per work order with the lowest InstructionID first. The two flags
		/// decide which assemblies count. includeWindowAssemblies false adds WindowID IS NULL, and
		/// includeWrappingAssemblies false adds WindowID IS NOT NULL. Both true applies no window
		/// filter, and both false adds both conditions, which no row satisfies.
		/// </summary>
		public static ViewFieldProcessingResults LeftJoinAssemblyInstructions(
			ViewField field, string workOrderIDField, bool includeWindowAssemblies, bool includeWrappingAssemblies)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			string newJoin = "LEFT JOIN\r\n" +
				"                    (\r\n" +
				"                            SELECT INST.WorkOrderID, AI.InstructionValue\r\n" +
				"                                    ,ROW_NUMBER() over(PARTITION BY INST.WorkOrderID ORDER BY AI.InstructionID) RowNumber\r\n" +
				"                            FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
				"                            INNER JOIN dbo.AssemblyInstances INST WITH (NOLOCK) ON INST.AssemblyID = Asm.AssemblyID\r\n" +
				"                            INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON AI.AssemblyID = Asm.AssemblyID\r\n" +
				"                            WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "'";
			// The flags are checked separately, so each one only adds its own condition.
			if(!includeWindowAssemblies)
			{
				newJoin += " AND Asm.WindowID IS NULL ";
			}
			// This condition is the counterpart of the one above and keeps only assemblies that
			// belong to a window.
			if(!includeWrappingAssemblies)
			{
				newJoin += " AND Asm.WindowID IS NOT NULL ";
			}

			// A single name is trimmed before quoting, and a list is split and trimmed by
			// EscapeSqlInList.
			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName.Trim()) + "'";
				}
			}

			// The derived table is joined on the work order. RowNumber = 1 keeps one row per work
			// order even when several instances or assemblies carry the instruction.
			newJoin += ") AS " + resultsTable + " ON " 
				+ resultsTable + ".WorkOrderID = " + workOrderIDField
				+ " AND " + resultsTable + ".RowNumber = 1";

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the wrap read. The subquery is correlated on INST.WorkOrderID and
		/// takes TOP 1 without ORDER BY. ProcessAssemblyInstructionField calls it with
		/// includeAssembliesWithWindows false, which matches the WindowID IS NULL filter of the
		/// LEFT JOIN form.
		/// </summary>
		public static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForCurrentWrap(
			ViewField field, string workOrderIDField, bool includeAssembliesWithWindows)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			string newJoin = "OUTER APPLY\r\n" +
                "                    (       SELECT TOP 1 AI.InstructionValue\r\n" +
				"                            FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
				"                            INNER JOIN dbo.AssemblyInstances INST WITH (NOLOCK) ON INST.AssemblyID = Asm.AssemblyID\r\n" +
				"                            INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON AI.AssemblyID = Asm.AssemblyID\r\n" +
				"                            WHERE AI.NAME = '" + EscapeSqlString(field.BackendName) + "'";
			// When the flag is true no window filter is added, so window and wrapping assemblies
			// both count.
			if(!includeAssembliesWithWindows)
			{
				newJoin += " AND Asm.WindowID IS NULL ";
			}
			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName.Trim()) + "'";
				}
			}

			// The work order condition is appended last, after the optional name filter, and
			// closes the applied subquery.
			newJoin += " AND INST.WorkOrderID = " + workOrderIDField
				+ ") AS " + resultsTable;

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// Reads a named instruction from any assembly instance on the outer work order, with no
		/// window filter. SmallResultSet uses OUTER APPLY, and every other method uses the ranked
		/// LEFT JOIN.
		/// </summary>
		public static ViewFieldProcessingResults ProcessAssemblyInstructionFieldForCurrentWorkOrder(
			ViewField field, string workOrderIDField, ViewOptimizationMethod optimizationMethod)
		{
			if(optimizationMethod == ViewOptimizationMethod.SmallResultSet)
			{
				return OuterApplyAssemblyInstructionsForCurrentWorkOrder(field, workOrderIDField);
			}
			else
			{
				return LeftJoinAssemblyInstructionsForCurrentWorkOrder(field, workOrderIDField);
			}
		}

		/// <summary>
		/// Derived table numbered per work order in InstructionValue order, so the alphabetically
		/// smallest non-empty value of any assembly on the work order wins. An assembly with
		/// several instances on the work order contributes its rows once per instance, and ranking
		/// still keeps one.
		/// </summary>
		private static ViewFieldProcessingResults LeftJoinAssemblyInstructionsForCurrentWorkOrder(ViewField field, 
			string workOrderIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			// Null and empty values are removed before ranking. Otherwise an empty string would
			// sort first and hide real values.
			string newJoin = "LEFT JOIN\r\n" +
                "                    (   SELECT AInstance.WorkOrderID, AI.InstructionValue\r\n" +
                "                                ,ROW_NUMBER() over(PARTITION BY AInstance.WorkOrderID ORDER BY AI.InstructionValue) RowNumber\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstances AInstance WITH (NOLOCK) ON Asm.AssemblyID = AInstance.AssemblyID\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.AssemblyID = AI.AssemblyID\r\n" +
                "                        WHERE (AI.InstructionValue IS NOT NULL AND AI.InstructionValue <> '')";

			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			newJoin += " AND  AI.NAME = '" + EscapeSqlString(field.BackendName) + "') AS " + resultsTable + " ON " 
				+ resultsTable + ".WorkOrderID = " + workOrderIDField
				+ " AND " + resultsTable + ".RowNumber = 1";

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		/// <summary>
		/// OUTER APPLY form of the work order read. Non-empty values only, correlated on
		/// AInstance.WorkOrderID, TOP 1 without ORDER BY.
		/// </summary>
		private static ViewFieldProcessingResults OuterApplyAssemblyInstructionsForCurrentWorkOrder(ViewField field, 
			string workOrderIDField)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = resultsTable + ".InstructionValue";		
            
			string newJoin = "OUTER APPLY\r\n" +
                "                    (   SELECT TOP 1 AI.InstructionValue\r\n" +
                "                        FROM dbo.Assemblies Asm WITH (NOLOCK)\r\n" +
                "                        INNER JOIN dbo.AssemblyInstances AInstance WITH (NOLOCK) ON Asm.AssemblyID = AInstance.AssemblyID\r\n" +
                "                        INNER JOIN dbo.AssemblyInstructions AI WITH (NOLOCK) ON Asm.AssemblyID = AI.AssemblyID\r\n" +
                "                        WHERE (AI.InstructionValue IS NOT NULL AND AI.InstructionValue <> '')\r\n" +
                "                        AND  AI.NAME = '" + EscapeSqlString(field.BackendName) + "'";

			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					newJoin += " AND Asm.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					newJoin += " AND Asm.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			// The correlation on the outer work order is added last, after the optional name
			// filter.
			newJoin += " AND  AInstance.WorkOrderID = " + workOrderIDField
				+ ") AS " + resultsTable;

			results.AdditionalJoins.Add(newJoin);

			return results;
		}

		#endregion

		#region Matching View Types to Contexts

		/// <summary>
		/// Tells whether a system table may be used by a view built in a given context. Each base
		/// view context has a fixed list of tables. The None context accepts every table. Any other
		/// value returns false.
		/// </summary>
		public static bool ViewTableAllowedInContext(ViewProcessingContexts viewContext, SystemViewTable viewTableType)
		{
			// The switch compares the whole enum value. Only the exact members listed are
			// recognised, and a value built with | returns false unless it equals one of them.
			switch(viewContext)
			{
				case ViewProcessingContexts.BaseAssemblyView:
					switch(viewTableType)
					{
						case SystemViewTable.Assemblies:
						case SystemViewTable.AssembliesToMasterSchedules:
						case SystemViewTable.AssemblyInstances:
						case SystemViewTable.BackOrderReasons:
						case SystemViewTable.BackOrders:
						case SystemViewTable.Batches:
						case SystemViewTable.Clients:
						case SystemViewTable.InternalShipments:
                        case SystemViewTable.InternalWorkOrderGroups:
						case SystemViewTable.LineItemMaster:
						case SystemViewTable.LineItemMasterUnitDrawingHashes:
						case SystemViewTable.LineItems:
						case SystemViewTable.LineItemsNotes:
						case SystemViewTable.LineItemsSpecialOrderUnit:
						case SystemViewTable.LineItemUnitDrawingHashes:
						case SystemViewTable.MasterSchedules:
						case SystemViewTable.MultiSiteWorkOrders:
						case SystemViewTable.QuoteContact:
						case SystemViewTable.QuoteNotes:
						case SystemViewTable.Quotes:
						case SystemViewTable.QuoteShippingAddress:
						case SystemViewTable.ReworkData:
						case SystemViewTable.Shipments:
						case SystemViewTable.Users:
                        case SystemViewTable.WorkOrderGroups:
						case SystemViewTable.WorkOrders:
							return true;
					}
					break;
				case ViewProcessingContexts.BaseWorkOrderView:
					switch(viewTableType)
					{
						case SystemViewTable.BackOrderReasons:
						case SystemViewTable.BackOrders:
						case SystemViewTable.Clients:
						case SystemViewTable.InternalShipments:
                        case SystemViewTable.InternalWorkOrderGroups:
						case SystemViewTable.LineItemMaster:
						case SystemViewTable.LineItemMasterUnitDrawingHashes:
						case SystemViewTable.LineItems:
						case SystemViewTable.LineItemsNotes:
						case SystemViewTable.LineItemUnitDrawingHashes:
						case SystemViewTable.MultiSiteWorkOrders:
						case SystemViewTable.QuoteContact:
						case SystemViewTable.QuoteNotes:
						case SystemViewTable.Quotes:
						case SystemViewTable.QuoteShippingAddress:
						case SystemViewTable.ReworkData:
						case SystemViewTable.Shipments:
						case SystemViewTable.Users:
                        case SystemViewTable.WorkOrderGroups:
						case SystemViewTable.WorkOrders:
							return true;
					}
					break;
				case ViewProcessingContexts.BasePurchasingView:
                    switch(viewTableType)
                    {
						case SystemViewTable.Assemblies:
						case SystemViewTable.AssemblyInstances:
						case SystemViewTable.Clients:
						case SystemViewTable.InternalShipments:
                        case SystemViewTable.InternalWorkOrderGroups:
						case SystemViewTable.ItemMasters:
						case SystemViewTable.LineItemMaster:
						case SystemViewTable.LineItemMasterUnitDrawingHashes:
						case SystemViewTable.LineItems:
						case SystemViewTable.LineItemsNotes:
						case SystemViewTable.LineItemUnitDrawingHashes:
						case SystemViewTable.MultiSiteWorkOrders:
						case SystemViewTable.Parts:
						case SystemViewTable.PartSequences:
						case SystemViewTable.PurchasedParts:
						case SystemViewTable.PurchasedPartsGroups:
						case SystemViewTable.QuoteContact:
						case SystemViewTable.QuoteNotes:
						case SystemViewTable.Quotes:
						case SystemViewTable.QuoteShippingAddress:
						case SystemViewTable.ReworkData:
						case SystemViewTable.Shipments:
						case SystemViewTable.Users:
						case SystemViewTable.VendorPartLocations:
						case SystemViewTable.Vendors:
                        case SystemViewTable.WorkOrderGroups:
						case SystemViewTable.WorkOrders:
							return true;
                    }
					break;
				case ViewProcessingContexts.BaseShippingView:
					switch(viewTableType)
					{
						case SystemViewTable.Clients:
						case SystemViewTable.InternalShipments:
                        case SystemViewTable.InternalWorkOrderGroups:
						case SystemViewTable.ItemMasters:
						case SystemViewTable.LineItemMaster:
						case SystemViewTable.LineItems:
						case SystemViewTable.LineItemsNotes:
						case SystemViewTable.MultiSiteWorkOrders:
						case SystemViewTable.QuoteContact:
						case SystemViewTable.QuoteNotes:
						case SystemViewTable.Quotes:
						case SystemViewTable.Shipments:
						case SystemViewTable.Trucks:
                        case SystemViewTable.WorkOrderGroups:
						case SystemViewTable.WorkOrders:
						case SystemViewTable.WorkOrdersToWorkOrderGroups:
							return true;
					}
					break;
				// None means no context restriction, so every table is allowed.
				case ViewProcessingContexts.None:
					return true;
			}

			// Reached for an unlisted table in a known context, or for an unknown context.
			return false;
		}

		#endregion

		/// <summary>
		/// Maps a column enum value to a new SystemViewField. Each field records the column value,
		/// the table it belongs to, two names and the contexts in which it is available. Every
		/// entry whose first name is null uses ViewProcessingContexts.None, but some None entries
		/// still carry a first name. Contexts are combined with | or built with ~:
		/// ~BasePurchasingView sets every bit except that one. An unmapped column returns null, so
		/// callers must check for null.
		/// </summary>
		public static SystemViewField GetSystemViewField(SystemViewColumn viewColumnType)
		{
			SystemViewField svf;
			// Each call builds a new object, so callers can change the result without affecting
			// later calls.
			switch(viewColumnType)
			{
				case SystemViewColumn.Assemblies_AssemblyID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
						"AssemblyID", "AssemblyID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.Assemblies_ParentAssemblyID:
					// The first name is null and no context allows the column directly, so this
					// column is not read from a base view.
					svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
						null, "ParentAssemblyID", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.Assemblies_DrawingReferenceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
						"Assemblies_DrawingReferenceID", "DrawingReferenceID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.Assemblies_LineItemID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
						"LineItemID", "LineItemID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.Assemblies_Type:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
						"Assemblies_Type", "Type", ViewProcessingContexts.BasePurchasingView); 
					break;
                
                case SystemViewColumn.Assemblies_WindowID:
                    svf = new SystemViewField(viewColumnType, SystemViewTable.Assemblies, 
                        "Assemblies_WindowID", "WindowID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;

				case SystemViewColumn.AssembliesToMasterSchedules_AssemblyInstanceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"AssemblyInstanceID", "AssemblyInstanceID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_BatchID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"BatchID", "BatchID", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_LabelDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"LabelDate", "LabelDate", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_LastUpdated:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"LastUpdated", "LastUpdated", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_MachineDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"MachineDate", "MachineDate", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_MasterScheduleID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"MasterScheduleID", "MasterScheduleID", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_PaperworkDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"PaperworkDate", "PaperworkDate", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_StartDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"StartDate", "StartDate", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_StartDateAutoOverRide:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"ATMStartDateAutoOverRide", "StartDateAutoOverRide", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_StartShift:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"StartShift", "StartShift", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssembliesToMasterSchedules_Status:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssembliesToMasterSchedules, 
						"ATMSStatus", "Status", ViewProcessingContexts.BaseAssemblyView); 
					break;

				case SystemViewColumn.AssemblyInstances_AssemblyID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"AssemblyID", "AssemblyID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssemblyInstances_AssemblyInstanceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"AssemblyInstanceID", "AssemblyInstanceID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssemblyInstances_InstanceNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"InstanceNumber", "InstanceNumber", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssemblyInstances_OriginalAssemblyInstanceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"OriginalAssemblyInstanceID", "OriginalAssemblyInstanceID", ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.AssemblyInstances_Reject:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"Reject", "Reject", ViewProcessingContexts.BaseAssemblyView); 
					break;
				// These two AssemblyInstances_ enum values are placed on
				// SystemViewTable.ReworkData, not on AssemblyInstances.
				case SystemViewColumn.AssemblyInstances_ReworkComment:
					svf = new SystemViewField(viewColumnType, SystemViewTable.ReworkData, 
						null, "ReworkComment", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.AssemblyInstances_ReworkReasonCode:
					svf = new SystemViewField(viewColumnType, SystemViewTable.ReworkData, 
						null, "ReworkReasonCode", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.AssemblyInstances_Rework:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"Rework", "Rework", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssemblyInstances_Rush:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"Rush", "Rush", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.AssemblyInstances_WarehouseLocation:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"WarehouseLocation", "WarehouseLocation", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.AssemblyInstances_WorkOrderID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.AssemblyInstances, 
						"WorkOrderID", "WorkOrderID", ViewProcessingContexts.All); 
					break;

				case SystemViewColumn.BackOrders_BackOrderID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.BackOrders, 
						null, "BackOrderID", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.Batches_Name:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Batches, 
						null, "Name", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.Clients_ClientName:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Clients, 
						"ClientName", "ClientName", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.Clients_IntegrationID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Clients, 
						"IntegrationID", "IntegrationID", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.Clients_BillName:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Clients, 
						"BillName", "BillName", ViewProcessingContexts.BaseShippingView); 
					break;

				case SystemViewColumn.ItemMasters_ID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.ItemMasters, 
						null, "ID", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.LineItemMaster_ClientSKUID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						null, "ClientSKUID", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.LineItemMaster_LineItemMasterID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"LineItemMasterID", "LineItemMasterID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItemMaster_LineNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"LILineNumber", "LineNumber", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItemMaster_QuoteID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"QuoteID", "QuoteID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItemMaster_Reorder:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"LineReordered", "Reorder", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItemMaster_ReturnLIM:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"LIMReturnLIM", "ReturnLIM", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItemMaster_SourceLineItemMaster:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemMaster, 
						"SourceLineItemMaster", "SourceLineItemMaster", ViewProcessingContexts.BaseShippingView); 
					break;

				case SystemViewColumn.LineItems_BomXmlComp:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						null, "BomXmlComp", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.LineItems_ClientSKUID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						null, "ClientSKUID", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.LineItems_ConfiguratorType:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"ConfiguratorType", "ConfiguratorType", ViewProcessingContexts.BaseShippingView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.LineItems_DealerTaxable:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						null, "DealerTaxable", ViewProcessingContexts.None); 
					break;
				// The enum name Field2 maps to the table column Field2 and to the view name
				// LIWorkOrderNumber. The context mask includes every context bit except
				// BasePurchasingView.
				case SystemViewColumn.LineItems_Field2:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LIWorkOrderNumber", "Field2", ~ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.LineItems_Field9:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"WindowCount", "Field9", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_Installable:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"Installable", "Installable", ViewProcessingContexts.BaseShippingView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.LineItems_InvoicedQuantity:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"InvoicedQuantity", "InvoicedQuantity", ~ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.LineItems_LineItemID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LineItemID", "LineItemID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItems_LineItemMasterID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LineItemMasterID", "LineItemMasterID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItems_LineNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LILineNumber", "LineNumber", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.LineItems_ManufacturingBranchID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems,
						"LineItems_ManufacturingBranchID", "ManufacturingBranchID", ViewProcessingContexts.All);
					break;
				case SystemViewColumn.LineItems_ManufacturingStatus:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LIManufacturingStatus", "ManufacturingStatus", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_ProductCode:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"ProductCode", "ProductCode", ~ViewProcessingContexts.BaseAssemblyView); 
					break;
				case SystemViewColumn.LineItems_Quantity:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LILIQuantity", "Quantity", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_ShipDateSmall:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LineItems_ShipDateSmall", "ShipDateSmall", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_ShippingMethodID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LineItems_ShippingMethodID", "ShippingMethodID", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_ShippingZoneID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"LineItems_ShippingZoneID", "ShippingZoneID", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_SplitFlag:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"SplitFlag", "SplitFlag", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_Taxable:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						null, "Taxable", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.LineItems_TrackingNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"TrackingNumber", "TrackingNumber", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_TruckingMethodID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						null, "TruckingMethodID", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.LineItems_Weight:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"Weight", "Weight", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.LineItems_WorkOrderGroupID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItems, 
						"WorkOrderGroupID", "WorkOrderGroupID", ViewProcessingContexts.BasePurchasingView); 
					break;

				case SystemViewColumn.LineItemsNotes_Notes:
					svf = new SystemViewField(viewColumnType, SystemViewTable.LineItemsNotes, 
						null, "Notes", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.MasterSchedules_IncludeUnscheduledItems:
					svf = new SystemViewField(viewColumnType, SystemViewTable.MasterSchedules, 
						"IncludeUnscheduledItems", "IncludeUnscheduledItems", ViewProcessingContexts.BaseAssemblyView); 
					break;

				case SystemViewColumn.Parts_Code:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Parts, 
						"PartNumber", "Code", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.Parts_PartID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Parts, 
						"PartID", "PartID", ViewProcessingContexts.BasePurchasingView); 
					break;

				case SystemViewColumn.PartSequences_AssemblyInstanceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"AssemblyInstanceID", "AssemblyInstanceID", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_PartID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"PartID", "PartID", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_PartSequenceID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"PartSequenceID", "PartSequenceID", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_SequenceNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"PartSequenceNumber", "SequenceNumber", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_Status:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"PurchaseStatus", "Status", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_Location:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"Location", "Location", ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.PartSequences_SubLocation:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"SubLocation", "SubLocation", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.PartSequences_WarehouseLocation:
					svf = new SystemViewField(viewColumnType, SystemViewTable.PartSequences, 
						"WarehouseLocation", "WarehouseLocation", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.QuoteContact_ContactComp:
					svf = new SystemViewField(viewColumnType, SystemViewTable.QuoteContact, 
						null, "ContactComp", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.QuoteNotes_Notes:
					svf = new SystemViewField(viewColumnType, SystemViewTable.QuoteNotes, 
						null, "Note", ViewProcessingContexts.None); 
					break;

				case SystemViewColumn.Quotes_ClientID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						"ClientID", "ClientID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.Quotes_CompletionDateSmall:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						"CompletionDateSmall", "CompletionDateSmall", ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.Quotes_QuoteHeaderComp:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						null, "QuoteHeaderComp", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.Quotes_QuoteID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						"QuoteID", "QuoteID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.Quotes_QuoteNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						"QuoteNumber", "QuoteNumber", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.Quotes_ShippingBranchID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes,
						"Quotes_ShippingBranchID", "ShippingBranchID", ViewProcessingContexts.All);
					break;
				case SystemViewColumn.Quotes_UserID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.Quotes, 
						"UserID", "UserID", ~ViewProcessingContexts.BaseShippingView); 
					break;

                case SystemViewColumn.WorkOrderGroups_WorkOrderGroupID:
                    svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrderGroups,
                        null, "WorkOrderGroupID", ViewProcessingContexts.None);
                    break;

				case SystemViewColumn.WorkOrders_ActualDateCompleted:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"ActualDateCompleted", "ActualDateCompleted", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.WorkOrders_CommentHold:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"CommentHold", "CommentHold", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				// DateCompleted is known to the views as WOCompletedDate, the same name the
				// FieldInBase... methods hand back for the backend name DateCompleted.
				case SystemViewColumn.WorkOrders_DateCompleted:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOCompletedDate", "DateCompleted", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_Hold:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WorkOrders_Hold", "Hold", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_Invoiced:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"Invoiced", "Invoiced", ViewProcessingContexts.BaseShippingView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.WorkOrders_IsConfirmed:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOConfirmed", "IsConfirmed", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_LineItemID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"LineItemID", "LineItemID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_LoadDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOLoadDate", "LoadDate", ~ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.WorkOrders_Location:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOLocation", "Location", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.WorkOrders_SubLocation:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOSubLocation", "SubLocation", ViewProcessingContexts.None); 
					break;
				case SystemViewColumn.WorkOrders_ManufacturingStatus:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"ManufacturingStatus", "ManufacturingStatus", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_PackagingID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"PackagingID", "PackagingID", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.WorkOrders_PlanShipDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"PlanShipDate", "PlanShipDate", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_RushOrder:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"RushOrder", "RushOrder", ViewProcessingContexts.BaseAssemblyView | ViewProcessingContexts.BaseWorkOrderView); 
					break;
				case SystemViewColumn.WorkOrders_ShipDate:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"ShipDate", "ShipDate", ~ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.WorkOrders_ShippingMethodID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOShippingMethodID", "ShippingMethodID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_ShippingZoneID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOShippingZoneID", "ShippingZoneID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_TrackingNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WorkOrders_TrackingNumber", "TrackingNumber", ViewProcessingContexts.BaseShippingView); 
					break;
				case SystemViewColumn.WorkOrders_WOIndex:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WOIndex", "WOIndex", ~ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.WorkOrders_WOQuantity:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WorkOrderQuantity", "WOQuantity", ~ViewProcessingContexts.BasePurchasingView); 
					break;
				case SystemViewColumn.WorkOrders_WorkOrderID:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WorkOrderID", "WorkOrderID", ViewProcessingContexts.All); 
					break;
				case SystemViewColumn.WorkOrders_WorkOrderNumber:
					svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrders, 
						"WorkOrderNumber", "WorkOrderNumber", ViewProcessingContexts.All); 
					break;

                case SystemViewColumn.WorkOrdersToWorkOrderGroups_WorkOrderGroupID:
                    svf = new SystemViewField(viewColumnType, SystemViewTable.WorkOrdersToWorkOrderGroups,
                        null, "WorkOrderGroupID", ViewProcessingContexts.None);
					break;

                // Any column without a case, including one added to the enum later, yields null.
                default:
					svf = null;
					break;
			}

			return svf;
		}
		// these columns are new in v2008.4, and don't exist in older versions of braberenweb. instead of renamign them all
		// in the code, this function can be used to fix the column names used in older versions of cp, and they will continue
		// to work. the column has to exist in its old schema, obviously(it has to be deprecated, but not removed).
		// if this situation is used with a new column that did not exist at all in cpw classic, this function will have to be 
		// updated such that the newly named column is removed/emptied so that it won't bomb when the application tries to use it
		// because it doesn't exist in the cpwc table.
		public static string ReturnColumnNameForBrabeRenV2Schema(BrabeRenTableAlteredV2Schema tableType, string oldColumnName)
		{
			// assume there is no change
			string newColumnName = oldColumnName;

			// Only the three listed table types have renames; any other table returns
			// oldColumnName unchanged. The string switches are ordinal and case-sensitive, so
			// "Rush" on Quotes becomes "RushTiny" but "rush" stays "rush".
			switch(tableType)
			{
				case BrabeRenTableAlteredV2Schema.Quotes:
					switch(oldColumnName)
					{
						// Example: a Quotes column "Canceled" becomes "CanceledBit", and the same
						// old name on LineItemMaster maps the same way.
						case "Canceled":
							newColumnName = "CanceledBit"; 
							break; 
						case "DateRequested":
							newColumnName = "DateRequestedSmall"; 
							break; 
						case "ShipDate":
							newColumnName = "ShipDateSmall"; 
							break; 
						case "CompletionDate":
							newColumnName = "CompletionDateSmall"; 
							break; 
						case "LoadDate": 
							newColumnName = "LoadDateSmall"; 
							break; 
						case "Contact":
							newColumnName = "ContactComp"; 
							break; 
						case "QuoteHeader": 
							newColumnName = "QuoteHeaderComp"; 
							break; 
						case "Rush": 
							newColumnName = "RushTiny"; 
							break; 
						case "Description": 
							newColumnName = "DescriptionComp"; 
							break; 
					}
					break; 
				case BrabeRenTableAlteredV2Schema.LineItemMaster:
					switch(oldColumnName)
					{
						// Some old names map to string.Empty rather than to a new name. The caller
						// receives an empty name for them.
						case "MasterName": 
							newColumnName = string.Empty; 
							break; 
						case "Canceled": 
							newColumnName = "CanceledBit"; 
							break; 
						case "UnitConfiguration": 
							newColumnName = "UnitConfigurationComp"; 
							break; 
						case "UnitDrawing":
							newColumnName = "UnitDrawingComp"; 
							break; 
					}
					break; 

				// LineItems has the longest list. LineItemName, Location and RoutingsXML map to an
				// empty name, and the others gain a Small, Tiny or Comp suffix.
				case BrabeRenTableAlteredV2Schema.LineItems:
					switch(oldColumnName)
					{
						case "LineItemName":
							newColumnName = string.Empty;
							break;
						case "ExpectedReleaseToManufacturingDate":
							newColumnName = "ExpectedReleaseToManufacturingDateSmall";
							break;
						case "ExpectedPurchaseDate":
							newColumnName = "ExpectedPurchaseDateSmall";
							break;
						case "Location":
							newColumnName = string.Empty;
							break; 
						case "RushOrder":
							newColumnName = "RushOrderTiny";
							break;
						case "ShipDate":
							newColumnName = "ShipDateSmall";
							break;
						case "Room":
							newColumnName = "RoomComp";
							break;
						case "UnitDrawing":
							newColumnName = "UnitDrawingComp";
							break;
						case "Description":
							newColumnName = "DescriptionComp";
							break;
						case "ExtraData":
							newColumnName = "ExtraDataComp";
							break;
						case "RoutingsXML":
							newColumnName = string.Empty;
							break;
					}
					break;
			}

			// Names not matched within a listed table also fall through unchanged.
			return newColumnName;
		}

		/// <summary>
		/// Builds a parenthesised WHERE fragment from field.Filters. The list is read as values
		/// separated by AND or OR entries. Each value is written after fieldName, and each
		/// separator is copied from the entry that follows a value. For Filters ["= 5", "AND",
		/// "&gt; 2"] and fieldName X, it gives "(X = 5 AND X &gt; 2) ". A value with no recognised
		/// operator is prefixed with LIKE. DateTime fields compare by day, and the result is
		/// upper-cased and has quoted 'NULL' replaced by NULL.
		/// </summary>
		public static string GenerateFilterClause(ViewField field, string fieldName)
		{
			string finalClause = string.Empty;
			// An empty filter list returns an empty string, not "()", so callers can test for
			// emptiness before adding the clause.
			if(field.Filters.Count > 0)
			{			
				finalClause = "(";

				for(int i = 0; i < field.Filters.Count; i++)
				{
					// Convert.ToString is used for the current entry, so a null entry becomes an
					// empty string rather than throwing.
					String st = Convert.ToString(field.Filters[i]);
					// Separator entries are skipped here, because they are emitted after the value
					// before them, from the lookahead at the end of the loop.
					if((st.Trim().ToUpper() != "AND") && (st.Trim().ToUpper() != "OR") )
					{
						// Non-date fields compare the raw column. The Double check below only
						// changes how assembly instruction columns are compared.
						if(field.ColumnType != typeof(System.DateTime))
						{
							// for assembly instructions(which can be diff types per instruction),
							// need to do a check for its type, because the flat table doesnt' know what type the field is, since
							// it uses SQL variant, and some dbms can handle comparing decimal values(i.e. 2.3) to our
							// BackendName based varchar field, so the following is needed to allow correctly comparing
							// decimals equaling #'s.
							if(field.ColumnType == typeof(System.Double))
							{
								// The enum name is compared as text, so this branch applies only
								// while the ViewFieldDBTable member is named AssemblyInstruction.
								// For such fields the column is cast to decimal before comparison,
								// since the value the filter is compared against has no fixed
								// type.
								if(field.DBTable.ToString() == "AssemblyInstruction")
								{
									finalClause += " Cast(" + fieldName + " as decimal ) " + ViewHelper.SetAutomaticOperand(st.Trim());
								}
								else
								{
									finalClause += fieldName + " " + ViewHelper.SetAutomaticOperand(st.Trim());
								}
							}
							else
							{
								finalClause += fieldName + " " + ViewHelper.SetAutomaticOperand(st.Trim());
							}
						}
						else
						{
							// For dates, the column is converted to text with style 101 and back
							// to DateTime, which drops the time of day. A filter such as ">=
							// 'mm/dd/yyyy'" therefore compares whole days. The LIKE test here
							// upper-cases the filter first, so it is not case-sensitive.
							if((st.ToUpper().IndexOf("LIKE")) == -1)
							{
								finalClause += "CONVERT(DateTime, CONVERT(varchar, " + fieldName + ", 101)) " + ViewHelper.SetAutomaticOperand(st.Trim());
							}
							else
							{
								// A LIKE date filter uses only the last 12 characters of the
								// trimmed filter, which fits a quoted style-101 value: 10
								// characters plus two quotes. That text is converted with style
								// 101, so anything before those 12 characters is dropped.
								finalClause += "CONVERT(DateTime, CONVERT(varchar, " + fieldName + ", 101)) LIKE Convert(DateTime," + st.Trim().Substring(st.Trim().Length - 12) + ",101) ";
							}
						}

						// Add an operand unless this is the last one
						if(i != (field.Filters.Count - 1))
						{
							// After each value except the last, the next entry is written with
							// spaces around it. This is where AND and OR from the list appear in
							// the output.
							finalClause += " " + field.Filters[i + 1].ToString().Trim() + " ";
						}
					}
				}
				// The closing parenthesis and trailing space let the caller append the next clause
				// directly.
				finalClause += ") ";
				// The whole clause is upper-cased, including field names and quoted values, so a
				// filter "= 'abc'" is sent as "= 'ABC'".
				finalClause = finalClause.ToUpper();

				// Runs after upper-casing, so "IS 'null'" is first written as "IS 'NULL'" and then
				// becomes "IS NULL". The replacement applies anywhere in the clause, including
				// inside longer values.
				if(finalClause.Contains("'NULL'"))
				{
					finalClause = finalClause.Replace("'NULL'", "NULL");
				}
			}

			return(finalClause);
		} // END GenerateFilterClause


		// operands recognised when generating the where clause of a report
		static string[] sOperandCheckValue = new string[] {"=",">","<",">=","<=","<>","LIKE","NOT LIKE","IS"};
		/// <summary>
		/// Returns the filter unchanged when it already contains one of the listed operators, and
		/// otherwise prefixes " Like ". The search is a case-sensitive substring test anywhere in
		/// the value. So "'abc%'" becomes " Like 'abc%'", while "a&lt;b" counts as having an
		/// operator, and lower-case "like 'x'" does not, becoming " Like like 'x'".
		/// </summary>
		private static string SetAutomaticOperand(string fieldvalue)
		{
			bool flag = false;

			// Check value against list of standard operand values
			for(int j = 0; j < sOperandCheckValue.Length; j++) 
			{
				// Because "=" is checked first and also occurs in ">=", "<=" and "<>", all three
				// are caught on the first pass. The order of the remaining entries only decides
				// how early the loop breaks.
				string checkValue = sOperandCheckValue[j];

				// mark flag true if operand found in value
				if(fieldvalue.IndexOf(checkValue) != -1)
				{
					flag = true;
					break;
				}
			}

			// if flag is false then automatic generate LIKE operand
			if(!flag) 
			{
				// The caller trims the value first, so the result has exactly one space between
				// LIKE and the value.
				return(" Like " + fieldvalue);
			}
			return fieldvalue;
		} //End of setAutomaticOperand

		/// <summary>
		/// Returns a correlated scalar expression listing, comma-separated, the names of
		/// non-deleted vendors linked to the item master. The SELECT builds ", A, B" and FOR XML
		/// PATH('') joins the rows into one string. STUFF(..., 1, 2, '') removes the first two
		/// characters. ISNULL turns the NULL that comes back when no rows match into 'NOT FOUND'.
		/// For example, vendors A and B give "A, B", and none gives "NOT FOUND".
		/// </summary>
		public static string GetVendorNameBasedOnItemMasterIDSubquery(string itemMasterIDField)
		{
			// A vendor counts as not deleted when IsDeleted is NULL or 0. itemMasterIDField is
			// inserted by string.Format as a column expression, not as a parameter.
			string returnValue = string.Format(
				@" ISNULL(STUFF((
                                                                SELECT ', ' + Vendors.NAME
                                                                FROM VendorPartLocations
                                                                INNER JOIN Vendors WITH (NOLOCK) ON Vendors.VendorID = VendorPartLocations.VendorID
                                                                WHERE (VendorPartLocations.ItemMasterID = {0})
                                                                    AND (
                                                                        Vendors.IsDeleted IS NULL
                                                                        OR Vendors.IsDeleted = 0
                                                                        )
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''), 'NOT FOUND') "
				, itemMasterIDField);

			return returnValue;
		}

		/// <summary>
		/// Lists the positive base costs of the item master's vendor part locations in the same
		/// comma-separated form. Costs of zero or less are skipped, so an item with only zero costs
		/// shows NOT FOUND. Converting through float before varchar drops trailing zeros: a
		/// BaseCost of 12.50 shows as 12.5.
		/// </summary>
		private static string GetVendorPartCostBasedOnItemMasterIDSubquery(string itemMasterIDField)
		{
			string returnValue = string.Format(
				@" ISNULL(STUFF((
                                                                SELECT ', ' + Convert(varchar, Convert(float, BaseCost))
                                                                FROM VendorPartLocations
                                                                WHERE (VendorPartLocations.ItemMasterID = {0})
                                                                    AND VendorPartLocations.BaseCost > 0
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''), 'NOT FOUND') "
				,itemMasterIDField);
			return returnValue;
		}

		/// <summary>
		/// Lists the vendor part descriptions. DATALENGTH &gt; 0 excludes both empty strings and
		/// NULLs, because DATALENGTH(NULL) is NULL and the comparison is not true.
		/// </summary>
		private static string GetVendorPartDescriptionBasedOnItemMasterIDSubquery(string itemMasterIDField)
		{
			string returnValue = string.Format(
				@" ISNULL(STUFF((
                                                                SELECT ', ' + Convert(varchar, PartDescription)
                                                                FROM VendorPartLocations
                                                                WHERE (VendorPartLocations.ItemMasterID = {0})
                                                                    AND DATALENGTH(PartDescription) > 0
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''), 'NOT FOUND') "
				,itemMasterIDField);

			return returnValue;
		}

		/// <summary>
		/// Lists vendor part numbers with no ISNULL wrapper and no filter on empty values. An item
		/// master with no vendor part locations gives NULL rather than NOT FOUND.
		/// </summary>
		private static string GetVendorPartNumberBasedOnItemMasterIDSubquery(string itemMasterIDField)
		{
			string returnValue = string.Format(
				@" STUFF((
                                                        SELECT ', ' + VendorPartNumber
                                                        FROM VendorPartLocations
                                                        WHERE VendorPartLocations.ItemMasterID = {0}
                                                        FOR XML PATH('')
                                                        ), 1, 2, '') "
				,itemMasterIDField);

			return returnValue;
		}

		/// <summary>
		/// Returns the name of the vendor set as default on the item's default location. It is a
		/// plain scalar subquery, so it gives NULL when no such location exists, and SQL Server
		/// raises an error at run time if more than one row matches.
		/// </summary>
		private static string GetDefaultVendorBasedOnItemMasterIDSubquery(string itemMasterIDField)
		{
			string returnValue = string.Format(
				@" ( SELECT V.[Name]
                                                FROM dbo.Vendors V
                                                INNER JOIN dbo.ItemLocations IL WITH (NOLOCK) ON IL.DefaultVendorID = V.VendorID
                                                WHERE IL.ItemMasterID = {0}
                                                   AND (
                                                        IL.DefaultLocation IS NOT NULL
                                                        AND IL.DefaultLocation = CAST(1 AS BIT)
                                                       )) "
				,itemMasterIDField);

			return returnValue;
		}

		/// <summary>
		/// Chooses the vendor subquery by the field's exact, case-sensitive DBColumnName. An
		/// unlisted name returns an empty string, so callers must treat an empty result as no
		/// expression.
		/// </summary>
		public static string GetVendorPartsSubquery(ViewField field, string itemMasterIDField)
		{
			string subquery = string.Empty;
			if(field.DBColumnName == "DefaultVendor")
			{
				subquery = ViewHelper.GetDefaultVendorBasedOnItemMasterIDSubquery(
					itemMasterIDField);
			}
			else if(field.DBColumnName == "VendorPartNumber")
			{
				subquery = ViewHelper.GetVendorPartNumberBasedOnItemMasterIDSubquery(
					itemMasterIDField);
			}
			else if(field.DBColumnName == "VendorPartDescription")
			{
				subquery = ViewHelper.GetVendorPartDescriptionBasedOnItemMasterIDSubquery(
					itemMasterIDField);
			}
			else if(field.DBColumnName == "Cost")
			{
				subquery = ViewHelper.GetVendorPartCostBasedOnItemMasterIDSubquery(
					itemMasterIDField);
			}
			else if(field.DBColumnName == "VendorName")
			{
				subquery = ViewHelper.GetVendorNameBasedOnItemMasterIDSubquery(
					itemMasterIDField);
			}
			// Only one branch can assign, so the result is the chosen subquery or the initial
			// empty string.
			return subquery;
		}

		/// <summary>
		/// Returns a BIT expression that is 1 when any special-order part on an assembly in this
		/// window and work order has a part sequence status other than 2, and 0 otherwise. The CASE
		/// around EXISTS never yields NULL. A NULL window matches no row and gives 0.
		/// </summary>
		public static string GetOutstandingPartStatusForAssemblySubquery(string windowIDField, string workOrderIDField)
		{
			string testOutstandingPartsLabelDate = string.Format(
				@" (   CAST(CASE 
                                                                WHEN EXISTS (
                                                                        SELECT 1
                                                                        FROM PartSequences PSeq WITH (NOLOCK)
                                                                        INNER JOIN dbo.AssemblyInstances AIInner WITH (NOLOCK) ON AIInner.AssemblyInstanceID = PSeq.AssemblyInstanceID
                                                                        INNER JOIN dbo.Assemblies ASInner WITH (NOLOCK) ON ASInner.AssemblyID = AIInner.AssemblyID
                                                                        INNER JOIN dbo.Parts WITH (NOLOCK) ON Parts.PartID = PSeq.PartID
                                                                        WHERE ASInner.WindowID = {0}
                                                                            AND AIInner.WorkOrderID = {1}
                                                                            AND Parts.SpecialOrder = 1
                                                                            AND PSeq.STATUS <> 2
                                                                        )
                                                                    THEN 1
                                                                ELSE 0
                                                                END 
                                                            AS BIT)
                                                ) "
				,windowIDField
				,workOrderIDField);

			return testOutstandingPartsLabelDate;
		}

		/// <summary>
		/// Lists the distinct non-empty part codes of an assembly instance's part sequences in code
		/// order. GROUP BY removes repeats and ORDER BY makes the list order stable. NOT FOUND is
		/// returned when the instance has no coded parts.
		/// </summary>
		public static string GetAssemblySequencePartCodeDescriptionSubquery(string assemblySequenceID)
		{
			string partCodes = string.Format(
				@" ISNULL( STUFF((
                                                        SELECT  ', ' + PTInner.Code
                                                        FROM Parts PTInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        WHERE PSEQInner.AssemblyInstanceID = {0}
                                                            AND PTInner.Code IS NOT NULL AND PTInner.Code <> ''
                                                        GROUP BY PTInner.Code
                                                        ORDER BY PTInner.Code
                                                        FOR XML PATH('')
                                                        ), 1, 2, ''),'NOT FOUND') "
				,assemblySequenceID);

			return partCodes;
		}

		/// <summary>
		/// Lists the distinct non-empty container codes of the line item's work orders. With no
		/// codes the result is an empty string rather than NOT FOUND, and there is no ORDER BY, so
		/// the order of codes is not fixed.
		/// </summary>
		public static string GetContainerCodeSubquery(string lineItemID)
		{
			string containerCodes = string.Format(
				@" ISNULL( STUFF((
                                                        SELECT ', ' + C.ContainerCode 
                                                        FROM WorkOrders W WITH (NOLOCK) 
                                                        INNER JOIN Containers C WITH (NOLOCK)
                                                        ON W.ContainerID = C.ContainerID
                                                        WHERE W.LineItemId={0}
                                                            AND C.ContainerCode IS NOT NULL AND C.ContainerCode <> ''
                                                        GROUP BY C.ContainerCode
                                                        FOR XML PATH('')
                                                        ), 1, 2, ''),'') "
				,lineItemID);
			return containerCodes;
		}

		/// <summary>
		/// Concatenates all comments of the line item's work orders. ISNULL turns a NULL comment
		/// into an empty string, so every row still adds its leading blank. LTRIM removes only the
		/// blank before the first comment. The expression has no outer ISNULL, so a line item with
		/// no comment rows gives NULL.
		/// </summary>
		public static string GetWorkOrderCommentsByLineItemIDSubquery(string lineItemID)
		{
			// comment rows can contain extra new lines, so each comment is prefixed with a blank
			string workOrderComments = string.Format(
				@" LTRIM((
                                                        SELECT ' ' + ISNULL(WOC.Comment, '')
                                                        FROM dbo.WorkorderComments WOC WITH (NOLOCK)
                                                        INNER JOIN dbo.WorkOrders WOInner WITH (NOLOCK) ON WOInner.WorkOrderID = WOC.WorkOrderID
                                                        WHERE WOInner.LineItemID = {0}
                                                        FOR XML PATH('')
                                                        )) "
				,lineItemID);
			return workOrderComments;
		}

		/// <summary>
		/// Returns one expression per GetWorkOrderValueType, aggregating the chosen value across
		/// all work orders of a line item. Types not listed keep the SQL literal '', so the caller
		/// always gets a valid expression.
		/// </summary>
		public static string GetWorkOrderValueSubquery(string lineItemID, GetWorkOrderValueType fieldType)
		{
			// The initial value is a quoted empty SQL string, not an empty C# string, so it can be
			// placed in a select list as it is.
			string workOrderValuesSubquery = @"''";
			switch(fieldType)
			{
				// The enum member name is passed as the column name, so these three members must
				// stay spelled exactly like the WorkOrders columns LoadDate, DateCompleted and
				// ActualDateCompleted.
				case GetWorkOrderValueType.LoadDate:
				case GetWorkOrderValueType.DateCompleted:
				case GetWorkOrderValueType.ActualDateCompleted:
					workOrderValuesSubquery = ViewHelper.GetWorkOrderValueSubqueryForDate(lineItemID, 
						fieldType.ToString());
					break;
				// Distinct non-blank locations. RTRIM treats all-space values as blank, and GROUP
				// BY removes repeats.
				case GetWorkOrderValueType.Location:
					workOrderValuesSubquery = string.Format(
						@" ISNULL( STUFF((
                                                            SELECT ', ' + Location
                                                            FROM WorkOrders WITH (NOLOCK)
                                                            WHERE Location IS NOT NULL
                                                                AND RTRIM(Location) <> ''
                                                                AND LineItemId={0}
                                                            GROUP BY Location
                                                            FOR XML PATH('')
                                                            ), 1, 2, ''),'') "
						,lineItemID);
					break;
				case GetWorkOrderValueType.SubLocation:
					workOrderValuesSubquery = string.Format(
						@" ISNULL( STUFF((
                                                            SELECT ', ' + SubLocation
                                                            FROM WorkOrders WITH (NOLOCK)
                                                            WHERE SubLocation IS NOT NULL
                                                                AND RTRIM(SubLocation) <> ''
                                                                AND LineItemId={0}
                                                            GROUP BY SubLocation
                                                            FOR XML PATH('')
                                                            ), 1, 2, ''),'') "
						,lineItemID);
					break;
				// Turns RushOrder into the text True or False. Only 1 gives True, so any other
				// non-null value shows False. GROUP BY on the raw column leaves one entry per
				// distinct RushOrder value, and NULLs are excluded.
				case GetWorkOrderValueType.RushOrder:
					workOrderValuesSubquery = string.Format(
						@" ISNULL( STUFF((
                                                            SELECT ', '+ CASE RushOrder
                                                                    WHEN 1
                                                                        THEN 'True'
                                                                    ELSE 'False'
                                                                    END
                                                            FROM WorkOrders WITH (NOLOCK)
                                                            WHERE LineItemId = {0}
                                                            AND RushOrder IS NOT NULL
                                                            GROUP BY RushOrder
                                                            FOR XML PATH('')
                                                            ), 1, 2, ''),'') "
						,lineItemID);
					break;
			}
			return workOrderValuesSubquery;
		}

		/// <summary>
		/// Lists the distinct dates in the given column as month/day/year built from DATEPART, with
		/// no leading zeros, unlike style 101. DISTINCT on the formatted text merges work orders
		/// that fall on the same day whatever their time. There is no ORDER BY, so the list order
		/// is not fixed.
		/// </summary>
		private static string GetWorkOrderValueSubqueryForDate(string lineItemID, string dateField)
		{
			string workOrderValuesSubqueryForDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT DISTINCT ', ' + CAST(DATEPART(m, {1}) AS VARCHAR) + '/' + CAST(DATEPART(d, {1}) AS VARCHAR) + '/' + CAST(DATEPART(yyyy, {1}) AS VARCHAR)
                                                                FROM WorkOrders WITH (NOLOCK)
                                                                WHERE LineItemId = {0}
                                                                    AND {1} IS NOT NULL
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'') "
				,lineItemID
				,dateField);
			return workOrderValuesSubqueryForDate;
		}

		/// <summary>
		/// Lists the distinct non-empty locations of an instance's part sequences in sorted order,
		/// or NOT FOUND when there are none.
		/// </summary>
		public static string GetAssemblyPartSequenceLocationsSubquery(string assemblySequenceID)
		{
			string partSequenceLocations = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ PSEQInner.Location
                                                                FROM PartSequences PSEQInner
                                                                WITH (NOLOCK)
                                                                WHERE PSEQInner.AssemblyInstanceID = {0}
                                                                AND PSEQInner.Location IS NOT NULL AND PSEQInner.Location <> ''
                                                                GROUP BY PSEQInner.Location
                                                                ORDER BY PSEQInner.Location
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'NOT FOUND') "
				,assemblySequenceID);
			return partSequenceLocations;
		}

		/// <summary>
		/// Same list for sub-locations.
		/// </summary>
		public static string GetAssemblyPartSequenceSubLocationsSubquery(string assemblySequenceID)
		{
			string partSequenceLocations = string.Format(@" ISNULL( STUFF((
                                                                SELECT ', '+ PSEQInner.SubLocation
                                                                FROM PartSequences PSEQInner
                                                                WITH (NOLOCK)
                                                                WHERE PSEQInner.AssemblyInstanceID = {0}
                                                                AND PSEQInner.SubLocation IS NOT NULL AND PSEQInner.SubLocation <> ''
                                                                GROUP BY PSEQInner.SubLocation
                                                                ORDER BY PSEQInner.SubLocation
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'NOT FOUND') "
				,assemblySequenceID);
			return partSequenceLocations;
		}


		/// <summary>
		/// Same list for warehouse locations.
		/// </summary>
		public static string GetAssemblyPartSequenceWarehouseLocationsSubquery(string assemblySequenceID)
		{
			string partSequenceLocations = string.Format(@" ISNULL( STUFF((
                                                                SELECT ', '+ PSEQInner.WarehouseLocation
                                                                FROM PartSequences PSEQInner
                                                                WITH (NOLOCK)
                                                                WHERE PSEQInner.AssemblyInstanceID = {0}
                                                                AND PSEQInner.WarehouseLocation IS NOT NULL AND PSEQInner.WarehouseLocation <> ''
                                                                GROUP BY PSEQInner.WarehouseLocation
                                                                ORDER BY PSEQInner.WarehouseLocation
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'NOT FOUND') "
				,assemblySequenceID);
			return partSequenceLocations;
		}

		/// <summary>
		/// Lists the distinct sequence numbers of an instance's part sequences, sorted by the
		/// numeric column before being cast to text. For example, 10 sorts after 9, which a text
		/// sort would not do. This expression has no empty-value filter.
		/// </summary>
		public static string GetAssemblySequencePartSequenceNumberDescriptionSubquery(string assemblySequenceID)
		{
			string sequenceNumber = string.Format(@" ISNULL( STUFF((
                                                                SELECT ', '+ CAST( PSEQInner.SequenceNumber AS VARCHAR)
                                                                FROM PartSequences PSEQInner
                                                                WITH (NOLOCK)
                                                                WHERE PSEQInner.AssemblyInstanceID = {0}
                                                                GROUP BY PSEQInner.SequenceNumber
                                                                ORDER BY PSEQInner.SequenceNumber
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'NOT FOUND') "
				,assemblySequenceID);
			return sequenceNumber;
		}

		/// <summary>
		/// Reads a part instruction from the flat part table for every part on the instance. The
		/// instruction is the column "PI_" plus the upper-cased name, and the values are listed
		/// distinct and sorted. LEFT cuts the list to 500 characters, and NOT FOUND is returned
		/// when no value exists. Success is set and no join is added.
		/// </summary>
		private static ViewFieldProcessingResults GetAssemblySequenceFlatPartInstructionDescriptionSubquery(
			string partInstructionName, string assemblyInstanceID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			// Example: the name "color" reads PIF."PI_COLOR". The name is only upper-cased before
			// going between the double quotes.
			string partInstructionDescription = string.Format(
				" ISNULL( LEFT( STUFF((\r\n" +
				"\t\t\t\t\t\t\t\tSELECT ', ' + PIF.\"PI_{0}\"\r\n" +
				"\t\t\t\t\t\t\t\tFROM PartInstructionsFlat PIF WITH (NOLOCK)\r\n" +
				"\t\t\t\t\t\t\t\tINNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PIF.PartID = PSEQInner.PartID\r\n" +
				"\t\t\t\t\t\t\t\tWHERE PSEQInner.AssemblyInstanceID = {1}\r\n" +
				"\t\t\t\t\t\t\t\t\tAND PIF.\"PI_{0}\" IS NOT NULL\r\n" +
				"\t\t\t\t\t\t\t\tGROUP BY PIF.\"PI_{0}\"\r\n" +
				"\t\t\t\t\t\t\t\tORDER BY PIF.\"PI_{0}\"\r\n" +
				"\t\t\t\t\t\t\t\tFOR XML PATH('')\r\n" +
				"\t\t\t\t\t\t\t\t), 1, 2, ''), 500), 'NOT FOUND') "
				, partInstructionName.ToUpper(), assemblyInstanceID);

			results.SelectionFieldName = partInstructionDescription;

			return results;
		}

		/// <summary>
		/// Lists the distinct non-empty values of the named part instruction across the parts of an
		/// assembly instance. The list is sorted, cut to 500 characters, and NOT FOUND when empty.
		/// The name is quoted with single quotes doubled.
		/// </summary>
		private static ViewFieldProcessingResults GetAssemblySequencePartInstructionDescriptionSubquery(
			string partInstructionName, string assemblyInstanceID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			
			results.Success = true;

			string partInstructionDescription = string.Format(
				" ISNULL( LEFT( STUFF((\r\n" +
				"                                                                SELECT ', '+ InstructionValue\r\n" +
				"                                                                FROM PartInstructions WITH (NOLOCK)\r\n" +
				"                                                                INNER JOIN Parts WITH (NOLOCK) ON PartInstructions.PartID = Parts.PartID\r\n" +
				"                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON Parts.PartID = PSEQInner.PartID\r\n" +
				"                                                                WHERE PartInstructions.NAME = '{0}'\r\n" +
				"                                                                    AND PSEQInner.AssemblyInstanceID = {1}\r\n" +
				"                                                                    AND PartInstructions.InstructionValue <> ''\r\n" +
				"                                                                GROUP BY InstructionValue\r\n" +
				"                                                                ORDER BY InstructionValue\r\n" +
				"                                                                FOR XML PATH('')\r\n" +				
				"                                                                ), 1, 2, ''), 500),'NOT FOUND') "
				, EscapeSqlString(partInstructionName), assemblyInstanceID);

			results.SelectionFieldName = partInstructionDescription;

			return results;
		}

		/// <summary>
		/// Same list for the parent assembly. ASInner is the current assembly, and parts are taken
		/// where Parts.ParentAssmID equals ASInner.ParentAssemblyID, so they belong to the parent.
		/// A top-level assembly has a NULL parent, matches nothing and shows NOT FOUND.
		/// </summary>
		private static ViewFieldProcessingResults GetParentAssemblySequencePartInstructionDescriptionSubquery(
			string partInstructionName, string assemblyID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			
			results.Success = true;

			string partInstructionDescription = string.Format(
				" ISNULL( LEFT(STUFF((\r\n" +
				"                                                                SELECT ', '+ InstructionValue\r\n" +
				"                                                                FROM PartInstructions WITH (NOLOCK)\r\n" +
				"                                                                INNER JOIN Parts WITH (NOLOCK) ON Parts.PartID = PartInstructions.PartID\r\n" +
				"                                                                INNER JOIN Assemblies ASInner WITH (NOLOCK) ON ASInner.ParentAssemblyID = Parts.ParentAssmID\r\n" +
				"                                                                WHERE PartInstructions.Name = '{0}'\r\n" +
				"                                                                    AND ASInner.AssemblyID = {1}\r\n" +
				"                                                                    AND PartInstructions.InstructionValue <> ''\r\n" +
				"                                                                GROUP BY InstructionValue\r\n" +
				"                                                                ORDER BY InstructionValue\r\n" +
				"                                                                FOR XML PATH('')\r\n" +
				"                                                                ), 1, 2, ''), 500),'NOT FOUND') "
				, EscapeSqlString(partInstructionName), assemblyID);

			results.SelectionFieldName = partInstructionDescription;

			return results;
		}

		/// <summary>
		/// Same list for the grandparent assembly. Ass2 is the current assembly and Ass1 its
		/// parent, and parts are matched to Ass1.ParentAssemblyID. An assembly fewer than two
		/// levels deep shows NOT FOUND.
		/// </summary>
		private static ViewFieldProcessingResults GetGrandParentAssemblySequencePartInstructionDescriptionSubquery(
			string partInstructionName, string assemblyID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			
			results.Success = true;
			
			string partInstructionDescription = string.Format(
				" ISNULL( LEFT( STUFF((\r\n" +
				"                                                                SELECT ', '+ InstructionValue\r\n" +
				"                                                                FROM PartInstructions WITH (NOLOCK)\r\n" +
				"                                                                INNER JOIN Parts WITH (NOLOCK) ON Parts.PartID = PartInstructions.PartID\r\n" +
				"                                                                INNER JOIN Assemblies Ass1 WITH (NOLOCK) ON Ass1.ParentAssemblyID = Parts.ParentAssmID\r\n" +
				"                                                                INNER JOIN Assemblies Ass2 WITH (NOLOCK) ON Ass1.AssemblyID = Ass2.ParentAssemblyID\r\n" +
				"                                                                WHERE PartInstructions.Name = '{0}' \r\n" +
				"                                                                    AND Ass2.AssemblyID = {1}\r\n" +
				"                                                                    AND PartInstructions.InstructionValue <> ''\r\n" +
				"                                                                GROUP BY InstructionValue\r\n" +
				"                                                                ORDER BY InstructionValue\r\n" +
				"                                                                FOR XML PATH('')\r\n" +
				"                                                                ), 1, 2, ''), 500),'NOT FOUND') "
				, EscapeSqlString(partInstructionName), assemblyID);

			results.SelectionFieldName = partInstructionDescription;

			return results;
		}

		/// <summary>
		/// Reads the alphabetically first value of the named part instruction from any part of any
		/// assembly instance in the window, cut to 500 characters, through an OUTER APPLY. Unlike
		/// the subquery builders it adds a join, and the selection wraps the applied value in
		/// ISNULL so no match shows NOT FOUND.
		/// </summary>
		private static ViewFieldProcessingResults GetAssemblyWindowsPartInstructionDescriptionSubquery(
			ViewField field, string windowID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = "ISNULL(" + resultsTable + ".InstructionValue,'NOT FOUND')";		

			// The join is nested: the AssemblyInstances ON clause binds to Assemblies first, and
			// the combined pair is then joined to PartSequences by the second ON clause. windowID
			// is inserted twice, once in an IS NOT NULL guard and once in the equality.
			string partInstructionDescription = string.Format(
				" OUTER APPLY\r\n" +
				"                    (   SELECT TOP 1 LEFT(PIInner.InstructionValue,500) AS InstructionValue\r\n" +
				"                        FROM PartInstructions PIInner WITH (NOLOCK)\r\n" +
				"                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PIInner.PartID = PSEQInner.PartID\r\n" +
				"                        INNER JOIN Assemblies ASInner WITH (NOLOCK)\r\n" +
				"                        INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON ASInner.AssemblyID = AIInner.AssemblyID \r\n" +
				"                                                                   ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID\r\n" +
				"                        WHERE {0} IS NOT NULL AND ASInner.WindowID = {0}\r\n" +
				"                            AND  PIInner.NAME = '{1}' "
				, windowID, EscapeSqlString(field.BackendName));

			// The same comma rule as elsewhere: a comma after the first position makes an IN list
			// of trimmed names, and otherwise the whole name is one quoted literal.
			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					partInstructionDescription += " AND ASInner.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					partInstructionDescription += " AND ASInner.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			partInstructionDescription += " ORDER BY PIInner.InstructionValue) AS " + resultsTable;
				

			results.AdditionalJoins.Add(partInstructionDescription);
			return results;
		}

		/// <summary>
		/// Wrap version of the window read: it takes the first value from parts of assemblies on
		/// the line item whose WindowID is NULL, with the same 500-character cut and NOT FOUND
		/// fallback.
		/// </summary>
		private static ViewFieldProcessingResults GetAssemblyWrapPartInstructionValueSubquery(
			ViewField field, string lineItemID)
		{
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			results.Success = true;

			string resultsTable = "AI_Table_" + field.Alias;
			results.SelectionFieldName = "ISNULL(" + resultsTable + ".InstructionValue,'NOT FOUND')";		

			string partInstructionValue = string.Format(
				" OUTER APPLY\r\n" +
				"                                              ( SELECT TOP 1 LEFT(PIInner.InstructionValue,500) AS InstructionValue\r\n" +
				"                                                FROM PartInstructions PIInner WITH (NOLOCK)\r\n" +
				"                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PIInner.PartID = PSEQInner.PartID\r\n" +
				"                                                INNER JOIN Assemblies ASInner WITH (NOLOCK)\r\n" +
				"                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON ASInner.AssemblyID = AIInner.AssemblyID ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID \r\n" +
				"                                                WHERE ASInner.WindowID IS NULL\r\n" +
				"                                                    AND PIInner.NAME = '{0}'\r\n" +
				"                                                    AND ASInner.LineItemID = {1} "
				, EscapeSqlString(field.BackendName), lineItemID);

			if(!string.IsNullOrEmpty(field.AssemblyName))
			{
				if(field.AssemblyName.IndexOf(",") > 0)
				{
					partInstructionValue += " AND ASInner.Name IN ('" + EscapeSqlInList(field.AssemblyName) + "')";
				}
				else
				{
					partInstructionValue += " AND ASInner.Name = '" + EscapeSqlString(field.AssemblyName) + "'";
				}
			}

			partInstructionValue += " ORDER BY PIInner.InstructionValue) AS " + resultsTable;
			
			results.AdditionalJoins.Add(partInstructionValue);
			
			return results;
		}

		/// <summary>
		/// Lists the distinct values of the named instruction for one part, filtered by partID and
		/// sorted, cut to 500 characters and NOT FOUND when empty. Of its four parameters, only
		/// partInstructionName and partID appear in the text.
		/// </summary>
		public static string GetAssemblySequencePartInstructionDescriptionByPartSubquery(
			string partInstructionName, string assemblySequenceID, string partCode, string partID)
		{
			string partInstructionDescription = string.Format(
				" ISNULL( LEFT(STUFF((\r\n" +
				"                                                                SELECT ', '+ PIInner.InstructionValue\r\n" +
				"                                               FROM PartInstructions PIInner WITH (NOLOCK)                                                                                                                                " +
				"                                                WHERE PIInner.Name = '{0}'                                                                                                                                         " +
				"                                                                    AND  PIInner.PartID = {1}\r\n" +
				"                                                                GROUP BY PIInner.InstructionValue\r\n" +
				"                                                                ORDER BY PIInner.InstructionValue\r\n" +
				"                                                                FOR XML PATH('')\r\n" +
				"                                                                ), 1, 2, ''),500),'NOT FOUND') "
				, EscapeSqlString(partInstructionName), partID);

			return partInstructionDescription;
		}

		/// <summary>
		/// Entry point for part-instruction fields. The flat table is used only for
		/// CurrentAssembly, so useFlatTable has no effect on other PullFrom values. The other
		/// shapes are chosen by PullFrom. The current, parent and grandparent cases return only a
		/// selection subquery. The window and wrap cases return an OUTER APPLY join plus a
		/// selection. An unlisted PullFrom returns the results object as constructed.
		/// </summary>
		public static ViewFieldProcessingResults ProcessPartInstructionField(
			ViewField field, string partInstructionName, string assemblyInstanceID, 
			string assemblyID, string windowID, string lineItemID, bool useFlatTable)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();

			// partInstructionName is passed separately from field, so the caller decides which
			// name is looked up. The window and wrap builders use field.BackendName instead.
			if(useFlatTable && field.PullFrom == ViewPullFrom.CurrentAssembly)
			{
				results = ViewHelper.GetAssemblySequenceFlatPartInstructionDescriptionSubquery(
					partInstructionName, assemblyInstanceID);
			}
			else
			{
				// The parent and grandparent builders get assemblyID and walk up from it. The
				// current-assembly builder gets the instance ID.
				switch(field.PullFrom)
				{
					case ViewPullFrom.CurrentAssembly:
						results = ViewHelper.GetAssemblySequencePartInstructionDescriptionSubquery(
							partInstructionName, assemblyInstanceID);
						break;
					case ViewPullFrom.ParentAssembly:
						results = ViewHelper.GetParentAssemblySequencePartInstructionDescriptionSubquery(
							partInstructionName, assemblyID);
						break;
					case ViewPullFrom.GrandParentAssembly:
						results = ViewHelper.GetGrandParentAssemblySequencePartInstructionDescriptionSubquery(
							partInstructionName, assemblyID);
						break;
					case ViewPullFrom.CurrentWindow:
						results = ViewHelper.GetAssemblyWindowsPartInstructionDescriptionSubquery(
							field, windowID);
						break;
					case ViewPullFrom.CurrentWrap:
						results = ViewHelper.GetAssemblyWrapPartInstructionValueSubquery(
							field, lineItemID);
						break;
				}
			}

			return results;
		}

		/// <summary>
		/// Returns only the selection text for a purchased-part field. The part code and assembly
		/// name are escaped once here, so the three helpers insert them between single quotes as
		/// they are. The helpers' Success value is dropped. A PullFrom other than the three listed
		/// returns the SelectionFieldName of a freshly built results object.
		/// </summary>
		public static string ProcessPurchasedPartField(ViewField field, 
			string assemblyInstanceID, string windowID, string workOrderID)
		{
			ViewFieldProcessingResults result = new ViewFieldProcessingResults();

			// Only CurrentAssembly, CurrentWindow and CurrentWrap are handled; the assembly case
			// has no assembly name filter.
			switch(field.PullFrom)
			{
				case ViewPullFrom.CurrentAssembly:
					result = ProcessPurchasedPartFieldForAssembly(field, assemblyInstanceID, EscapeSqlString(field.PartCode));
					break;
				case ViewPullFrom.CurrentWindow:
					result = ProcessPurchasedPartFieldForWindow(field, windowID, 
						EscapeSqlString(field.PartCode), EscapeSqlString(field.AssemblyName));
					break;
				case ViewPullFrom.CurrentWrap:
					result = ProcessPurchasedPartFieldForWrap(field, workOrderID, 
						EscapeSqlString(field.PartCode), EscapeSqlString(field.AssemblyName));
					break;
			}

			// Callers that need to know whether a value was produced must check this string
			// themselves.
			return result.SelectionFieldName;
		}

		/// <summary>
		/// Builds the purchased-part expression for one assembly instance. Status gives a single
		/// status code. Quantity and ReceivedQuantity list one entry per purchased part. Purchase
		/// order number, part number and description list distinct values. A non-empty part code
		/// limits every form to parts with that code. Only the Status case sets Success, and an
		/// unlisted field type leaves SelectionFieldName as constructed.
		/// </summary>
		private static ViewFieldProcessingResults ProcessPurchasedPartFieldForAssembly(ViewField field, string assemblyInstanceID, string partCode)
		{
			ViewFieldProcessingResults returnValue = new ViewFieldProcessingResults();
			string selectPart = string.Empty;

			switch(field.PurchasedPartViewFieldType)
			{
				case PurchasedPartViewFieldType.Status:
					returnValue.Success = true;
					// The CASE tests are applied in order. With no rows the SUMs are NULL but
					// COUNT is 0, so the first test returns NULL before any NULL comparison. Codes
					// 0 and 3 count together as NoneCount. Example: one part with status 1 and one
					// with status 2 gives Total 2, Ordered 1, Received 1; none of the all-equal
					// tests hold, Received > 0, so the result is '4'. Statuses 0 and 1 give '1'.
					selectPart = @" (SELECT CASE 
                                                WHEN TotalCount = 0                                     THEN    NULL
                                                WHEN TotalCount = NoneCount                             THEN    '0'
                                                WHEN TotalCount = OrderedCount                          THEN    '1'
                                                WHEN TotalCount = ReceivedCount                         THEN    '2'
                                                WHEN ReceivedCount > 0 OR PartiallyReceivedCount > 0    THEN    '4'
                                                WHEN OrderedCount > 0                                   THEN    '1'
                                                ELSE                                                            '0'
                                                END AS Result
                                        FROM (
                                                SELECT SUM(CASE WHEN PPInner.STATUS = 0 OR PPInner.STATUS = 3 THEN 1 ELSE 0 END) AS NoneCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 1 THEN 1 ELSE 0 END) AS OrderedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 2 THEN 1 ELSE 0 END) AS ReceivedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 4 THEN 1 ELSE 0 END) AS PartiallyReceivedCount
                                                        ,COUNT(1)                                            AS TotalCount
                                                FROM PurchasedParts PPInner WITH (NOLOCK)
                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                WHERE PSEQInner.AssemblyInstanceID = " + assemblyInstanceID;
					// The part code was escaped by ProcessPurchasedPartField and is inserted
					// directly between quotes.
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					selectPart += @"             ) CountTemp) ";
					returnValue.SelectionFieldName = selectPart;
					break;

				// The enum member name is written in as the column, so Quantity reads
				// PPInner.Quantity and ReceivedQuantity reads PPInner.ReceivedQuantity. Parts with
				// status 3 are excluded. There is no GROUP BY, so equal quantities repeat, and
				// there is no ISNULL, so no parts gives NULL.
				case PurchasedPartViewFieldType.Quantity:
				case PurchasedPartViewFieldType.ReceivedQuantity:
					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ CONVERT(VARCHAR, PPInner.{0})
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        WHERE PSEQInner.AssemblyInstanceID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)",
						field.PurchasedPartViewFieldType, assemblyInstanceID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					selectPart += @"                     FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
				// The three types share one query and differ only in the listed expression. The
				// inner joins to PurchasedPartsGroups and PurchaseOrders drop purchased parts not
				// placed on an order. The PartNumber and PartDescription expressions use ISNULL to
				// '' so a missing value still forms a group.
				case PurchasedPartViewFieldType.PurchaseOrderNumber:
				case PurchasedPartViewFieldType.PartNumber:
				case PurchasedPartViewFieldType.PartDescription:
					string tempFieldName = string.Empty;
					if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PurchaseOrderNumber)
					{
						tempFieldName = " CONVERT(VARCHAR, POInner.PurchaseOrderNumber) ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartNumber)
					{
						tempFieldName = " ISNULL(PTInner.Code, '') ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartDescription)
					{
						tempFieldName = " ISNULL(PPGInner.[Description], '') ";
					}

					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ {0}
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                        INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                        WHERE PSEQInner.AssemblyInstanceID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)", tempFieldName, assemblyInstanceID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					// Grouping by the listed expression itself removes duplicate values before FOR
					// XML PATH joins them.
					selectPart += "                     GROUP BY " + tempFieldName + @"
                                                        FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
			}

			return returnValue;
		}

		/// <summary>
		/// Window version of the purchased-part expressions. Part sequences are reached through
		/// their assembly instances and assemblies and filtered by WindowID. Both a part code and
		/// an assembly name can narrow the set, each only when non-empty. The three result shapes
		/// and the Status rules are the same as for a single instance.
		/// </summary>
		private static ViewFieldProcessingResults ProcessPurchasedPartFieldForWindow(ViewField field, string windowID, string partCode, string assemblyName)
		{
			string selectPart = string.Empty;
			ViewFieldProcessingResults returnValue = new ViewFieldProcessingResults();

			switch(field.PurchasedPartViewFieldType)
			{
				case PurchasedPartViewFieldType.Status:
					returnValue.Success = true;
					selectPart = @" (SELECT CASE 
                                                WHEN TotalCount = 0                                     THEN    NULL
                                                WHEN TotalCount = NoneCount                             THEN    '0'
                                                WHEN TotalCount = OrderedCount                          THEN    '1'
                                                WHEN TotalCount = ReceivedCount                         THEN    '2'
                                                WHEN ReceivedCount > 0 OR PartiallyReceivedCount > 0    THEN    '4'
                                                WHEN OrderedCount > 0                                   THEN    '1'
                                                ELSE                                                            '0'
                                                END AS Result
                                        FROM (
                                                SELECT SUM(CASE WHEN PPInner.STATUS = 0 OR PPInner.STATUS = 3 THEN 1 ELSE 0 END) AS NoneCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 1 THEN 1 ELSE 0 END) AS OrderedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 2 THEN 1 ELSE 0 END) AS ReceivedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 4 THEN 1 ELSE 0 END) AS PartiallyReceivedCount
                                                        ,COUNT(1)                                            AS TotalCount   
                                                FROM PurchasedParts PPInner WITH (NOLOCK)
                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                WHERE ASInner.WindowID = " + windowID;
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					// The assembly name is matched exactly, with no comma list handling, unlike
					// the instruction builders.
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += @"             ) CountTemp) ";
					returnValue.SelectionFieldName = selectPart;
					break;

				case PurchasedPartViewFieldType.Quantity:
				case PurchasedPartViewFieldType.ReceivedQuantity:
					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ CONVERT(VARCHAR, PPInner.{0})
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                        INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                        WHERE ASInner.WindowID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)", field.PurchasedPartViewFieldType, windowID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += @"                     FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
				case PurchasedPartViewFieldType.PurchaseOrderNumber:
				case PurchasedPartViewFieldType.PartNumber:
				case PurchasedPartViewFieldType.PartDescription:
					string tempFieldName = string.Empty;
					if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PurchaseOrderNumber)
					{
						tempFieldName = " CONVERT(VARCHAR, POInner.PurchaseOrderNumber) ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartNumber)
					{
						tempFieldName = " ISNULL(PTInner.Code, '') ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartDescription)
					{
						tempFieldName = " ISNULL(PPGInner.[Description], '') ";
					}

					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ {0}
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                        INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                        INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                        INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                        WHERE ASInner.WindowID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)", tempFieldName, windowID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += "                     GROUP BY " + tempFieldName + @"
                                                        FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
			}

			return returnValue;
		}

		/// <summary>
		/// Wrap version: the same expressions, filtered to assembly instances on one work order
		/// through an extra WorkOrders join. The join only confirms the work order exists, since
		/// the filter is on its WorkOrderID.
		/// </summary>
		private static ViewFieldProcessingResults ProcessPurchasedPartFieldForWrap(ViewField field, string workOrderID, string partCode, string assemblyName)
		{
			ViewFieldProcessingResults returnValue = new ViewFieldProcessingResults();
			string selectPart = string.Empty;

			switch(field.PurchasedPartViewFieldType)
			{
				case PurchasedPartViewFieldType.Status:
					returnValue.Success = true;
					selectPart = @" (SELECT CASE 
                                                WHEN TotalCount = 0                                     THEN    NULL
                                                WHEN TotalCount = NoneCount                             THEN    '0'
                                                WHEN TotalCount = OrderedCount                          THEN    '1'
                                                WHEN TotalCount = ReceivedCount                         THEN    '2'
                                                WHEN ReceivedCount > 0 OR PartiallyReceivedCount > 0    THEN    '4'
                                                WHEN OrderedCount > 0                                   THEN    '1'
                                                ELSE                                                            '0'
                                                END AS Result
                                        FROM (
                                                SELECT SUM(CASE WHEN PPInner.STATUS = 0 OR PPInner.STATUS = 3 THEN 1 ELSE 0 END) AS NoneCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 1 THEN 1 ELSE 0 END) AS OrderedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 2 THEN 1 ELSE 0 END) AS ReceivedCount
                                                        ,SUM(CASE WHEN PPInner.STATUS = 4 THEN 1 ELSE 0 END) AS PartiallyReceivedCount
                                                        ,COUNT(1)                                            AS TotalCount  
                                                FROM PurchasedParts PPInner WITH (NOLOCK)
                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                INNER JOIN WorkOrders WOInner WITH (NOLOCK) ON AIInner.WorkOrderID = WOInner.WorkOrderID
                                                WHERE WOInner.WorkOrderID = " + workOrderID;
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += @"             ) CountTemp) ";
					returnValue.SelectionFieldName = selectPart;
					break;

				case PurchasedPartViewFieldType.Quantity:
				case PurchasedPartViewFieldType.ReceivedQuantity:
					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ CONVERT(VARCHAR, PPInner.{0})
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                        INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                        INNER JOIN WorkOrders WOInner WITH (NOLOCK) ON AIInner.WorkOrderID = WOInner.WorkOrderID
                                                        WHERE WOInner.WorkOrderID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)", field.PurchasedPartViewFieldType, workOrderID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += @"                     FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
				case PurchasedPartViewFieldType.PurchaseOrderNumber:
				case PurchasedPartViewFieldType.PartNumber:
				case PurchasedPartViewFieldType.PartDescription:
					string tempFieldName = string.Empty;
					if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PurchaseOrderNumber)
					{
						tempFieldName = " CONVERT(VARCHAR, POInner.PurchaseOrderNumber) ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartNumber)
					{
						tempFieldName = " ISNULL(PTInner.Code, '') ";
					}
					else if(field.PurchasedPartViewFieldType == PurchasedPartViewFieldType.PartDescription)
					{
						tempFieldName = " ISNULL(PPGInner.[Description], '') ";
					}

					selectPart = String.Format(@" STUFF((
                                                        SELECT ', '+ {0}
                                                        FROM PurchasedParts PPInner WITH (NOLOCK)
                                                        INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.PartSequenceID = PPInner.PartSequenceID
                                                        INNER JOIN Parts PTInner WITH (NOLOCK) ON PTInner.PartID = PSEQInner.PartID
                                                        INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                        INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                        INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                        INNER JOIN [Assemblies] ASInner WITH (NOLOCK) ON AIInner.AssemblyID = ASInner.AssemblyID
                                                        INNER JOIN WorkOrders WOInner WITH (NOLOCK) ON AIInner.WorkOrderID = WOInner.WorkOrderID
                                                        WHERE WOInner.WorkOrderID = {1}
                                                            AND PPInner.[Status] <> CAST(3 AS TINYINT)", tempFieldName, workOrderID);
					if(!string.IsNullOrEmpty(partCode))
					{
						selectPart += " AND PTInner.Code = '" + partCode + "'";
					}
					if(!string.IsNullOrEmpty(assemblyName))
					{
						selectPart += " AND ASInner.NAME = '" + assemblyName + "'";
					}
					selectPart += "                     GROUP BY " + tempFieldName + @"
                                                        FOR XML PATH('')
                                                        ), 1, 2, '') ";
					returnValue.SelectionFieldName = selectPart;
					break;
			}

			return returnValue;
		}

		/// <summary>
		/// Returns a text status over an assembly's special-order parts. PurchasedParts is joined
		/// with LEFT OUTER JOIN, so a part sequence never purchased still counts, as None through
		/// ISNULL. An assembly with no special-order part sequences gives 'NOT FOUND'. Example: one
		/// sequence without a purchase and one with status 1 gives Total 2, None 1, Ordered 1, so
		/// no all-equal test holds, Received is 0, and the result is 'Some Ordered'.
		/// </summary>
		public static string GetAssemblyPartSpecialOrderStatusDescriptionSubquery(string assemblyID)
		{
			string description = string.Format(
				@" (SELECT CASE 
                                                        WHEN TotalCount = 0 THEN             'NOT FOUND'
                                                        WHEN TotalCount = NoneCount THEN     'None'
                                                        WHEN TotalCount = OrderedCount THEN  'All Ordered'
                                                        WHEN TotalCount = ReceivedCount THEN 'All Received'
                                                        WHEN ReceivedCount > 0 THEN          'Some Received'
                                                        ELSE                                 'Some Ordered'
                                                        END AS Result
                                                FROM (
                                                         SELECT SUM(CASE WHEN ISNULL(PurchasedParts.STATUS, 0) = 0 THEN 1 ELSE 0 END) AS NoneCount
                                                               ,SUM(CASE WHEN PurchasedParts.STATUS = 1 THEN 1 ELSE 0 END)       AS OrderedCount
                                                               ,SUM(CASE WHEN PurchasedParts.STATUS =2 THEN 1 ELSE 0 END)        AS ReceivedCount
                                                               ,COUNT(1)                                                         AS TotalCount
                                                        FROM PartSequences WITH (NOLOCK)
                                                        LEFT OUTER JOIN PurchasedParts WITH (NOLOCK) ON PartSequences.PartSequenceID = PurchasedParts.PartSequenceID
                                                        INNER JOIN Parts WITH (NOLOCK) ON Parts.PartID = PartSequences.PartID
                                                        INNER JOIN Assemblies ASInner WITH (NOLOCK) ON ASInner.AssemblyID = Parts.ParentAssmID
                                                        WHERE Parts.SpecialOrder = 1
                                                            AND ASInner.AssemblyID = {0}
                                                     ) CountTemp) "
				,assemblyID);

			return description;
		}

		/// <summary>
		/// Same text status, but counted on the part sequences' own Status column instead of their
		/// purchased parts. Each special-order part sequence of the assembly's parts counts once,
		/// and a NULL status counts as None.
		/// </summary>
		public static string GetAssemblyPartSequenceSpecialOrderStatusDescriptionSubquery(string assemblyID)
		{
			string assssemblyPartSequenceSpecialOrderPartStatus = string.Format(
				@" (SELECT CASE 
                                                            WHEN TotalCount = 0 THEN             'NOT FOUND'
                                                            WHEN TotalCount = NoneCount THEN     'None'
                                                            WHEN TotalCount = OrderedCount THEN  'All Ordered'
                                                            WHEN TotalCount = ReceivedCount THEN 'All Received'
                                                            WHEN ReceivedCount > 0 THEN          'Some Received'
                                                            ELSE                                 'Some Ordered'
                                                            END AS Result
                                                    FROM (
                                                              SELECT SUM(CASE WHEN ISNULL(PSEQInner.STATUS, 0) = 0 THEN 1 ELSE 0 END)   AS NoneCount
                                                                    ,SUM(CASE WHEN PSEQInner.STATUS = 1 THEN 1 ELSE 0 END)              AS OrderedCount
                                                                    ,SUM(CASE WHEN PSEQInner.STATUS =2 THEN 1 ELSE 0 END)               AS ReceivedCount
                                                                    ,COUNT(1)                                                           AS TotalCount
                                                            FROM PartSequences PSEQInner WITH (NOLOCK)
                                                            INNER JOIN Parts WITH (NOLOCK) on Parts.PartID = PSEQInner.PartID 
                                                            INNER JOIN Assemblies AsInner WITH (NOLOCK) on AsInner.AssemblyID = Parts.ParentAssmID 
                                                            WHERE AsInner.AssemblyID = {0} AND Parts.SpecialOrder = 1
                                                            ) CountTemp
                                                    ) "
				,assemblyID);

			return assssemblyPartSequenceSpecialOrderPartStatus;

		}

		/// <summary>
		/// Lists the distinct purchase order numbers for one part sequence, sorted by the numeric
		/// column before conversion, or an empty string when none.
		/// </summary>
		public static string GetPONumbersBasedOnSpecialOrderPartsForPartSequenceSubquery(string partSequenceID)
		{
			string pONumber = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ CONVERT(VARCHAR, POInner.PurchaseOrderNumber)
                                                                FROM PartSequences PSeqInner WITH(NOLOCK)
                                                                INNER JOIN PurchasedParts PPInner WITH(NOLOCK) ON PPInner.PartSequenceID = PSeqInner.PartSequenceID
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH(NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                                INNER JOIN PurchaseOrders POInner WITH(NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                                WHERE PSeqInner.PartSequenceID = {0}
                                                                GROUP BY POInner.PurchaseOrderNumber
                                                                ORDER BY POInner.PurchaseOrderNumber
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);

			return pONumber;
		}

		/// <summary>
		/// Lists distinct purchase order numbers across every part sequence of every assembly
		/// instance on the line item, in the same sorted form.
		/// </summary>
		public static string GetPONumbersBasedOnSpecialOrderPartsForLineItemSubquery(string lineItemID)
		{
			string pONumber = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ CONVERT(VARCHAR, POInner.PurchaseOrderNumber)
                                                                FROM Assemblies ASSMInner WITH (NOLOCK)
                                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON AIInner.AssemblyID = ASSMInner.AssemblyID
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                                INNER JOIN PurchasedParts PPInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                                INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                                WHERE ASSMInner.LineItemID = {0}
                                                                GROUP BY POInner.PurchaseOrderNumber
                                                                ORDER BY POInner.PurchaseOrderNumber
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,lineItemID);

			return pONumber;

		}

		/// <summary>
		/// Lists the distinct, name-sorted vendors of the purchase orders covering one part
		/// sequence, or an empty string.
		/// </summary>
		public static string GetPOVendorBasedOnSpecialOrderPartsForPartSequenceSubquery(string partSequenceID)
		{
			string vendor = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ VInner.Name
                                                                FROM PartSequences PSEQInner WITH (NOLOCK)
                                                                INNER JOIN PurchasedParts PPInner WITH( NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                                INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                                INNER JOIN Vendors VInner WITH (NOLOCK) ON VInner.VendorID = POInner.VendorID
                                                                WHERE PSEQInner.PartSequenceID = {0}
                                                                GROUP BY VInner.Name 
                                                                ORDER BY VInner.Name 
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);

			return vendor;
		}

		/// <summary>
		/// Same vendor list across all part sequences of the line item's assembly instances.
		/// </summary>
		public static string GetPOVendorBasedOnSpecialOrderPartsForLineItemSubquery(string lineItemID)
		{
			string vendor = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ VInner.Name
                                                                FROM Assemblies ASSMInner WITH (NOLOCK)
                                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON AIInner.AssemblyID = ASSMInner.AssemblyID
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                                INNER JOIN PurchasedParts PPInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchasedPartsGroupsID = PPInner.PurchasedPartsGroupsID
                                                                INNER JOIN PurchaseOrders POInner WITH (NOLOCK) ON POInner.PurchaseOrderID = PPGInner.PurchaseOrderID
                                                                INNER JOIN Vendors VInner WITH (NOLOCK) ON VInner.VendorID = POInner.VendorID
                                                                WHERE ASSMInner.LineItemID = {0}
                                                                GROUP BY VInner.Name
                                                                ORDER BY VInner.Name
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,lineItemID);

			return vendor;
		}

		/// <summary>
		/// Lists distinct actual received dates as style 101 text. Grouping is on the formatted
		/// text, so two receipts on the same day give one entry. A NULL date forms its own group
		/// whose text is NULL and adds nothing to the list. There is no ORDER BY, so the list order
		/// is not fixed.
		/// </summary>
		public static string GetPartActualReceivedDateBasedOnSpecialOrderedPartsForPartSequenceSubquery(string partSequenceID)
		{
			string actualReceivedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ Convert(varchar, PPInner.ActualReceivedDate, 101)
                                                                FROM PurchasedParts PPInner WITH (NOLOCK) 
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                WHERE PSEQInner.PartSequenceID = {0}
                                                                GROUP BY Convert(varchar, PPInner.ActualReceivedDate, 101)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);

			return actualReceivedDate;
		}

		/// <summary>
		/// Same received-date list across the line item's part sequences.
		/// </summary>
		public static string GetPartActualReceivedDateBasedOnSpecialOrderedPartsForLineItemSubquery(string lineItemID)
		{
			string actualReceivedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ Convert(varchar, PPInner.ActualReceivedDate, 101)
                                                                FROM Assemblies ASSMInner WITH (NOLOCK)
                                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON AIInner.AssemblyID = ASSMInner.AssemblyID
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                                INNER JOIN PurchasedParts PPInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                WHERE ASSMInner.LineItemID = {0}
                                                                GROUP BY Convert(varchar, PPInner.ActualReceivedDate, 101)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,lineItemID);
			return actualReceivedDate;
		}

		/// <summary>
		/// Lists distinct last received dates for one part sequence in style 101, built like the
		/// actual received list.
		/// </summary>
		public static string GetPartLastReceivedDateBasedOnSpecialOrderedPartsForPartSequenceSubquery(string partSequenceID)
		{
			string lastReceivedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ Convert(varchar, PPInner.LastReceivedDate, 101)
                                                                FROM PurchasedParts PPInner WITH (NOLOCK) 
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                WHERE PSEQInner.PartSequenceID = {0}
                                                                GROUP BY Convert(varchar, PPInner.LastReceivedDate, 101)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);

			return lastReceivedDate;
		}

		/// <summary>
		/// Same last received list across the line item's part sequences.
		/// </summary>
		public static string GetPartLastReceivedDateBasedOnSpecialOrderedPartsForLineItemSubquery(string lineItemID)
		{
			string lastReceivedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ Convert(varchar, PPInner.LastReceivedDate, 101)
                                                                FROM Assemblies ASSMInner WITH (NOLOCK)
                                                                INNER JOIN AssemblyInstances AIInner WITH (NOLOCK) ON AIInner.AssemblyID = ASSMInner.AssemblyID
                                                                INNER JOIN PartSequences PSEQInner WITH (NOLOCK) ON PSEQInner.AssemblyInstanceID = AIInner.AssemblyInstanceID
                                                                INNER JOIN PurchasedParts PPInner WITH (NOLOCK) ON PPInner.PartSequenceID = PSEQInner.PartSequenceID
                                                                WHERE ASSMInner.LineItemID = {0}
                                                                GROUP BY Convert(varchar, PPInner.LastReceivedDate, 101)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,lineItemID);

			return lastReceivedDate;
		}

		/// <summary>
		/// Lists distinct purchase order expected dates for one part sequence. Style 1 gives
		/// mm/dd/yy, which fits exactly in varchar(8).
		/// </summary>
		public static string GetPOExpectedDateBasedOnSpecialOrderedPartsForPartSequenceSubquery(string partSequenceID)
		{
			string expectedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ CONVERT(varchar(8),POInner.ExpectedDate,1)
                                                                FROM PurchaseOrders POInner WITH (NOLOCK) 
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH(NOLOCK) ON PPGInner.PurchaseOrderID = POInner.PurchaseOrderID
                                                                INNER JOIN PurchasedParts PPInner WITH(NOLOCK) ON PPInner.PurchasedPartsGroupsID = PPGInner.PurchasedPartsGroupsID
                                                                INNER JOIN PartSequences PSeqInner WITH (NOLOCK) ON PSeqInner.PartSequenceID = PPInner.PartSequenceID 
                                                                WHERE PSeqInner.PartSequenceID = {0}
                                                                GROUP BY CONVERT(varchar(8),POInner.ExpectedDate,1)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);
			return expectedDate;
		}

		/// <summary>
		/// Same as the expected-date list but for purchase dates, also in style 1 form.
		/// </summary>
		public static string GetPOPurchaseDateBasedOnSpecialOrderedPartsForPartSequenceSubquery(string partSequenceID)
		{
			string purchaseDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ CONVERT(varchar(8),POInner.PurchaseDate,1)
                                                                FROM PurchaseOrders POInner WITH (NOLOCK) 
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH(NOLOCK) ON PPGInner.PurchaseOrderID = POInner.PurchaseOrderID
                                                                INNER JOIN PurchasedParts PPInner WITH(NOLOCK) ON PPInner.PurchasedPartsGroupsID = PPGInner.PurchasedPartsGroupsID
                                                                INNER JOIN PartSequences PSeqInner WITH (NOLOCK) ON PSeqInner.PartSequenceID = PPInner.PartSequenceID 
                                                                WHERE PSeqInner.PartSequenceID = {0}
                                                                GROUP BY CONVERT(varchar(8),POInner.PurchaseDate,1)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,partSequenceID);

			return purchaseDate;
		}

		/// <summary>
		/// Expected dates across every part sequence of the line item's assembly instances. The
		/// path runs from purchase orders down through groups, purchased parts, part sequences,
		/// instances and assemblies.
		/// </summary>
		public static string GetPOExpectedDateBasedOnSpecialOrderedPartsForLineItemSubquery(string lineItemID)
		{
			string expectedDate = string.Format(
				@" ISNULL( STUFF((
                                                                SELECT ', '+ CONVERT(varchar(8),POInner.ExpectedDate,1)
                                                                FROM PurchaseOrders POInner WITH (NOLOCK)
                                                                INNER JOIN PurchasedPartsGroups PPGInner WITH (NOLOCK) ON PPGInner.PurchaseOrderID = POInner.PurchaseOrderID
                                                                INNER JOIN PurchasedParts PPInner WITH (NOLOCK) ON PPInner.PurchasedPartsGroupsID = PPGInner.PurchasedPartsGroupsID
                                                                INNER JOIN PartSequences PSeqInner WITH (NOLOCK) ON PSeqInner.PartSequenceID = PPInner.PartSequenceID
                                                                INNER JOIN AssemblyInstances AI WITH (NOLOCK) ON AI.AssemblyInstanceID = PSeqInner.AssemblyInstanceID
                                                                INNER JOIN Assemblies ASSM WITH (NOLOCK) ON ASSM.AssemblyID = AI.AssemblyID
                                                                WHERE ASSM.LineItemID = {0}
                                                                GROUP BY CONVERT(varchar(8),POInner.ExpectedDate,1)
                                                                FOR XML PATH('')
                                                                ), 1, 2, ''),'')"
				,lineItemID);
			return expectedDate;
		}

		/// <summary>
		/// OUTER APPLY form of the scheduler field builder, used for SmallResultSet. Each applied
		/// subquery is correlated to the outer row's work order, assembly, window or instance and
		/// keeps TOP 1 by the same sort as the LEFT JOIN form. The same CASE selections therefore
		/// pick the same value. Unlike the LEFT JOIN form, every Unrelated* type here uses the
		/// WorkOrderMatch prefix.
		/// </summary>
		private static ViewFieldProcessingResults ProcessAssemblyToMasterScheduleFieldAsOuterApply(ViewField field, 
			string workOrderIDField, string assemblyInstanceIDField, string assemblyIDField,
			string sourceWindow)
		{
			// Build the necessary results
			ViewFieldProcessingResults results = new ViewFieldProcessingResults();
			if(field.DBTable != ViewFieldDBTable.AssemblyToMasterSchedule) 
			{
				return results;
			}

			results.Success = true;

			string alias = field.Alias;
			string resultsTable = string.Empty;

            string resultsTableAndColumn;
            string partitionSort;
            string resultsTable2;

			// The cases mirror the LEFT JOIN builder: related types add an assembly match and a
			// window or directly-related fallback, Unrelated* types add one work order match, and
			// Bin and Cart start from the instance.
			switch(field.SchedulerFieldType)
			{
				case SchedulerFieldType.Status:
                    resultsTableAndColumn = "RelatedAMS.Status";
					partitionSort = resultsTableAndColumn + " ASC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));
                    
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Status ASC", workOrderIDField, assemblyIDField, false));
                    }

                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Status ELSE " + resultsTable2 + ".Status END";
					break;
				case SchedulerFieldType.StartDate:
                    resultsTableAndColumn = "RelatedAMS.StartDate";
                    partitionSort = resultsTableAndColumn + " DESC";
					
                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "StartDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar, CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".StartDate ELSE " + resultsTable2 + ".StartDate END, 101)";
					break;

				case SchedulerFieldType.PaperWorkDate:
                    resultsTableAndColumn = "RelatedAMS.PaperworkDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "PaperworkDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".PaperworkDate ELSE " + resultsTable2 + ".PaperworkDate END, 101)";
					break;
				case SchedulerFieldType.MachineDate:
                    resultsTableAndColumn = "RelatedAMS.MachineDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "MachineDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".MachineDate ELSE " + resultsTable2 + ".MachineDate END, 101)";
					break;
				case SchedulerFieldType.LabelDate:
                    resultsTableAndColumn = "RelatedAMS.LabelDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));

                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "LabelDate DESC", workOrderIDField, assemblyIDField, false));
                    }

					results.SelectionFieldName = "Convert(varchar,CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".LabelDate ELSE " + resultsTable2 + ".LabelDate END, 101)";
					break;
				case SchedulerFieldType.BatchOrder:
                    resultsTableAndColumn = "RelatedAMS.BatchOrder";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, false));
                    
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "BatchOrder DESC", 
                            workOrderIDField, assemblyIDField, false));
                    }
                    
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".BatchOrder ELSE " + resultsTable2 + ".BatchOrder END";

                    break;
				case SchedulerFieldType.BatchNumber:
                    resultsTableAndColumn = "RelatedBatches.Name";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnAssemblyForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, assemblyIDField, true));
                    
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, true));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Name DESC", 
                            workOrderIDField, assemblyIDField, true));
                    }

					results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Name ELSE " + resultsTable2 + ".Name END";

					break;

                // Unrelated types read the single applied result directly, so no RowNumber is
                // needed for them.
                case SchedulerFieldType.UnrelatedScheduleStatus:
                    resultsTableAndColumn = "RelatedAMS.Status";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = resultsTable + ".Status";
                    break;

                case SchedulerFieldType.UnrelatedLabelDate:
                    resultsTableAndColumn = "RelatedAMS.LabelDate";
                    partitionSort = resultsTableAndColumn + " DESC";
                    
                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, 
                        workOrderIDField, false));

                    results.SelectionFieldName = "Convert(varchar," + resultsTable + ".LabelDate, 101)";
                    break;

                case SchedulerFieldType.UnrelatedMachineDate:
                    resultsTableAndColumn = "RelatedAMS.MachineDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = "Convert(varchar," + resultsTable + ".MachineDate, 101)";
                    break;

                case SchedulerFieldType.UnrelatedStartDate:
                    resultsTableAndColumn = "RelatedAMS.StartDate";
                    partitionSort = resultsTableAndColumn + " DESC";
                     
                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn,
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = "Convert(varchar," + resultsTable + ".StartDate, 101)";
                    break;

				case SchedulerFieldType.UnrelatedPaperWorkDate:
                    resultsTableAndColumn = "RelatedAMS.PaperworkDate";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn,
                        partitionSort, workOrderIDField, false));

					results.SelectionFieldName = "Convert(varchar," + resultsTable + ".PaperworkDate, 101)";
					break;

                case SchedulerFieldType.UnrelatedBatchOrder:
                    resultsTableAndColumn = "RelatedAMS.BatchOrder";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));

                    results.SelectionFieldName = resultsTable + ".BatchOrder";

                    break;
                case SchedulerFieldType.UnrelatedBatchnumber:
                    resultsTableAndColumn = "RelatedBatches.Name";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, true));

                    results.SelectionFieldName = resultsTable + ".Name";

                    break;

                case SchedulerFieldType.UnrelatedBin:
                    resultsTableAndColumn = "RelatedAI.Bin";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));
                    results.SelectionFieldName = resultsTable + ".Bin";
 
                    break;
                case SchedulerFieldType.UnrelatedCart:
                    resultsTableAndColumn = "RelatedAI.Cart";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_WorkOrderMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnWorkOrderForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, 
                        partitionSort, workOrderIDField, false));
                    results.SelectionFieldName = resultsTable + ".Cart";
 
                    break;

                // As in the LEFT JOIN form, Bin and Cart look up the exact instance first and use
                // the window or directly-related result only when that instance has no schedule
                // row.
                case SchedulerFieldType.Bin:
                    resultsTableAndColumn = "RelatedAI.Bin";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnInstanceForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, assemblyInstanceIDField));
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Bin DESC", 
                            workOrderIDField, assemblyIDField, false));
                    }
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Bin ELSE " + resultsTable2 + ".Bin END";
 
                    break;
                case SchedulerFieldType.Cart:
                    resultsTableAndColumn = "RelatedAI.Cart";
                    partitionSort = resultsTableAndColumn + " DESC";

                    resultsTable = ViewHelper.c_ATMS_AssemblyMatchTable + alias;
                    results.AdditionalJoins.Add(OuterApplyOnInstanceForATMS(resultsTable, field.ScheduleID, resultsTableAndColumn, partitionSort, assemblyInstanceIDField));
                    if(!field.DirectlyRelatedAssembliesOnly)
                    {
                        resultsTable2 = ViewHelper.c_ATMS_WindowMatchTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnWindowForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, partitionSort, workOrderIDField, sourceWindow, false));
                    }
                    else
                    {
                        resultsTable2 = ViewHelper.c_ATMS_DirectlyRelatedTable + alias;
                        results.AdditionalJoins.Add(OuterApplyOnDirectlyRelatedAssembliesForATMS(resultsTable2, field.ScheduleID, resultsTableAndColumn, "Cart DESC", workOrderIDField, assemblyIDField, false));
                    }
                    results.SelectionFieldName = "CASE " + resultsTable + ".RowNumber WHEN 1 THEN " + resultsTable + ".Cart ELSE " + resultsTable2 + ".Cart END";

                    break;

				default:
					results.Success = false;
					break;
			}

			return results;
		}

        // Query written for improving large result sets
        private static string OuterApplyOnAssemblyForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, string assemblyIDField, bool includeBatches)
        {
            // Correlated version of the assembly match. The subquery filters to the outer work
            // order and assembly, orders by partitionSort and keeps TOP 1. ROW_NUMBER over the
            // same order numbers that row 1, so RowNumber is 1 when a row exists and NULL when
            // OUTER APPLY finds nothing. That keeps the caller's CASE working as in the LEFT JOIN
            // form.
            string additionalJoins = " OUTER APPLY (   SELECT TOP 1 " 
                                    + resultsTableAndColumn 
                                    + " ,ROW_NUMBER() OVER(ORDER BY " 
                                    + partitionSort + ") RowNumber "
                                    + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                    + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                    + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                    + "INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) "
                                    + "   ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
									+ (includeBatches == true? 
										" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
										+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                    + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                    + " AND (RelatedAI.Reject = 0) AND RelatedAI.WorkOrderID = " + workOrderIDField
                                    + " AND RelatedAssemblies.AssemblyID = " + assemblyIDField
                                    + " ORDER BY " + partitionSort
                                    + ") AS "
                                    + resultsTable;

            return additionalJoins;
        }

        /// <summary>
        /// Correlated window match. It has no RowNumber column, because the caller's CASE only
        /// reads RowNumber from the first applied result. If sourceWindow is NULL for a row, no
        /// assembly matches and the fallback value is NULL.
        /// </summary>
        private static string OuterApplyOnWindowForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, string sourceWindow, bool includeBatches)
        {
            string additionalJoins = " OUTER APPLY (   SELECT TOP 1 " + resultsTableAndColumn
                                    + " FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                    + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                    + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                    + "INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) "
                                    + "   ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
									+ (includeBatches == true? 
										" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
										+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                    + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                    + " AND (RelatedAI.Reject = 0) AND RelatedAI.WorkOrderID = " + workOrderIDField
                                    + " AND RelatedAssemblies.WindowID = " + sourceWindow
                                    + " ORDER BY " + partitionSort
                                    + ") AS " + resultsTable;

            return additionalJoins;
        }

        /// <summary>
        /// Correlated directly-related match. The first branch takes schedule rows of the outer
        /// assembly's parent, and the second takes those of its children. The union is ordered by
        /// partitionColumnAndSort and the top row kept. The column appears in the derived table
        /// under its bare name, so the sort must be given bare, as in "Cart DESC". Both branches
        /// repeat the schedule, reject and work order filters.
        /// </summary>
        private static string OuterApplyOnDirectlyRelatedAssembliesForATMS(string resultsTable, int scheduleID,  
            string resultsTableAndColumn, string partitionColumnAndSort, string workOrderIDField, string assemblyIDField,
            bool includeBatches)
        {
            // SELECT TOP 1 * returns just the one value column, because the union selects only
            // resultsTableAndColumn and no key columns.
            string tableJoin = "  OUTER APPLY  ( SELECT TOP 1 *    "
                            +"             FROM("
                            +"                SELECT	" + resultsTableAndColumn
                            +"                   FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                            +"                   INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                            +"                   INNER JOIN Assemblies RelatedAssemblies WITH (NOLOCK) ON RelatedAI.AssemblyID = RelatedAssemblies.AssemblyID "
							+"                   INNER JOIN Assemblies RelatedChildAssemblies WITH (NOLOCK) "
							+"                   ON RelatedAssemblies.AssemblyID = RelatedChildAssemblies.ParentAssemblyID "
						    + (includeBatches == true? 
								" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
								+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
					        +"                   WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() + " AND (RelatedAI.Reject = 0) "
                            +"                     AND RelatedAI.WorkOrderID = " + workOrderIDField
					        +"                     AND RelatedChildAssemblies.AssemblyID = " + assemblyIDField
					        +"                UNION"
                            +"                SELECT	" + resultsTableAndColumn
                            +"                   FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                            +"                   INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
							+"                   INNER JOIN Assemblies RelatedChildAssemblies WITH (NOLOCK) "
							+"                   ON RelatedAI.AssemblyID = RelatedChildAssemblies.AssemblyID "
						    + (includeBatches == true? 
								" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
								+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                            +"                   WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() + " AND (RelatedAI.Reject = 0) " 
					        +"                      AND RelatedChildAssemblies.ParentAssemblyID IS NOT NULL "
                            +"                     AND RelatedAI.WorkOrderID = " + workOrderIDField
                            +"                     AND RelatedChildAssemblies.ParentAssemblyID = " + assemblyIDField
                            +"                   )AS ATMS_AllDirectlyRelated "
                            +"                    ORDER BY " + partitionColumnAndSort + " ) AS " + resultsTable;


            return tableJoin;
        }

        // Query written for improving large result sets
        private static string OuterApplyOnWorkOrderForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string workOrderIDField, bool includeBatches)
        {
            // Correlated work order match for the Unrelated* types. It takes the top-ranked
            // schedule row of any non-rejected instance on the outer work order, with RowNumber
            // computed as in the assembly match.
            string additionalJoins = " OUTER APPLY (   SELECT TOP 1" + resultsTableAndColumn 
                                + " ,ROW_NUMBER() OVER(ORDER BY " 
                                + partitionSort + ") RowNumber "
                                + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
									+ (includeBatches == true? 
										" INNER JOIN Batches RelatedBatches WITH (NOLOCK) "
										+ " ON RelatedAMS.BatchID = RelatedBatches.BatchID " : string.Empty)
                                + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                + " AND (RelatedAI.Reject = 0)"
                                + "   AND RelatedAI.WorkOrderID = " + workOrderIDField
                                + " ORDER BY " + partitionSort
                                + ") AS "
                                + resultsTable;

            return additionalJoins;

        }

        /// <summary>
        /// Correlated instance match for Bin and Cart. It filters to the outer assembly instance
        /// and keeps TOP 1 by partitionSort. RowNumber is 1 on a match and NULL otherwise, which
        /// the caller's CASE tests.
        /// </summary>
        private static string OuterApplyOnInstanceForATMS(string resultsTable, int scheduleID, string resultsTableAndColumn, 
            string partitionSort, string assemblyInstanceIDField)
        {
            string additionalJoins = " OUTER APPLY (   SELECT TOP 1 " + resultsTableAndColumn
                                + " ,ROW_NUMBER() OVER(ORDER BY " 
                                + partitionSort + ") RowNumber "
                                + "FROM AssembliesToMasterSchedules RelatedAMS WITH (NOLOCK) "
                                + "INNER JOIN AssemblyInstances RelatedAI WITH (NOLOCK) "
                                + "   ON RelatedAMS.AssemblyInstanceID = RelatedAI.AssemblyInstanceID "
                                + " WHERE RelatedAMS.MasterScheduleID = " + scheduleID.ToString() 
                                + " AND (RelatedAI.Reject = 0)"
                                + " AND RelatedAI.AssemblyInstanceID = " + assemblyInstanceIDField
                                + " ORDER BY " + partitionSort
                                + ") AS "
                                + resultsTable;

            return additionalJoins;
        }
	}

}
