/*
 * Reads product types, categories and a type-to-attribute mapping from SQL Server, using a
 * connection string supplied by the caller. The two Get methods each fill and return a new
 * DataTable. PopulatePKAttributeMapping instead streams rows through a data reader and passes each
 * row, as a record plus its category and type IDs, to the mapping object it is given. Each method
 * opens and closes its own connection, so they share no state and can be called in any order.
 * Every query uses NOLOCK, so reads take no shared locks and may see uncommitted rows.
 */
using System.Data;

using System.Data.SqlClient;

namespace WeltaRia.PKTestHarness
{
    public class SQLDataAccess
    {
        /// <summary>
        /// Returns ZALRINEX Product Types from the database
        /// </summary>
        /// <param name="userDataPPConnectionString"></param>
        /// <returns></returns>
        internal static DataTable GetZALRINEXProductTypes(string userDataPPConnectionString)
        {
            // Returned with no rows when the source table is empty.
            var table = new DataTable();
            using (var cn =
                new SqlConnection(userDataPPConnectionString))
            {
                cn.Open();

                // The CASE appends a suffix to inactive names. For example, Name "Widget" with
                // Inactive = 1 becomes "Widget - Inactive", and a NULL Inactive counts as 0 and
                // keeps the plain name.
                var sqlQuery = "SELECT ZALRINEXProductTypeID, CASE WHEN ISNULL(Inactive,0) = 1 THEN Name + ' - Inactive' ELSE Name END As Name, Inactive, ZALRINEXProductCategoryID " +
                               "FROM ZALRINEXProductTypes WITH (NOLOCK)"; // Product Type names must be unique to use in the grid
                using (var adapter = new SqlDataAdapter(sqlQuery, cn))
                {
                    // Fill creates the columns from the query result and adds one row per record.
                    adapter.Fill(table);
                }
            }

            return table;
        }

        /// <summary>
        /// Gets the ZALRINEX Product Cateogories of the database
        /// </summary>
        /// <param name="userDataPPConnectionString"></param>
        /// <returns></returns>
        internal static DataTable GetZALRINEXProductCategories(string userDataPPConnectionString)
        {
            var table = new DataTable();
            using (var cn =
                new SqlConnection(userDataPPConnectionString))
            {
                cn.Open();

                // Every category row is returned, with no filter.
                var sqlQuery =
                    "SELECT ZALRINEXProductCategoryID, Name " +
                    "FROM ZALRINEXProductCategories WITH (NOLOCK)";
                using (var adapter = new SqlDataAdapter(sqlQuery, cn))
                {
                    adapter.Fill(table);
                }
            }

            return table;
        }

        /// <summary>
        /// Populates ZALRINEX Product Type to PK Attribute mapping
        /// </summary>
        /// <param name="userDataPPConnectionString"></param>
        /// <param name="attributeMapping"></param>
        internal static void PopulatePKAttributeMapping(string userDataPPConnectionString, WBCPKAttributeMapping attributeMapping)
        {
            // The inner join drops mapping rows whose product type is missing from
            // ZALRINEXProductTypes, and adds the category the mapping is filed under.
            var sqlQuery = "SELECT map.ZALRINEXProductTypeID, map.PKProductTypeID, map.BasePKProductTypeID, map.ShapeID, map.ProductConfigurationID, map.ShapeIsExclusion, PT.ZALRINEXProductCategoryID " +
                           "FROM ZALRINEXProductTypeToPKAttributes map WITH (NOLOCK) " +
                           "INNER JOIN ZALRINEXProductTypes PT WITH (NOLOCK) ON PT.ZALRINEXProductTypeID = map.ZALRINEXProductTypeID";

            // The using blocks close the reader, command and connection even if a row throws
            // partway through, leaving earlier rows already added to the mapping.
            using (var cn =
                new SqlConnection(userDataPPConnectionString))
            {
                cn.Open();
                using (var cmd =
                    new SqlCommand(sqlQuery, cn))
                {
                    using (var dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // These defaults are redeclared for each row, so no value carries over
                            // from the previous record.
                            int? productType = null;
                            int? basePKProductType = null;
                            int? shapeID = null;
                            int? productConfigurationID = null;
                            var shapeIsExclusion = false;

                            var productTypeID = 0;
                            var productCategoryID = 0;

                            // These two columns are cast without a DBNull check, so a NULL in
                            // either one throws InvalidCastException and stops the loop.
                            productTypeID = (int)dr["ZALRINEXProductTypeID"];
                            productCategoryID = (int)dr["ZALRINEXProductCategoryID"];

                            // The four optional columns stay null when the database value is NULL.
                            // For example, a row with ShapeID NULL gives a record whose shape is
                            // null.
                            if (dr["PKProductTypeID"] != System.DBNull.Value)
                                productType = (int?)dr["PKProductTypeID"];
                            if (dr["BasePKProductTypeID"] != System.DBNull.Value)
                                basePKProductType = (int?)dr["BasePKProductTypeID"];
                            if (dr["ShapeID"] != System.DBNull.Value)
                                shapeID = (int?)dr["ShapeID"];
                            if (dr["ProductConfigurationID"] != System.DBNull.Value)
                                productConfigurationID = (int?)dr["ProductConfigurationID"];
                            // ShapeIsExclusion is cast directly, so the column must be non-NULL.
                            shapeIsExclusion = (bool)dr["ShapeIsExclusion"];

                            var attribRecord = new ZALRINEXProductTypeToPKAttributeRecord(productType, basePKProductType, shapeID, productConfigurationID, shapeIsExclusion);
                            // The category and product type IDs go with each record, so the
                            // mapping can file it under both.
                            attributeMapping.AddAttributeRecord(attribRecord, productCategoryID, productTypeID);
                        }
                    }
                }
            }
        }
    }
}
