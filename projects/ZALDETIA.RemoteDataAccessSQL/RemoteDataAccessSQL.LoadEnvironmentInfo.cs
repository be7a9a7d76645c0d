/*
 * Reads and writes environment, license, installation category and installation charge data in a
 * SQL Server database, mostly through stored procedures, and each public method opens its own
 * connection from sDataBaseLocation and closes it when it returns. The category and charge loaders
 * first fill a list from a reader and close that reader. Only then do they reuse the same open
 * connection for per-item follow-up calls, because a connection can hold just one active reader
 * unless multiple active result sets are enabled. The save methods build one parameter set and
 * reassign its values for each item in list order. They copy a returned ID back onto the item and
 * run without a transaction, so rows written before a failure stay written.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Runs LoadEnvironmentInfo and writes the first column of each returned row, parsed as a
        /// Guid, into ParadigmGuid. With several rows the last one wins, and with no rows the
        /// caller's value is left as it was. The column text must be in a form the Guid constructor
        /// accepts, otherwise a FormatException escapes; a NULL column fails to parse in the same
        /// way.
        /// </summary>
        public override void LoadEnvironmentInfo(ref Guid ParadigmGuid)
        {
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                // No CommandTimeout is set here, so this call uses the SqlCommand default of 30
                // seconds instead of the class-wide CommandTimeOut that the license lookups apply.
                using (SqlCommand cmd = new SqlCommand("LoadEnvironmentInfo", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            ParadigmGuid = new Guid(rdr[0].ToString());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns every LicenseID that GetLicenseIDForUser yields for the user and application
        /// name, in the order the rows arrive. No rows gives an empty list, not null.
        /// </summary>
        public override List<int> GetLicenseIDsForUser(Guid userID, string applicationName)
        {
            List<int> licenseIDs = new List<int>();
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetLicenseIDForUser", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.Add("@userID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters["@userID"].Value = userID;
                    // VarChar is given without a size, so the size is taken from the string value
                    // that is assigned.
                    cmd.Parameters.Add("@applicationName", SqlDbType.VarChar);
                    cmd.Parameters["@applicationName"].Value = applicationName;

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // The unboxing cast requires the column to be exactly an SQL int. A
                            // bigint, a smallint or a NULL value throws InvalidCastException
                            // instead of being converted.
                            licenseIDs.Add((int)rdr["LicenseID"]);
                        }
                    }
                }
            }

            return licenseIDs;
        }

        /// <summary>
        /// Fetches one license ID for the client through ExecuteScalar, which reads only the first
        /// column of the first row and ignores any further rows or columns.
        /// </summary>
        public override int GetLicenseIDForClient(Guid clientID, string applicationName)
        {
            int licenseID = -1;
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetLicenseIDForClient", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.Add("@clientID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters["@clientID"].Value = clientID;
                    cmd.Parameters.Add("@applicationName", SqlDbType.VarChar);
                    cmd.Parameters["@applicationName"].Value = applicationName;
                    // ExecuteScalar yields null when no row comes back and DBNull for a NULL
                    // value. The unboxing cast throws on both, so these cases reach the caller as
                    // exceptions and not as a returned number.
                    licenseID = (int)cmd.ExecuteScalar();
                }
            }

            return licenseID;
        }

        /// <summary>
        /// Loads installation categories, optionally narrowed by license, client and name. When
        /// loadCharges is true it then attaches each category's charges using the same connection,
        /// which is still open.
        /// </summary>
        public override InstallationCategoryList GetInstallationCategories(bool loadCharges, int licenseID, bool useLicenseFiltering, Guid? clientID, string categoryName)
        {
            InstallationCategoryList categoryList = new InstallationCategoryList();
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (SqlCommand cmd = new SqlCommand("InstallationCategoriesGet", pplusConn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Each filter is added only when it applies. An unused filter is left out
                    // entirely rather than sent as NULL, so the procedure has to treat @LicenseID,
                    // @ClientID and @CategoryName as optional. licenseID is ignored whenever
                    // useLicenseFiltering is false.
                    if (useLicenseFiltering)
                    {
                        cmd.Parameters.AddWithValue("@LicenseID", licenseID);
                    }

                    if (clientID.HasValue)
                    {
                        cmd.Parameters.AddWithValue("@ClientID", clientID);
                    }

                    if (categoryName != null)
                    {
                        cmd.Parameters.AddWithValue("@CategoryName", categoryName);
                    }

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            InstallationCategory category = new InstallationCategory();
                            // ID and LicenseID are read through ToString and int.Parse. That
                            // accepts any column type whose text is an integer, but it throws
                            // FormatException if ID is NULL.
                            category.CategoryID = int.Parse(reader["ID"].ToString());
                            // Trim strips padding such as that from a fixed-width char column, so
                            // "Doors   " becomes "Doors".
                            category.CategoryName = reader["CategoryName"].ToString().Trim();
                            // When ClientID or LicenseID is NULL, the property keeps whatever
                            // value a new InstallationCategory starts with.
                            if (reader["ClientID"] != DBNull.Value)
                            {
                                category.ClientID = new Guid(reader["ClientID"].ToString());
                            }
                            if (reader["LicenseID"] != DBNull.Value)
                            {
                                category.LicenseID = int.Parse(reader["LicenseID"].ToString());
                            }

                            categoryList.Add(category);
                        }
                    }
                }

                // Charges are fetched only after the reader's using block has closed it, because
                // GetInstallationCharges opens its own reader on pplusConn. For 20 categories this
                // means 20 further InstallationChargesGet calls, each followed by one
                // InstallationRangesForChargeGet call per charge.
                if (loadCharges)
                {
                    foreach (InstallationCategory category in categoryList)
                    {
                        category.Charges = GetInstallationCharges(category.CategoryID, pplusConn);
                    }
                }
            }

            return categoryList;
        }

        /// <summary>
        /// Deletes each listed category by ID with an inline DELETE on InstallationCategories. One
        /// command and one parameter object are reused, and only the value changes for each item.
        /// </summary>
        public override void InstallationCategoriesDelete(InstallationCategoryList deletedCategories)
        {
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandText = "DELETE FROM InstallationCategories WHERE ID = @ID";

                    SqlParameter CategoryID = new SqlParameter("@ID", SqlDbType.Int);
                    cmd.Parameters.Add(CategoryID);

                    // Each delete is a separate statement with no transaction. If one throws, the
                    // categories before it stay deleted and the later ones are untouched, and an
                    // ID with no matching row simply affects nothing.
                    foreach (InstallationCategory category in deletedCategories)
                    {
                        CategoryID.Value = category.CategoryID;
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Saves each category through InstallationCategorySave, and any non-DBNull value the
        /// procedure returns replaces the category's CategoryID on the caller's own list objects.
        /// </summary>
        public override void SaveInstallationCategoryList(InstallationCategoryList installCategories)
        {
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandText = "InstallationCategorySave";
                    cmd.CommandType = CommandType.StoredProcedure;

                    // With a size of 100, a longer name is cut to 100 characters when it is sent
                    // rather than rejected.
                    SqlParameter CategoryName = new SqlParameter("@CategoryName", SqlDbType.VarChar, 100);
                    cmd.Parameters.Add(CategoryName);

                    // @CategoryID is declared BigInt. The returned value is narrowed back with
                    // Convert.ToInt32, which throws OverflowException if it lies outside the int
                    // range.
                    SqlParameter CategoryID = new SqlParameter("@CategoryID", SqlDbType.BigInt);
                    cmd.Parameters.Add(CategoryID);

                    SqlParameter paraLicenseID = new SqlParameter("@LicenseID", SqlDbType.Int);
                    cmd.Parameters.Add(paraLicenseID);

                    SqlParameter paraClientID = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                    cmd.Parameters.Add(paraClientID);

                    // Every parameter is reassigned on each pass, so no value from the previous
                    // category carries over into the next one.
                    for (int i = 0; i < installCategories.Count; i++)
                    {
                        InstallationCategory category = installCategories[i];
                        CategoryName.Value = category.CategoryName;
                        CategoryID.Value = category.CategoryID;
                        // A LicenseID of 0 or below is sent as NULL. For example, 0 and -1 both go
                        // out as no license, while 5 goes out as 5.
                        if (category.LicenseID > 0)
                        {
                            paraLicenseID.Value = category.LicenseID;
                        }
                        else
                        {
                            paraLicenseID.Value = DBNull.Value;
                        }
                        // The explicit DBNull is needed because a parameter whose Value is a C#
                        // null is not sent as an SQL NULL argument.
                        if (category.ClientID != null)
                        {
                            paraClientID.Value = category.ClientID;
                        }
                        else
                        {
                            paraClientID.Value = DBNull.Value;
                        }

                        // ExecuteScalar returns the first column of the first row that the
                        // procedure selects.
                        object ob = cmd.ExecuteScalar();

                        // Only a DBNull result keeps the existing ID; any other result is
                        // converted and stored on the category.
                        if (ob != DBNull.Value)
                        {
                            category.CategoryID = Convert.ToInt32(ob);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads all charges of one category on a connection that the caller opened and still owns,
        /// so that connection must be open with no other reader active. All rows are buffered into
        /// the list before InstallationRangesForChargeGet is called for each charge, because that
        /// call reuses pplusConn and could not run while this reader is open.
        /// </summary>
        private InstallationChargeList GetInstallationCharges(int CategoryID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("InstallationChargesGet", pplusConn);

            cmd.Parameters.AddWithValue("@CategoryID", CategoryID);
            cmd.CommandType = CommandType.StoredProcedure;
            InstallationChargeList chargeList = new InstallationChargeList();

            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    InstallationCharge charge = new InstallationCharge();
                    // InstallationChargeID is parsed from its text and ChargeName is trimmed.
                    // CategoryID and the remaining values go through Convert, which accepts any
                    // numeric column type whose value fits.
                    charge.ChargeID = int.Parse(reader["InstallationChargeID"].ToString());
                    charge.ChargeName = reader["ChargeName"].ToString().Trim();

                    if (reader["CategoryID"] != DBNull.Value)
                        charge.CategoryID = Convert.ToInt32(reader["CategoryID"]);

                    // DealerChargeType is required: Convert.ToInt32 throws InvalidCastException on
                    // a NULL. The cast to the enum does not check that the number is a defined
                    // member, so an unknown code such as 99 is kept as it is.
                    charge.DealerChargeType = (InstallationChargeTypes)(Convert.ToInt32(reader["DealerChargeType"]));

                    // Optional columns are guarded so that a NULL leaves the property at its
                    // InstallationCharge default instead of throwing. Convert.ToByte throws
                    // OverflowException outside 0 to 255, so a stored code of 300 fails the whole
                    // load.
                    if (reader["DealerMaterialType"] != DBNull.Value)
                        charge.DealerMaterialType = (InstallationMaterialTypes)(Convert.ToByte(reader["DealerMaterialType"]));

                    if (reader["DealerMaterialPrice"] != DBNull.Value)
                        charge.DealerMaterialPrice = Convert.ToDecimal(reader["DealerMaterialPrice"]);

                    if (reader["DealerMaterialPercent"] != DBNull.Value)
                        charge.DealerMaterialPercent = Convert.ToDecimal(reader["DealerMaterialPercent"]);

                    if (reader["DealerMaterialUsesChargeQty"] != DBNull.Value)
                        charge.DealerMaterialUsesChargeQty = Convert.ToBoolean(reader["DealerMaterialUsesChargeQty"]);

                    if (reader["DealerLaborType"] != DBNull.Value)
                        charge.DealerLaborType = (InstallationLaborTypes)(Convert.ToByte(reader["DealerLaborType"]));

                    if (reader["DealerLaborPrice"] != DBNull.Value)
                        charge.DealerLaborPrice = Convert.ToDecimal(reader["DealerLaborPrice"]);

                    if (reader["DealerLaborPercent"] != DBNull.Value)
                        charge.DealerLaborPercent = Convert.ToDecimal(reader["DealerLaborPercent"]);

                    if (reader["DealerLaborUsesChargeQty"] != DBNull.Value)
                        charge.DealerLaborUsesChargeQty = Convert.ToBoolean(reader["DealerLaborUsesChargeQty"]);

                    if (reader["DealerQuantityType"] != DBNull.Value)
                        charge.DealerQuantityType = (InstallationQuantityTypes)(Convert.ToByte(reader["DealerQuantityType"]));

                    // DealerChargeQuantity, DealerApplyMarkupsDiscounts and DealerTaxSelection are
                    // read without a NULL check, so a NULL in any of them makes the whole call
                    // throw.
                    charge.DealerChargeQuantity = Convert.ToDecimal(reader["DealerChargeQuantity"]);
                    charge.DealerApplyMarkupsDiscounts = Convert.ToBoolean(reader["DealerApplyMarkupsDiscounts"]);
                    charge.DealerTaxSelection = (InstallationTaxSelections)(Convert.ToByte(reader["DealerTaxSelection"]));
                    // The customer block mirrors the dealer block column for column.
                    // CustomerChargeType, CustomerChargeQuantity, CustomerApplyMarkupsDiscounts
                    // and CustomerTaxSelection are likewise required.
                    charge.CustomerChargeType = (InstallationChargeTypes)(Convert.ToInt32(reader["CustomerChargeType"]));

                    if (reader["CustomerMaterialType"] != DBNull.Value)
                        charge.CustomerMaterialType = (InstallationMaterialTypes)(Convert.ToByte(reader["CustomerMaterialType"]));

                    if (reader["CustomerMaterialPrice"] != DBNull.Value)
                        charge.CustomerMaterialPrice = Convert.ToDecimal(reader["CustomerMaterialPrice"]);

                    if (reader["CustomerMaterialPercent"] != DBNull.Value)
                        charge.CustomerMaterialPercent = Convert.ToDecimal(reader["CustomerMaterialPercent"]);

                    if (reader["CustomerMaterialUsesChargeQty"] != DBNull.Value)
                        charge.CustomerMaterialUsesChargeQty = Convert.ToBoolean(reader["CustomerMaterialUsesChargeQty"]);

                    if (reader["CustomerLaborType"] != DBNull.Value)
                        charge.CustomerLaborType = (InstallationLaborTypes)(Convert.ToByte(reader["CustomerLaborType"]));

                    if (reader["CustomerLaborPrice"] != DBNull.Value)
                        charge.CustomerLaborPrice = Convert.ToDecimal(reader["CustomerLaborPrice"]);

                    if (reader["CustomerLaborPercent"] != DBNull.Value)
                        charge.CustomerLaborPercent = Convert.ToDecimal(reader["CustomerLaborPercent"]);

                    if (reader["CustomerLaborUsesChargeQty"] != DBNull.Value)
                        charge.CustomerLaborUsesChargeQty = Convert.ToBoolean(reader["CustomerLaborUsesChargeQty"]);

                    if (reader["CustomerQuantityType"] != DBNull.Value)
                        charge.CustomerQuantityType = (InstallationQuantityTypes)(Convert.ToByte(reader["CustomerQuantityType"]));

                    charge.CustomerChargeQuantity = Convert.ToDecimal(reader["CustomerChargeQuantity"]);
                    charge.CustomerApplyMarkupsDiscounts = Convert.ToBoolean(reader["CustomerApplyMarkupsDiscounts"]);
                    charge.CustomerTaxSelection = (InstallationTaxSelections)(Convert.ToByte(reader["CustomerTaxSelection"]));

                    chargeList.Add(charge);
                }
            }

            // Charges are processed in the order they were read. A category with no charges yields
            // an empty list and makes no calls here.
            foreach (InstallationCharge charge in chargeList)
            {
                InstallationRangesForChargeGet(charge, pplusConn);
            }

            return chargeList;
        }

        /// <summary>
        /// Loads charges across categories, optionally filtered by license, client and charge name,
        /// then passes each charge and the open connection to InstallationRangesForChargeGet. The
        /// filters follow the same leave-out-when-unused rule as in GetInstallationCategories.
        /// </summary>
        public override InstallationChargeList GetInstallationChargesAll(int licenseID, bool useLicenseFiltering, Guid? clientID, string chargeName)
        {
            InstallationChargeList chargeList = new InstallationChargeList();
            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();


                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = pplusConn;
                    cmd.CommandText = "InstallationChargesGetAll";
                    cmd.CommandType = CommandType.StoredProcedure;

                    if (useLicenseFiltering)
                    {
                        cmd.Parameters.AddWithValue("@LicenseID", licenseID);
                    }

                    if (clientID.HasValue)
                    {
                        cmd.Parameters.AddWithValue("@ClientID", clientID);
                    }

                    if (chargeName != null)
                    {
                        cmd.Parameters.AddWithValue("@ChargeName", chargeName);
                    }

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            InstallationCharge charge = new InstallationCharge();
                            // Unlike GetInstallationCharges, the ID goes through Convert.ToInt32
                            // here and ChargeName is not trimmed, so trailing padding in the
                            // column stays in ChargeName.
                            charge.ChargeID = Convert.ToInt32(reader["InstallationChargeID"]);
                            charge.ChargeName = reader["ChargeName"].ToString();

                            if (reader["CategoryID"] != DBNull.Value)
                                charge.CategoryID = Convert.ToInt32(reader["CategoryID"]);

                            // DealerChargeType and CustomerChargeType are read here with
                            // Convert.ToByte rather than ToInt32. A stored code above 255
                            // therefore throws OverflowException in this method but loads in
                            // GetInstallationCharges.
                            charge.DealerChargeType = (InstallationChargeTypes)(Convert.ToByte(reader["DealerChargeType"]));

                            if (reader["DealerMaterialType"] != DBNull.Value)
                                charge.DealerMaterialType = (InstallationMaterialTypes)(Convert.ToByte(reader["DealerMaterialType"]));

                            if (reader["DealerMaterialPrice"] != DBNull.Value)
                                charge.DealerMaterialPrice = Convert.ToDecimal(reader["DealerMaterialPrice"]);

                            if (reader["DealerMaterialPercent"] != DBNull.Value)
                                charge.DealerMaterialPercent = Convert.ToDecimal(reader["DealerMaterialPercent"]);

                            if (reader["DealerMaterialUsesChargeQty"] != DBNull.Value)
                                charge.DealerMaterialUsesChargeQty = Convert.ToBoolean(reader["DealerMaterialUsesChargeQty"]);

                            if (reader["DealerLaborType"] != DBNull.Value)
                                charge.DealerLaborType = (InstallationLaborTypes)(Convert.ToByte(reader["DealerLaborType"]));

                            if (reader["DealerLaborPrice"] != DBNull.Value)
                                charge.DealerLaborPrice = Convert.ToDecimal(reader["DealerLaborPrice"]);

                            if (reader["DealerLaborPercent"] != DBNull.Value)
                                charge.DealerLaborPercent = Convert.ToDecimal(reader["DealerLaborPercent"]);

                            if (reader["DealerLaborUsesChargeQty"] != DBNull.Value)
                                charge.DealerLaborUsesChargeQty = Convert.ToBoolean(reader["DealerLaborUsesChargeQty"]);

                            if (reader["DealerQuantityType"] != DBNull.Value)
                                charge.DealerQuantityType = (InstallationQuantityTypes)(Convert.ToByte(reader["DealerQuantityType"]));

                            charge.DealerChargeQuantity = Convert.ToDecimal(reader["DealerChargeQuantity"]);
                            charge.DealerApplyMarkupsDiscounts = Convert.ToBoolean(reader["DealerApplyMarkupsDiscounts"]);
                            charge.DealerTaxSelection = (InstallationTaxSelections)(Convert.ToByte(reader["DealerTaxSelection"]));
                            charge.CustomerChargeType = (InstallationChargeTypes)(Convert.ToByte(reader["CustomerChargeType"]));

                            if (reader["CustomerMaterialType"] != DBNull.Value)
                                charge.CustomerMaterialType = (InstallationMaterialTypes)(Convert.ToByte(reader["CustomerMaterialType"]));

                            if (reader["CustomerMaterialPrice"] != DBNull.Value)
                                charge.CustomerMaterialPrice = Convert.ToDecimal(reader["CustomerMaterialPrice"]);

                            if (reader["CustomerMaterialPercent"] != DBNull.Value)
                                charge.CustomerMaterialPercent = Convert.ToDecimal(reader["CustomerMaterialPercent"]);

                            if (reader["CustomerMaterialUsesChargeQty"] != DBNull.Value)
                                charge.CustomerMaterialUsesChargeQty = Convert.ToBoolean(reader["CustomerMaterialUsesChargeQty"]);

                            if (reader["CustomerLaborType"] != DBNull.Value)
                                charge.CustomerLaborType = (InstallationLaborTypes)(Convert.ToByte(reader["CustomerLaborType"]));

                            if (reader["CustomerLaborPrice"] != DBNull.Value)
                                charge.CustomerLaborPrice = Convert.ToDecimal(reader["CustomerLaborPrice"]);

                            if (reader["CustomerLaborPercent"] != DBNull.Value)
                                charge.CustomerLaborPercent = Convert.ToDecimal(reader["CustomerLaborPercent"]);

                            if (reader["CustomerLaborUsesChargeQty"] != DBNull.Value)
                                charge.CustomerLaborUsesChargeQty = Convert.ToBoolean(reader["CustomerLaborUsesChargeQty"]);

                            if (reader["CustomerQuantityType"] != DBNull.Value)
                                charge.CustomerQuantityType = (InstallationQuantityTypes)(Convert.ToByte(reader["CustomerQuantityType"]));

                            charge.CustomerChargeQuantity = Convert.ToDecimal(reader["CustomerChargeQuantity"]);
                            charge.CustomerApplyMarkupsDiscounts = Convert.ToBoolean(reader["CustomerApplyMarkupsDiscounts"]);
                            charge.CustomerTaxSelection = (InstallationTaxSelections)(Convert.ToByte(reader["CustomerTaxSelection"]));

                            chargeList.Add(charge);
                        }
                    }
                }


                // These calls wait until the reader is disposed, for the single-reader reason.
                // They run inside the connection's using block, so pplusConn is still open for
                // them.
                foreach (InstallationCharge charge in chargeList)
                {
                    InstallationRangesForChargeGet(charge, pplusConn);
                }
            }

            return chargeList;
        }

        /// <summary>
        /// Saves each charge through InstallationChargeSave, writes back any returned ID and saves
        /// that charge's ranges. After the whole list it runs UpdateUserLastUpdateDateAllUsers.
        /// </summary>
        public override void SaveInstallationCharges(InstallationChargeList installCharges)
        {
            SqlCommand cmd;

            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();

                using (cmd = new SqlCommand("InstallationChargeSave", pplusConn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Each parameter object is created once and added before the loop. With a
                    // stored procedure command they are matched to the procedure's arguments by
                    // name, not by position.
                    SqlParameter ChargeID = new SqlParameter("@ChargeID", System.Data.DbType.Int32);
                    cmd.Parameters.Add(ChargeID);
                    SqlParameter CategoryID = new SqlParameter("@CategoryID", System.Data.DbType.Int32);
                    cmd.Parameters.Add(CategoryID);
                    SqlParameter ChargeName = new SqlParameter("@ChargeName", SqlDbType.VarChar, 100);
                    cmd.Parameters.Add(ChargeName);

                    SqlParameter DealerChargeType = new SqlParameter("@DealerChargeType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(DealerChargeType);

                    SqlParameter DealerMaterialType = new SqlParameter("@DealerMaterialType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(DealerMaterialType);
                    SqlParameter DealerMaterialPrice = new SqlParameter("@DealerMaterialPrice", SqlDbType.Money);
                    cmd.Parameters.Add(DealerMaterialPrice);
                    SqlParameter DealerMaterialPercent = new SqlParameter("@DealerMaterialPercent", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(DealerMaterialPercent);
                    SqlParameter DealerMaterialUsesChargeQty = new SqlParameter("@DealerMaterialUsesChargeQty", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(DealerMaterialUsesChargeQty);
                    SqlParameter DealerLaborType = new SqlParameter("@DealerLaborType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(DealerLaborType);
                    SqlParameter DealerLaborPrice = new SqlParameter("@DealerLaborPrice", SqlDbType.Money);
                    cmd.Parameters.Add(DealerLaborPrice);
                    SqlParameter DealerLaborPercent = new SqlParameter("@DealerLaborPercent", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(DealerLaborPercent);
                    SqlParameter DealerLaborUsesChargeQty = new SqlParameter("@DealerLaborUsesChargeQty", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(DealerLaborUsesChargeQty);
                    SqlParameter DealerQuantityType = new SqlParameter("@DealerQuantityType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(DealerQuantityType);
                    SqlParameter DealerChargeQuantity = new SqlParameter("@DealerChargeQuantity", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(DealerChargeQuantity);
                    SqlParameter DealerApplyMarkupsDiscounts = new SqlParameter("@DealerApplyMarkupsDiscounts", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(DealerApplyMarkupsDiscounts);
                    SqlParameter DealerTaxSelection = new SqlParameter("@DealerTaxSelection", SqlDbType.TinyInt);
                    cmd.Parameters.Add(DealerTaxSelection);

                    SqlParameter CustomerChargeType = new SqlParameter("@CustomerChargeType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(CustomerChargeType);

                    SqlParameter CustomerMaterialType = new SqlParameter("@CustomerMaterialType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(CustomerMaterialType);
                    SqlParameter CustomerMaterialPrice = new SqlParameter("@CustomerMaterialPrice", SqlDbType.Money);
                    cmd.Parameters.Add(CustomerMaterialPrice);
                    SqlParameter CustomerMaterialPercent = new SqlParameter("@CustomerMaterialPercent", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(CustomerMaterialPercent);
                    SqlParameter CustomerMaterialUsesChargeQty = new SqlParameter("@CustomerMaterialUsesChargeQty", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(CustomerMaterialUsesChargeQty);
                    SqlParameter CustomerLaborType = new SqlParameter("@CustomerLaborType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(CustomerLaborType);
                    SqlParameter CustomerLaborPrice = new SqlParameter("@CustomerLaborPrice", SqlDbType.Money);
                    cmd.Parameters.Add(CustomerLaborPrice);
                    SqlParameter CustomerLaborPercent = new SqlParameter("@CustomerLaborPercent", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(CustomerLaborPercent);
                    SqlParameter CustomerLaborUsesChargeQty = new SqlParameter("@CustomerLaborUsesChargeQty", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(CustomerLaborUsesChargeQty);
                    SqlParameter CustomerQuantityType = new SqlParameter("@CustomerQuantityType", SqlDbType.TinyInt);
                    cmd.Parameters.Add(CustomerQuantityType);
                    SqlParameter CustomerChargeQuantity = new SqlParameter("@CustomerChargeQuantity", System.Data.DbType.Decimal);
                    cmd.Parameters.Add(CustomerChargeQuantity);
                    SqlParameter CustomerApplyMarkupsDiscounts = new SqlParameter("@CustomerApplyMarkupsDiscounts", System.Data.DbType.Boolean);
                    cmd.Parameters.Add(CustomerApplyMarkupsDiscounts);
                    SqlParameter CustomerTaxSelection = new SqlParameter("@CustomerTaxSelection", SqlDbType.TinyInt);
                    cmd.Parameters.Add(CustomerTaxSelection);

                    // Unlike the category save, every value is sent as it stands with no DBNull
                    // substitution. Enum fields go out as their numeric codes, so a
                    // DealerMaterialType of 2 is sent as 2.
                    for (int i = 0; i < installCharges.Count; i++)
                    {
                        InstallationCharge charge = installCharges[i];
                        ChargeID.Value = charge.ChargeID;
                        CategoryID.Value = charge.CategoryID;
                        ChargeName.Value = charge.ChargeName;
                        DealerChargeType.Value = (byte)charge.DealerChargeType;
                        DealerMaterialType.Value = (byte)charge.DealerMaterialType;
                        DealerMaterialPrice.Value = charge.DealerMaterialPrice;
                        DealerMaterialPercent.Value = charge.DealerMaterialPercent;
                        DealerMaterialUsesChargeQty.Value = charge.DealerMaterialUsesChargeQty;
                        DealerLaborType.Value = (byte)charge.DealerLaborType;
                        DealerLaborPrice.Value = charge.DealerLaborPrice;
                        DealerLaborPercent.Value = charge.DealerLaborPercent;
                        DealerLaborUsesChargeQty.Value = charge.DealerLaborUsesChargeQty;
                        DealerQuantityType.Value = (byte)charge.DealerQuantityType;
                        DealerChargeQuantity.Value = charge.DealerChargeQuantity;
                        DealerApplyMarkupsDiscounts.Value = charge.DealerApplyMarkupsDiscounts;
                        DealerTaxSelection.Value = (byte)charge.DealerTaxSelection;

                        CustomerChargeType.Value = (byte)charge.CustomerChargeType;
                        CustomerMaterialType.Value = (byte)charge.CustomerMaterialType;
                        CustomerMaterialPrice.Value = charge.CustomerMaterialPrice;
                        CustomerMaterialPercent.Value = charge.CustomerMaterialPercent;
                        CustomerMaterialUsesChargeQty.Value = charge.CustomerMaterialUsesChargeQty;
                        CustomerLaborType.Value = (byte)charge.CustomerLaborType;
                        CustomerLaborPrice.Value = charge.CustomerLaborPrice;
                        CustomerLaborPercent.Value = charge.CustomerLaborPercent;
                        CustomerLaborUsesChargeQty.Value = charge.CustomerLaborUsesChargeQty;
                        CustomerQuantityType.Value = (byte)charge.CustomerQuantityType;
                        CustomerChargeQuantity.Value = charge.CustomerChargeQuantity;
                        CustomerApplyMarkupsDiscounts.Value = charge.CustomerApplyMarkupsDiscounts;
                        CustomerTaxSelection.Value = (int)charge.CustomerTaxSelection;

                        // ExecuteScalar returns the first column of the first row, and any
                        // non-DBNull result replaces ChargeID on the caller's object.
                        object ob = cmd.ExecuteScalar();

                        if (ob != DBNull.Value)
                        {
                            charge.ChargeID = Convert.ToInt32(ob);
                        }

                        // Ranges are saved only after ChargeID has been refreshed, so
                        // InstallationChargeRangesSave receives the ID the procedure just
                        // returned. Swapping these two steps would pass the ID held before the
                        // save.
                        InstallationChargeRangesSave(charge, pplusConn);
                    }
                }

                // Runs once per call, after every charge, even when installCharges is empty. If
                // any save throws, the exception leaves the method first and this step does not
                // run.
                using (SqlCommand cmd2 = new SqlCommand("UpdateUserLastUpdateDateAllUsers", pplusConn))
                {
                    cmd2.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd2.ExecuteNonQuery();
                }
            }
        }
    }
}
