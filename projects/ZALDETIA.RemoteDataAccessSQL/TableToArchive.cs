/*
 * Describes one table to archive and loads the list of such tables together with their column
 * metadata. GetTablesToArchive reads configuration rows from the archive database's
 * TablesToArchive table. It then calls PopulateTableData on each entry against the second
 * connection, which fills ColumnList, XMLColumns, HasIdentityColumn and, for generation tables,
 * DrivingTableIDColumnType. Finally it sorts the entries that have a generation number to the
 * front. The column-list helpers then turn ColumnList into bracketed, comma-separated SQL
 * fragments, so ColumnList must be filled before they are called.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public class TableToArchive
    {
        public string TableName;
        public string ColumnName;
        public string ParentRelatedTable;
        public string DrivingTableIDColumn;
        /// <summary>
        /// Set only when Generation has a value and a column matching DrivingTableIDColumn is
        /// found. Character types get their length appended.
        /// </summary>
        public string DrivingTableIDColumnType;
        /// <summary>
        /// Null means no generation. Entries that have a value are sorted to the front, in
        /// ascending order.
        /// </summary>
        public int? Generation;
        /// <summary>
        /// A comma-separated list of bracketed column names in ordinal order, for example
        /// "[ID],[Name]", with computed columns left out.
        /// </summary>
        public string ColumnList;
        public List<string> XMLColumns;
        public bool HasIdentityColumn;
        public bool IsUsedWhenArchivingMPOnly;

        /// <summary>
        /// Returns ColumnList without one column, optionally prefixed by an alias. For example,
        /// ColumnList "[A],[B],[C]" with ExclusionColumn "b" and Alias "t" gives "t.[A],t.[C]",
        /// because the match ignores case once the name is bracketed. The flag makes commas go only
        /// between written entries.
        /// </summary>
        public string GetColumnListWithExclusion(string ExclusionColumn, string Alias)
        {
            ExclusionColumn = "[" + ExclusionColumn + "]";
            StringBuilder sbColumns = new StringBuilder();
            bool bFirst = false;
            
            foreach (string sColumn in ColumnList.Split(','))
            {
                if (!sColumn.Equals(ExclusionColumn, System.StringComparison.InvariantCultureIgnoreCase))
                {
                    if (bFirst)
                        sbColumns.Append(',');
                    else
                        bFirst = true;

                    if (!string.IsNullOrEmpty(Alias))
                    {
                        sbColumns.Append(Alias);
                        sbColumns.Append(".");
                    }
                    sbColumns.Append(sColumn);
                }
            }

            return sbColumns.ToString();
        }

        /// <summary>
        /// Wraps each xml column in a CONVERT to NVARCHAR(MAX). For example, "[ID],[Data]" with
        /// XMLColumns ["Data"] becomes "[ID],CONVERT(NVARCHAR(MAX),[Data])". With XMLColumns null,
        /// ColumnList is returned unchanged.
        /// </summary>
        public string GetSelectColumnListForCopyToArchiveDatabase()
        {
            string sSelectColumns = ColumnList;
            if (XMLColumns != null)
            {
                foreach (string sSQLXMLColumn in XMLColumns)
                {
                    sSelectColumns = sSelectColumns.Replace("[" + sSQLXMLColumn + "]", "CONVERT(NVARCHAR(MAX),[" + sSQLXMLColumn + "])");
                }
            }
            return sSelectColumns;
        }

        /// <summary>
        /// Reads column metadata for TableName from INFORMATION_SCHEMA on an open connection,
        /// leaving out computed columns. CHARACTER_MAXIMUM_LENGTH is selected only for generation
        /// tables, which is why it is read only under that condition below. ColumnList is replaced,
        /// not appended to.
        /// </summary>
        private void PopulateTableData(SqlConnection BraberenOrFENMEROConnection)
        {
            object oTemp;
            string sCommand = "SELECT COLUMN_NAME,DATA_TYPE,COLUMNPROPERTY(OBJECT_ID(TABLE_NAME), COLUMN_NAME, 'IsIdentity') AS IsIdentity";

            if (Generation.HasValue)
                sCommand += ",CHARACTER_MAXIMUM_LENGTH";

            sCommand += " FROM INFORMATION_SCHEMA.Columns WHERE TABLE_NAME = @TableName AND COLUMNPROPERTY(OBJECT_ID(TABLE_NAME), COLUMN_NAME, 'IsComputed') = 0 ORDER BY ORDINAL_POSITION";
            SqlCommand oCommand = new SqlCommand(sCommand, BraberenOrFENMEROConnection);
            SqlParameter oParameter = new SqlParameter("@TableName", System.Data.SqlDbType.NVarChar, 128);
            oParameter.Value = TableName;
            oCommand.Parameters.Add(oParameter);
            StringBuilder sbColumns = new StringBuilder();
            bool bFirst = false;

            using (SqlDataReader sqlDataReader = oCommand.ExecuteReader())
            {
                while (sqlDataReader.Read())
                {
                    if (bFirst)
                        sbColumns.Append(",");
                    else
                        bFirst = true;
                    string sSQLColumnName = sqlDataReader["COLUMN_NAME"].ToString();
                    sbColumns.Append("[" + sSQLColumnName + "]");
                    string sSQLDataType = sqlDataReader["DATA_TYPE"].ToString();
                    if (sSQLDataType.Equals("xml", System.StringComparison.InvariantCultureIgnoreCase))
                    {
                        if (XMLColumns == null)
                            XMLColumns = new List<string>();
                        XMLColumns.Add(sSQLColumnName);
                    }
                    // For example, a driving column of type nvarchar with length 50 gives
                    // "nvarchar(50)". A type without a length, such as int, stays "int".
                    if (Generation.HasValue && sSQLColumnName.Equals(DrivingTableIDColumn, System.StringComparison.InvariantCultureIgnoreCase))
                    {
                        oTemp = sqlDataReader["CHARACTER_MAXIMUM_LENGTH"];
                        if (oTemp != DBNull.Value)
                        {
                            sSQLDataType = sSQLDataType + "(" + System.Convert.ToInt32(oTemp).ToString() + ")";
                        }
                        DrivingTableIDColumnType = sSQLDataType;
                    }

                    // A single identity column is enough to set HasIdentityColumn. The flag is
                    // never cleared here.
                    oTemp = sqlDataReader["IsIdentity"];
                    if (oTemp != null && oTemp != DBNull.Value && System.Convert.ToInt32(oTemp) == 1)
                    {
                        HasIdentityColumn = true;
                    }
                }
            }

            ColumnList = sbColumns.ToString();
        }

        /// <summary>
        /// Builds the same bracketed, ordinal-ordered list as PopulateTableData for any table name,
        /// optionally without identity columns. For example, excluding the identity column of a
        /// table with columns ID (identity) and Name gives "[Name]". A table with no columns gives
        /// "".
        /// </summary>
        public static string GetColumnList(string TableName, bool ExcludeIdentityColumn, SqlConnection Connection)
        {
            string sCommand = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.Columns WHERE TABLE_NAME = @TableName AND COLUMNPROPERTY(OBJECT_ID(TABLE_NAME), COLUMN_NAME, 'IsComputed') = 0";

            if (ExcludeIdentityColumn)
                sCommand += " AND COLUMNPROPERTY(OBJECT_ID(TABLE_NAME), COLUMN_NAME, 'IsIdentity') = 0";

            sCommand += " ORDER BY ORDINAL_POSITION";

            SqlCommand oCommand = new SqlCommand(sCommand, Connection);
            SqlParameter oParameter = new SqlParameter("@TableName", System.Data.SqlDbType.NVarChar, 128);
            oParameter.Value = TableName;
            oCommand.Parameters.Add(oParameter);
            StringBuilder sbColumns = new StringBuilder();
            bool bFirst = false;

            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
                while (oReader.Read())
                {
                    if (bFirst)
                        sbColumns.Append(",");
                    else
                        bFirst = true;

                    sbColumns.Append("[" + oReader[0].ToString() + "]");
                }
            }

            return sbColumns.ToString();
        }

        /// <summary>
        /// Reads the configuration rows for one database, left-joined on table name to rows for the
        /// other database. A table with no row for the other database, or named invoices, is
        /// flagged UsedWhenArchivingMPOnly. When IsCalnovioEnvironment is true, [FENMERO] rows are
        /// joined against [Braberen]; when it is false, the other way round.
        /// </summary>
        public static List<TableToArchive> GetTablesToArchive(SqlConnection oArchiveDatabaseConnection, SqlConnection oBraberenOrFENMERODatabaseConnection, bool IsCalnovioEnvironment)
        {
            List<TableToArchive> lstTablesToArchive = new List<TableToArchive>();
            SqlCommand sqlCommand = new SqlCommand("SELECT AW.TableName, AW.ColumnName, AW.ParentRelatedTable, AW.DrivingTableIDColumn, AW.Generation, case when AC.tablename is null or AC.tablename = 'invoices' then 1 else 0 end as UsedWhenArchivingMPOnly FROM TablesToArchive AW left join tablestoarchive AC on AC.tablename = AW.tablename and AC.databasename = '" + (IsCalnovioEnvironment ? "[Braberen]" : "[FENMERO]") + "' WHERE AW.DatabaseName = '" + (IsCalnovioEnvironment ? "[FENMERO]" : "[Braberen]") + "'", oArchiveDatabaseConnection);
            TableToArchive oTableToArchive;
            object oTemp;

            using (SqlDataReader sqlDataReader = sqlCommand.ExecuteReader())
            {
                while (sqlDataReader.Read())
                {
                    oTableToArchive = new TableToArchive();
                    oTableToArchive.TableName = sqlDataReader["TableName"].ToString();
                    // Rows for Quotes leave ColumnName and ParentRelatedTable null.
                    if (!(oTableToArchive.TableName.Equals("Quotes")))
                    {
                        oTableToArchive.ColumnName = sqlDataReader["ColumnName"].ToString();
                        oTableToArchive.ParentRelatedTable = sqlDataReader["ParentRelatedTable"].ToString();
                    }
                    oTemp = sqlDataReader["Generation"];
                    if (oTemp != DBNull.Value)
                    {
                        oTableToArchive.Generation = System.Convert.ToInt32(oTemp);
                        // DrivingTableIDColumn is read only for rows that have a Generation, and
                        // PopulateTableData uses it to find the driving column's type.
                        oTableToArchive.DrivingTableIDColumn = sqlDataReader["DrivingTableIDColumn"].ToString();
                    }
                    if (sqlDataReader["UsedWhenArchivingMPOnly"] != DBNull.Value)
                        oTableToArchive.IsUsedWhenArchivingMPOnly = System.Convert.ToBoolean(sqlDataReader["UsedWhenArchivingMPOnly"]);

                    lstTablesToArchive.Add(oTableToArchive);
                }
            }

            // Metadata is loaded only after the first reader is disposed, using the second
            // connection, which must already be open.
            for (int nIndex = 0; nIndex < lstTablesToArchive.Count; nIndex++)
            {
                lstTablesToArchive[nIndex].PopulateTableData(oBraberenOrFENMERODatabaseConnection);
            }

            //sort the list to get all the generation tables to the front of the list
            lstTablesToArchive.Sort(new TablesToArchiveComparerByGeneration());

            return lstTablesToArchive;
        }

        class TablesToArchiveComparerByGeneration : IComparer<TableToArchive>
        {
            /// <summary>
            /// Entries with a generation come first, in ascending order, and entries without one
            /// compare as equal. For example, generations 2, null, 1 sort to 1, 2, null. List.Sort
            /// is not stable, so entries that compare as equal may change their relative order.
            /// </summary>
            public int Compare(TableToArchive x, TableToArchive y)
            {
                bool bXHasGeneration = x.Generation.HasValue;
                bool bYHasGeneration = y.Generation.HasValue;

                if (bXHasGeneration)
                {
                    if (!bYHasGeneration)
                        return -1;
                    else
                        return x.Generation.Value.CompareTo(y.Generation.Value);
                }
                else
                {
                    return (bYHasGeneration) ? 1 : 0;
                }
            }
        }
    }
}
