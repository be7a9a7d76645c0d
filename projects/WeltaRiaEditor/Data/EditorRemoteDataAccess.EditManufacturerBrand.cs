using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using ZALDETIA.BrabeRenProServicesClient;
using ZALDETIA.Shared;
using ZALDETIA.SecurityProvider;
using TormeVex;
using ZALDETIA.RemoteDataAccessSQL;
using TormeVex.NameValue;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, System.IDisposable
    {
        #region Public Methods

        #region Manufacturer Brands

        /// <summary>
        /// Saves a brand through the UpdateOrInsertManufacturerBrand stored procedure, passing
        /// every brand field plus the acting user. Price book IDs of zero or less are sent as
        /// DBNull, which is the reverse of LoadManufacturerBrand turning a null price book into 0.
        /// A brand loaded with no live price book (0) is therefore saved back as null rather than
        /// as 0.
        /// </summary>
        public void EditManufacturerBrand(ManufacturerBrands.ManufacturerBrand brand, System.Guid userID)
        {
            using (SqlConnection connection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                connection.Open();

                SqlCommand cmd = connection.CreateCommand();
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "UpdateOrInsertManufacturerBrand";

                cmd.Parameters.AddWithValue("@ManufacturerBrandID", brand.ManufactuerBrandID);
                cmd.Parameters.AddWithValue("@Name", brand.Name);
                cmd.Parameters.AddWithValue("@BrandID", brand.BrandID);
                // The cast to object gives both branches of the conditional a common type, since
                // DBNull and int have none otherwise.
                cmd.Parameters.AddWithValue("@PriceBookID", (brand.LivePriceBookID <= 0 ? DBNull.Value : (object)brand.LivePriceBookID));
                cmd.Parameters.AddWithValue("@TestingPriceBookID", (brand.TestPriceBookID <= 0 ? DBNull.Value : (object)brand.TestPriceBookID));
                cmd.Parameters.AddWithValue("@UseManufacturerPKListPrice", brand.UseManufacturerListPricing);
                // The enum is sent as its integer value, and LoadManufacturerBrand casts the
                // stored integer back to ManufacturerBrandDiscountMarkupType.
                cmd.Parameters.AddWithValue("@DiscountMarkupType", (int)brand.DiscountMarkupType);
                cmd.Parameters.AddWithValue("@DiscountMarkupValue", brand.DiscountMarkupValue);
                cmd.Parameters.AddWithValue("@UserID", userID);

                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes the brand and its user links with two statements that share one command and
        /// connection and run without a transaction, so if the second statement fails the link rows
        /// stay deleted.
        /// </summary>
        public void DeleteManufacturerBrand(ManufacturerBrands.ManufacturerBrand brand, System.Guid userID)
        {
            using (SqlConnection connection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                connection.Open();

                SqlCommand cmd = connection.CreateCommand();
                // Rows in UsersToManufacturerBrands that point at the brand are removed first,
                // before the ManufacturerBrands row they refer to.
                cmd.CommandText = "DELETE FROM [dbo].[UsersToManufacturerBrands] WHERE [ManufacturerBrandID] = @ManufacturerBrandID";
                cmd.Parameters.AddWithValue("@ManufacturerBrandID", brand.ManufactuerBrandID);
                cmd.ExecuteNonQuery();

                // Only CommandText changes here, so the @ManufacturerBrandID parameter added above
                // stays on the command and is reused by this second statement.
                cmd.CommandText = "DELETE FROM [dbo].[ManufacturerBrands] WHERE [ManufacturerBrandID] = @ManufacturerBrandID";
                cmd.ExecuteNonQuery();
            }
        }

        public DataTable GetUsers()
        {
            DataTable dt = new DataTable("Users");

            // When no BrabeRen connection string is set, an empty table named "Users" with no
            // columns is returned instead of an error.
            if(!String.IsNullOrEmpty(this.m_sBrabeRenConnectionString))
            {
                // The user first and last name columns are renamed to FirstName and LastName.
                // NOLOCK lets the read go ahead without waiting on locks, at the cost of possibly
                // seeing uncommitted rows.
                using (SqlDataAdapter adapter = new SqlDataAdapter("SELECT [UserID], [UserName], [userFirstName] AS [FirstName], [userLastName] AS [LastName], [Email] FROM [dbo].[Users] WITH (NOLOCK)", this.m_sBrabeRenConnectionString))
                {
                    adapter.Fill(dt);
                }
            }

            return dt;
        }

        /// <summary>
        /// Lists the brands linked to userID through UsersToManufacturerBrands, each with a display
        /// name taken from the Brands table of the database named by mainParadigmPlusDatabase. The
        /// INNER JOIN drops brands with no link row for this user. The LEFT OUTER JOIN keeps a
        /// brand whose BrandID has no match in Brands, with BrandName as DBNull.
        /// </summary>
        public DataTable GetManufacturerBrands(Guid userID, string mainParadigmPlusDatabase)
        {
            DataTable dt = new DataTable("Manufacturer Brands");

            // A database name cannot be passed as a SQL parameter, so it is formatted into the
            // bracketed identifier. Doubling each closing bracket keeps the name inside the
            // brackets, for example Sales]X becomes [Sales]]X]. A null name is treated as an empty
            // string.
            string databaseName = (mainParadigmPlusDatabase ?? String.Empty).Replace("]", "]]");

            using (SqlDataAdapter adapter = new SqlDataAdapter(String.Format("SELECT [MB].[ManufacturerBrandID] AS [ID], [MB].[Name], [MB].[BrandID] AS [BrandID], [B].[DisplayName] AS [BrandName], [MB].[PriceBookID], [MB].[TestingPriceBookID] FROM [dbo].[ManufacturerBrands] AS [MB] WITH (NOLOCK) INNER JOIN [UsersToManufacturerBrands] AS [U2MB] WITH (NOLOCK) ON [U2MB].[ManufacturerBrandID] = [MB].[ManufacturerBrandID] LEFT OUTER JOIN [{0}].[dbo].[Brands] AS [B] WITH (NOLOCK) ON [B].[BrandID] = [MB].[BrandID] WHERE [U2MB].[UserID] = @UserID", databaseName), this.m_sPPlusConnectionString))
            {
                adapter.SelectCommand.Parameters.AddWithValue("@UserID", userID);
                adapter.Fill(dt);
            }

            return dt;
        }

        /// <summary>
        /// Returns null without querying when the ID is zero or less, and also returns null when no
        /// row has that ID. Otherwise the first row returned is mapped into a new
        /// ManufacturerBrand.
        /// </summary>
        public ManufacturerBrands.ManufacturerBrand LoadManufacturerBrand(int manufacturerBrandID)
        {
            ManufacturerBrands.ManufacturerBrand result = null;

            if (manufacturerBrandID > 0)
            {
                DataTable dt = new DataTable("ManufacturerBrand");

                // ISNULL turns missing price book IDs into 0 so the Int32.Parse calls below always
                // get digits. This matches the rule in EditManufacturerBrand that 0 or less means
                // no price book.
                using (SqlDataAdapter adapter = new SqlDataAdapter("SELECT [MB].[ManufacturerBrandID] AS [ID], [MB].[Name], [MB].[BrandID], ISNULL([MB].[PriceBookID], 0) AS [LivePriceBookID], ISNULL([MB].[TestingPriceBookID], 0) AS [TestPriceBookID], [MB].[UseManufacturerPKListPrice], [MB].[DiscountMarkupType], [MB].[DiscountMarkupValue] FROM [dbo].[ManufacturerBrands] AS [MB] WITH (NOLOCK) WHERE [MB].[ManufacturerBrandID] = @ManufacturerBrandID", this.m_sPPlusConnectionString))
                {
                    adapter.SelectCommand.Parameters.AddWithValue("@ManufacturerBrandID", manufacturerBrandID);
                    adapter.Fill(dt);
                }

                if (dt.Rows.Count > 0)
                {
                    result = new ManufacturerBrands.ManufacturerBrand();
                    // ID and BrandID are parsed from their string form. A DBNull value would give
                    // an empty string, which int.Parse rejects with a FormatException.
                    result.ManufactuerBrandID = int.Parse(dt.Rows[0]["ID"].ToString());
                    result.Name = dt.Rows[0]["Name"].ToString();
                    result.BrandID = int.Parse(dt.Rows[0]["BrandID"].ToString());
                    result.LivePriceBookID = Int32.Parse(dt.Rows[0]["LivePriceBookID"].ToString());
                    result.TestPriceBookID = Int32.Parse(dt.Rows[0]["TestPriceBookID"].ToString());
                    // The three remaining columns are copied only when they are not DBNull, so a
                    // null leaves the property at whatever value a new ManufacturerBrand starts
                    // with.
                    if (dt.Rows[0]["UseManufacturerPKListPrice"] != DBNull.Value)
                    {
                        result.UseManufacturerListPricing = Convert.ToBoolean(dt.Rows[0]["UseManufacturerPKListPrice"]);
                    }
                    if (dt.Rows[0]["DiscountMarkupType"] != DBNull.Value)
                    {
                        result.DiscountMarkupType = (ManufacturerBrands.ManufacturerBrandDiscountMarkupType)Convert.ToInt32(dt.Rows[0]["DiscountMarkupType"]);
                    }
                    if (dt.Rows[0]["DiscountMarkupValue"] != DBNull.Value)
                    {
                        result.DiscountMarkupValue = Convert.ToDecimal(dt.Rows[0]["DiscountMarkupValue"]);
                    }
                }
            }

            return result;
        }

        #endregion Manufacturer Brands


        


        #region DiscountCodes

        /// <summary>
        /// This function will look at the current data in the Series Templates and update the Discount Codes as needed.
        /// </summary>
        /// <returns>The number of codes created</returns>
        public int GenerateDiscountCodesForSeries(bool syncDiscountsAndChargesDataToERP, int brandID)
        {

            // When there are no catalog templates, the method returns 0 before the BrabeRen
            // connection is opened.
            TemplateList catalogPages = this.GetTemplatesByType(TemplateTypes.Catalog, true);
            if (catalogPages.Count == 0)
            {
                return 0;
            }

            // One BrabeRen connection is opened for the whole loop and passed to every
            // DiscountCodeDataAccess call. Existing codes are requested only for this brand and
            // the ModelSeries type.
            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList codes = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.ModelSeries);                                

                //Loop through each template and update its code as needed
                int numCreated = 0;
                foreach (Template template in catalogPages)
                {
                    DiscountCode code = new DiscountCode();
                    bool codeExists = false;
                    // A template matches a code only by exact, case-sensitive equality with its
                    // BackendName. A template that already has a code is skipped, so this method
                    // writes nothing for it.
                    foreach (DiscountCode c in codes)
                    {
                        if (c.Name == template.BackendName)
                        {
                            codeExists = true;
                            break;
                        }
                    }

                    if (!codeExists)
                    {                              
                        // A new code starts at 0 percent and takes the template's DisplayName as
                        // its description.
                        code.Name = template.BackendName;
                        code.Description = template.DisplayName;
                        code.BrandID = brandID;
                        code.Percent = 0;
                        code.AutoGenerated = DiscountCode.AutoGeneratedTypes.ModelSeries;

                        ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, code);
                        // Adding the new code to the in-memory list means a later template with
                        // the same BackendName finds it and no second code is created. For
                        // example, three templates sharing one name yield one code and a count of
                        // 1.
                        codes.Add(code);
                        numCreated++;
                    }
                }

               return numCreated;
            }


        }

        /// <summary>
        /// This function will look at the current data in the Series Price Mods and update the Discount Codes as needed.
        /// </summary>
        /// <returns>The number of codes created</returns>
        public int GenerateDiscountCodesForPriceMods(bool syncDiscountsAndChargesDataToERP, int brandID)
        {

            // The PPlus connection is closed before the BrabeRen one opens, so the two are never
            // held at the same time. The empty list created here is replaced by the result of
            // GetAllPriceMods.
            PriceModList mods = new PriceModList();
            using (SqlConnection connection = new SqlConnection(this.m_sPPlusConnectionString))
            {
                connection.Open();
                mods = GetAllPriceMods(connection, null);
            }

            // With no price mods at all, 0 is returned before the BrabeRen connection is opened.
            if (mods.Count == 0)
            {
                return 0;
            }

            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList codes = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.PriceMods);

                //Loop through each price mod and update its code as needed
                int numCreated = 0;
                foreach (PriceMod mod in mods)
                {
                    //### Temporary Price Mods dont get Discount Codes##
                    if (!mod.Temporary)
                    {
                        DiscountCode code = new DiscountCode();
                        bool codeExists = false;
                        foreach (DiscountCode c in codes)
                        {
                            // Unlike the series match, both names are trimmed before comparing, so
                            // a code named "Mod A " matches a mod named "Mod A". The comparison is
                            // still case-sensitive.
                            if (c.Name.Trim() == mod.Name.Trim())
                            {
                                codeExists = true;
                                break;
                            }
                        }

                        if (!codeExists)
                        {
                            // Name and Description both take the mod name as it stands, without
                            // trimming.
                            code.Name = mod.Name;
                            code.Description = mod.Name;
                            code.BrandID = brandID;
                            code.Percent = 0;
                            code.AutoGenerated = DiscountCode.AutoGeneratedTypes.PriceMods;

                            ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, code);
                            codes.Add(code);

                            numCreated++;
                        }
                    }
                }

                return numCreated;
            }


        }

        /// <summary>
        /// Dispatches to the generator for autogenType and returns its count. Any type not listed
        /// in the switch returns 0 without touching a database.
        /// </summary>
        public int GenerateDiscountCodes(bool syncDiscountsAndChargesDataToERP, int brandID, DiscountCode.AutoGeneratedTypes autogenType)
        {
            int num = 0;

            switch (autogenType)
            {
                case DiscountCode.AutoGeneratedTypes.PriceMods:
                    num = this.GenerateDiscountCodesForPriceMods(syncDiscountsAndChargesDataToERP, brandID);
                    break;
                case DiscountCode.AutoGeneratedTypes.ModelSeries:
                    num = this.GenerateDiscountCodesForSeries(syncDiscountsAndChargesDataToERP, brandID);
                    break;
                case DiscountCode.AutoGeneratedTypes.ProductCategory:
                    num = this.GenerateDiscountCodesForProfileCategories(syncDiscountsAndChargesDataToERP, brandID);
                    break;
                case DiscountCode.AutoGeneratedTypes.ProductSeries:
                    num = this.GenerateDiscountCodesForProfileSeries(syncDiscountsAndChargesDataToERP, brandID);                    
                    break;
            }

            return num;
        }

        /// <summary>
        /// Writes a ProductSeries code for every profile series, matched or not. When an existing
        /// code has the same BackendName, its ID is copied onto the new object before
        /// AddEditDiscountCode is called; codes with no match are appended to the in-memory list.
        /// Unlike the template and price-mod generators, matched codes are passed to
        /// AddEditDiscountCode as well.
        /// </summary>
        private int GenerateDiscountCodesForProfileSeries(bool syncDiscountsAndChargesDataToERP, int brandID)
        {
            ProfileSeriesList profileSeriesList = this.GetAllProfileSeries();
            // With no profile series, 0 is returned before any BrabeRen connection is opened.
            if (profileSeriesList.Count == 0)
            {
                return 0;
            }

            int _createdCount = 0;

            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList dcList = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.ProductSeries);

                //Loop through each series and update its discount code as needed

                foreach (ProfileSeries profileSeries in profileSeriesList)
                {
                    // Percent is not set here, so the code carries whatever value a new
                    // DiscountCode starts with.
                    DiscountCode dc = new DiscountCode();
                    dc.Name = profileSeries.BackendName;
                    dc.Description = profileSeries.DisplayName;
                    dc.BrandID = brandID;                    
                    dc.AutoGenerated = DiscountCode.AutoGeneratedTypes.ProductSeries;

                    // _addNew becomes true only when an existing code matches, and that is when
                    // the existing ID is copied. The code is appended to dcList only while _addNew
                    // stays false.
                    bool _addNew = false;
                    foreach (DiscountCode existingDC in dcList)
                    {
                        if (existingDC.Name == dc.Name)
                        {
                            dc.ID = existingDC.ID;
                            _addNew = true;
                            break;
                        }
                    }

                    ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, dc);

                    if (!_addNew)
                    {
                        dcList.Add(dc);
                    }

                    // The count rises once for each series processed. For example, three series of
                    // which two already had codes return 3.
                    _createdCount++;
                }
            }

            return _createdCount;
        }

        /// <summary>
        /// Follows the same flow as the profile series generator, for profile categories and the
        /// ProductCategory type. Every category is written, matching codes carry their existing ID,
        /// and the count is the number of categories processed.
        /// </summary>
        private int GenerateDiscountCodesForProfileCategories(bool syncDiscountsAndChargesDataToERP, int brandID)
        {
            ProfileCategoryList profileCategories = this.GetAllProfileCategories();
            
            // An empty category list returns 0 without opening the BrabeRen connection.
            if (profileCategories.Count == 0)
            {
                return 0;
            }

            int _createdCount = 0;

            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();
               
                DiscountCodeList dcList = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.ProductCategory);

               
                foreach (ProfileCategory profileCategory in profileCategories)
                {
                    DiscountCode dc = new DiscountCode();                    
                    dc.Name = profileCategory.BackendName;
                    dc.Description = profileCategory.DisplayName;
                    dc.BrandID = brandID;                    
                    dc.AutoGenerated = DiscountCode.AutoGeneratedTypes.ProductCategory;

                    // _addNew is true only when a code with the same name already exists in
                    // dcList. Unmatched codes are appended so a later category with the same
                    // BackendName reuses this entry's ID.
                    bool _addNew = false;
                    foreach (DiscountCode existingDC in dcList)
                    {
                        if (existingDC.Name == dc.Name)
                        {
                            dc.ID = existingDC.ID;
                            _addNew = true;
                            break;
                        }
                    }

                    ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, dc);

                    if (!_addNew)
                    {
                        dcList.Add(dc);
                    }

                    _createdCount++;
                }
            }

            return _createdCount;
        }

        /// <summary>
        /// Keeps one ProductSeries code in step with a single profile series, where
        /// originalBackendName is the name the series had before. When the name changed and an old
        /// code exists, deleteLink chooses between two paths. It either deletes the old code, or
        /// carries the old code's ID forward so the write uses that ID with the new name. Every
        /// path ends in exactly one AddEditDiscountCode call, named after the current BackendName.
        /// </summary>
        public void GenerateDiscountCodeForProfileSeries(bool syncDiscountsAndChargesDataToERP, ProfileSeries profileSeries, int brandID, string originalBackendName, bool deleteLink)
        {

            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList dcList = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.ProductSeries);

                DiscountCode dc = null;
                
                // This branch runs only for a real rename, where the names differ and an original
                // name was given. A null or empty originalBackendName, or an unchanged name, goes
                // straight to the lookup by the current name.
                if(profileSeries.BackendName != originalBackendName && !String.IsNullOrEmpty(originalBackendName))
                {
                     foreach (DiscountCode existingDC in dcList)
                        {
                            if (existingDC.Name == originalBackendName)
                            {

                                // With deleteLink the old code is deleted and dc stays null, so
                                // the lookup below still runs under the new name. Without it the
                                // old ID is kept, and the lookup below is skipped.
                                if (deleteLink)
                                {
                                    ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.DeleteDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, existingDC.ID);
                                }
                                else
                                {
                                    dc = new DiscountCode();
                                    dc.ID = existingDC.ID;
                                }
                                break;
                            }
                        }
                }

                // This is reached when no rename applied, when the old name had no code, or when
                // the old code was deleted. An existing code with the current BackendName supplies
                // its ID; otherwise the ID stays at a new DiscountCode's default.
                if (dc == null)
                {
                    dc = new DiscountCode();
                    //Loop through each code and see if the code needs to be updated
                    foreach (DiscountCode existingDC in dcList)
                    {
                        if (existingDC.Name == profileSeries.BackendName)
                        {
                            dc.ID = existingDC.ID;
                            break;
                        }
                    }
                }

                // Example: renaming series A to B with deleteLink false writes a code with A's ID
                // and Name B. With deleteLink true, A's code is deleted and a code is written
                // under B, using B's existing ID if one is found in dcList.
                dc.Name = profileSeries.BackendName;
                dc.Description = profileSeries.DisplayName;
                dc.BrandID = brandID;                
                dc.AutoGenerated = DiscountCode.AutoGeneratedTypes.ProductSeries;

                ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, dc);

            }
        }

        /// <summary>
        /// Handles a rename the same way as GenerateDiscountCodeForProfileSeries, for one profile
        /// category and codes of the ProductCategory type.
        /// </summary>
        public void GenerateDiscountCodeForProfileCategory(bool syncDiscountsAndChargesDataToERP, ProfileCategory profileCategory, int brandID, string originalBackendName, bool deleteLink)
        {
            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList dcList = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, DiscountCode.AutoGeneratedTypes.ProductCategory);

                DiscountCode dc = null;
                
                
                // Only a changed name with a non-empty original name searches for the old code.
                // Otherwise dc stays null and the lookup by the current name below decides the ID.
                if (profileCategory.BackendName != originalBackendName && !String.IsNullOrEmpty(originalBackendName))
                {
                    foreach (DiscountCode existingDC in dcList)
                    {
                        if (existingDC.Name == originalBackendName)
                        {
                            // Deleting leaves dc null so a code under the new name is still
                            // written below. Keeping the link reuses the old ID with the new name.
                            if (deleteLink)
                            {
                                ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.DeleteDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, existingDC.ID);
                            }
                            else
                            {
                                dc = new DiscountCode();
                                dc.ID = existingDC.ID;
                            }
                            break;
                        }
                    }
                }

                // dc is still null unless the old code's ID was carried forward. In that case an
                // existing code named after the current BackendName supplies the ID, or the
                // default ID of a new DiscountCode is kept.
                if (dc == null)
                {
                    dc = new DiscountCode();
                    //Loop through each code and see if the code needs to be updated
                    foreach (DiscountCode existingDC in dcList)
                    {
                        if (existingDC.Name == profileCategory.BackendName)
                        {
                            dc.ID = existingDC.ID;
                            break;
                        }
                    }
                }

                dc.Name = profileCategory.BackendName;
                dc.Description = profileCategory.DisplayName;
                dc.BrandID = brandID;
                dc.AutoGenerated = DiscountCode.AutoGeneratedTypes.ProductCategory;

                ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.AddEditDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, dc);
                
            }
        }


        /// <summary>
        /// Deletes the first code of codeType for the brand whose name exactly equals
        /// profileItemBackendName. When no code matches, nothing is deleted and no error is raised.
        /// When several codes share the name, only the first one in the list is deleted.
        /// </summary>
        public void DeleteDiscountCodeForProfileItem(bool syncDiscountsAndChargesDataToERP, int brandID, DiscountCode.AutoGeneratedTypes codeType, string profileItemBackendName)
        {
            using (SqlConnection cpConnection = new SqlConnection(this.m_sBrabeRenConnectionString))
            {
                cpConnection.Open();

                //Get Current Discount codes
                TormeVex.NameValue.DiscountCodeList dcList = ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.GetDiscountCodes(cpConnection, brandID, codeType);

                foreach (DiscountCode existingDC in dcList)
                {
                    if (existingDC.Name == profileItemBackendName)
                    {
                        ZALDETIA.RemoteDataAccessSQL.DiscountCodeDataAccess.DeleteDiscountCode(cpConnection, syncDiscountsAndChargesDataToERP, existingDC.ID);
                        break;
                    }
                }


            }
        }
        #endregion



        /// <summary>
        /// Sets the generated price type and customer markup percentage of one price book row. An
        /// ID of zero or less does nothing, matching the rule used by the manufacturer brand
        /// methods that 0 or less means no price book.
        /// </summary>
        public void SetPriceBookType(int priceBookID, int priceTypeID, decimal markupPct)
        {
            if (priceBookID > 0)
            {
                using (SqlConnection connection = new SqlConnection(this.m_sPPlusConnectionString))
                {
                    connection.Open();
                    SqlCommand cmd = connection.CreateCommand();
                    cmd.CommandText = "UPDATE [dbo].[PriceBooksIdentityID] SET [GeneratedPriceType] = @Type, [CustomerPriceMarkupPct] = @MarkupPct WHERE [ID] = @PriceBookID";
                    cmd.Parameters.AddWithValue("@PriceBookID", priceBookID);
                    cmd.Parameters.AddWithValue("@Type", priceTypeID);
                    cmd.Parameters.AddWithValue("@MarkupPct", markupPct);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        //Searches and Filters for ChangeControl Changes
        public List<string> GetMostRecentChangeControlComments(int numComments)
        {
            List<string> ret = new List<string>();
            using (SqlConnection conn = new SqlConnection(_pkHistoryConnectionString))
            {
                conn.Open();
                
                using (SqlCommand cmd = new SqlCommand("GetChangeControlRecentComments", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@NumComments", numComments);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // Only the first column of each row is read, and GetString throws if
                            // that value is DBNull. How many rows come back is decided by the
                            // procedure from @NumComments.
                            ret.Add(rdr.GetString(0));
                        }
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Saves a comment through ChangeControlCommentSave and returns a comment ID. It returns
        /// the procedure's scalar result when there is one, and otherwise the commentID passed in.
        /// For example, passing 0 and getting 42 back returns 42, while an empty result returns 0
        /// unchanged. The machine name is taken from Environment.MachineName, not from an argument.
        /// </summary>
        public int SaveChangeControlComment(int commentID, Guid userID, string windowsUser, string projectID, string comment)
        {
            
            using (SqlConnection conn = new SqlConnection(_pkHistoryConnectionString))
            {
                conn.Open();                
                using (SqlCommand cmd = new SqlCommand("ChangeControlCommentSave", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    
                    cmd.Parameters.AddWithValue("@CommentID", commentID);
                    cmd.Parameters.AddWithValue("@FENMEROUserID", userID);
                    cmd.Parameters.AddWithValue("@WindowsUserName", windowsUser);
                    cmd.Parameters.AddWithValue("@WindowsMachineName", Environment.MachineName);
                    cmd.Parameters.AddWithValue("@ProjectID", projectID);                    
                    cmd.Parameters.AddWithValue("@Comment", comment);

                    object result = cmd.ExecuteScalar();
                    if (result != null && result != DBNull.Value)
                    {
                        commentID = Convert.ToInt32(result);
                    }
                    
                }
            }
            return commentID;
        }

        /// <summary>
        /// Records one change row. RecordID2, CommentID and Details are added only when greater
        /// than zero or non-empty, so zero or empty values leave those parameters out of the call
        /// entirely rather than sending them.
        /// </summary>
        public void SaveChangeControlChange(int action, int objectType, int recordID, int recordID2, int commentID, string details)
        {
            using (SqlConnection conn = new SqlConnection(this._pkHistoryConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("ChangeControlChangeSave", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;                    
                    cmd.Parameters.AddWithValue("@Action", action);
                    cmd.Parameters.AddWithValue("@ObjectType", objectType);
                    cmd.Parameters.AddWithValue("@RecordID", recordID);
                    if(recordID2 > 0)
                    {
                        cmd.Parameters.AddWithValue("@RecordID2", recordID2);
                    }
                    if (commentID > 0)
                    {
                        cmd.Parameters.AddWithValue("@CommentID", commentID);
                    }
                    if(!String.IsNullOrEmpty(details))
                    {
                        cmd.Parameters.AddWithValue("@Details", details);
                    }                   

                    cmd.ExecuteNonQuery();

                }
            }
        }

        /// <summary>
        /// Runs SearchChangeControlHistory with the date range always set and each other filter
        /// added only when it has a value. The rows are then mapped by column position, so the
        /// procedure's column order must match the ordinals read below.
        /// </summary>
        public ChangeControlChangeList SearchChangeControlHistory(ChangeControlSearchFilter filters)
        {
            ChangeControlChangeList ret = new ChangeControlChangeList();
            using (SqlConnection conn = new SqlConnection(_pkHistoryConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SearchChangeControlHistory", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@StartDate", filters.StartDate);
                    cmd.Parameters.AddWithValue("@EndDate", filters.EndDate);
                    if (!String.IsNullOrEmpty(filters.ProjectName))
                    {
                        cmd.Parameters.AddWithValue("@ProjectName", filters.ProjectName);
                    }
                    if (!String.IsNullOrEmpty(filters.UserName))
                    {
                        cmd.Parameters.AddWithValue("@UserName", filters.UserName);
                    }
                    if (!String.IsNullOrEmpty(filters.MachineName))
                    {
                        cmd.Parameters.AddWithValue("@MachineName", filters.MachineName);
                    }
                    if (filters.ObjectTypeID > 0)
                    {
                        cmd.Parameters.AddWithValue("@ObjectType", filters.ObjectTypeID);
                    }
                    if (!String.IsNullOrEmpty(filters.Details))
                    {
                        cmd.Parameters.AddWithValue("@Details", filters.Details);
                    }
                    if (!String.IsNullOrEmpty(filters.Comments))
                    {
                        cmd.Parameters.AddWithValue("@Comments", filters.Comments);
                    }

                    if (filters.RecordID.HasValue)
                    {
                        cmd.Parameters.AddWithValue("@RecordID", filters.RecordID);
                    }

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            ChangeControlChange cc = new ChangeControlChange();
                            cc.ChangeDate = rdr.GetDateTime(0);
                            // Action and ObjectType are read as bytes and widened to int before
                            // the enum cast. The columns must therefore be tinyint, since GetByte
                            // throws on any other column type.
                            cc.Action = (ChangeControlActions)(int)rdr.GetByte(1);
                            cc.ObjectType = (ChangeControlObjectTypes)(int)rdr.GetByte(2);
                            cc.RecordID = rdr.GetInt32(3);
                            // Only RecordID2 and Details are checked for DBNull. The other columns
                            // are read directly and throw if they are null.
                            if (!rdr.IsDBNull(4))
                            {
                                cc.RecordID2 = rdr.GetInt32(4);
                            }
                            if (!rdr.IsDBNull(5))
                            {
                                cc.Details = rdr.GetString(5);
                            }
                            cc.FENMEROUserID = rdr.GetGuid(6);
                            cc.WindowsUserName = rdr.GetString(7);
                            cc.WindowsMachineName= rdr.GetString(8);
                            cc.ProjectName= rdr.GetString(9);
                            cc.Comments = rdr.GetString(10);
                            ret.Add(cc);
                        }
                    }

                }
            }
            // The BrabeRen connection is opened only when there are rows to resolve user names
            // for.
            if (ret.Count > 0)
            {
                // User names are resolved over one BrabeRen connection, with a dictionary caching
                // the name for each FENMEROUserID. For example, 50 rows from 3 distinct users lead
                // to 3 GetUserName calls.
                using (SqlConnection conn = (SqlConnection)this.CreateBrabeRenConnection())
                {
                    Dictionary<Guid, string> dic = new Dictionary<Guid, string>();
                    foreach (ChangeControlChange cc in ret)
                    {
                        if (dic.ContainsKey(cc.FENMEROUserID))
                        {
                            cc.FENMEROUserName = dic[cc.FENMEROUserID];
                        }
                        else
                        {
                            cc.FENMEROUserName = this.GetUserName(cc.FENMEROUserID, conn);
                            dic.Add(cc.FENMEROUserID, cc.FENMEROUserName);
                        }
                    }
                }
            }


            return ret;
        }

        /// <summary>
        /// Returns true when a connection to _pkHistoryConnectionString can be opened and closed.
        /// Any exception returns false, including one raised by a malformed connection string.
        /// </summary>
        public bool TestPKHistoryConnection()
        {
            bool result = true;
            try
            {
                using (SqlConnection con = new SqlConnection(_pkHistoryConnectionString))
                {
                    con.Open();
                }
            }
            catch
            {
                result = false;
            }
            return result;
        }
        #endregion Public Methods
    }
}
