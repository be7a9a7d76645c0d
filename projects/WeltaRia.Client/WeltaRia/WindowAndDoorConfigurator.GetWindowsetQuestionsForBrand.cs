/*
 * Provides brand-specific lookups and line item master helpers for the window and door
 * configurator. Each lookup finds a Brand in m_lBrands by ID and opens a connection with that
 * brand's connection string. It runs one fixed read-only query and turns each row into an entry of
 * a NameGuidValueList or NameIDList. Most lookups append the backend name in parentheses when it
 * differs from the display name, and an unknown brand yields an empty list. The string overloads
 * of the line item master methods deserialize, delegate to the object overload, and serialize the
 * result back. The stock unit update clears the client SKU, runs the product knowledge update,
 * computes stock unit hashes and reprices mulling lines that have client stock units.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;

using WeltaRia;
using WeltaRia.SeldaVexAppConfig;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Interfaces;
using TormeVex.DesktopIntegration;
using TormeVex.DataLibrary;
using TormeVex.Quotation;
using TormeVex.ZALDETIAAssociates;
using TormeVex.StockUnits;
using TormeVex.LogUtility;
using TormeVex.StringResources;
using TormeVex.IFormatable;
using TormeVex.NameValue;
using TormeVex.ABTesting;
using TormeVex.LineItems;
using TormeVex.PerformanceData;
using TormeVex.LicensingCommon;
using TormeVex.Preferences.Preferences;
using TormeVex.Preferences;
using TormeVex.Abstractions.ExceptionHandler;
using TormeVex.Abstractions.Log;
using TormeVex.Abstractions.TraceTool;

using ZALDETIA.StockUnitDataAccess;

using WeltaRia.GrilleApps;
using WeltaRia.MullQuestionset;
using WeltaRia.GrillePatterns;
using WeltaRia.MullValues;
using WeltaRia.MullAnswerset;
using WeltaRia.GrillePatternID;



namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator,
                                                     IConfiguratorNoDomain
    {
        #region Lookup Methods

        // Gets a list of WindowQuestions (Backend name and ID, as well as other info) for the Windowset Questions depending on BrandID, 
        // rather than AppDomain
        public NameGuidValueList GetWindowsetQuestionsForBrand(int BrandID)
        {
            // The list is created before the brand lookup, so an unknown BrandID returns an empty
            // list, never null; callers cannot tell an unknown brand from a brand with no matching
            // rows.
            NameGuidValueList list = new NameGuidValueList();

            // Find returns null for an ID not held in m_lBrands, and the check below turns that
            // into the empty result instead of an exception.
            Brand b = m_lBrands.Find(BrandID);

            if (b != null)
            {
                // The nested using blocks dispose the reader, command and connection in reverse
                // order even when Open, ExecuteReader or a cast throws; nothing is caught here, so
                // such exceptions reach the caller and no partial list is returned.
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString))
                {
                    conn.Open();

                    // The joins keep only layout questions linked to at least one window set, and
                    // DISTINCT collapses a question linked to several window sets into one row.
                    // NOLOCK reads without shared locks, so rows from uncommitted transactions can
                    // appear. There is no ORDER BY, so list order is whatever the server returns.
                    string cmdTxt =
                        "SELECT DISTINCT LQ.QuestionID, LQ.DisplayName, LQ.BackendName " +
                        "FROM LayoutQuestions LQ WITH (NOLOCK) " +
                        "INNER JOIN WindowSetsToLayoutQuestions WSQ WITH (NOLOCK) ON LQ.QuestionID = WSQ.QuestionID " +
                        "INNER JOIN WindowSets WS WITH (NOLOCK) ON WSQ.WindowSetID = WS.WindowSetID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The unboxing cast needs a uniqueidentifier column; a NULL arrives as
                            // DBNull and the cast throws InvalidCastException, which abandons the
                            // whole list.
                            Guid id = (System.Guid)reader["QuestionID"];

                            string displayName = reader["DisplayName"].ToString();
                            string backendName = reader["BackendName"].ToString();

                            // Check to see if the displayName is different than the backend
                            if (displayName != backendName)
                            {
                                // Example: DisplayName "Grid Style" with BackendName "GRID_STY"
                                // becomes "Grid Style (GRID_STY)". The comparison is ordinal and
                                // case-sensitive, so "Color" against "COLOR" also gets the suffix.
                                displayName += String.Format(" ({0})", backendName);
                            }

                            // The decorated name is passed as both the second and the third
                            // constructor argument.
                            list.Add(new NameGuidValue(id, displayName, displayName));
                        }
                    }
                }
            }

            return list;
        }

        // Gets a list of WindowAnswers (Backend Name and ID, as well as other info) for the WindowQuestionID, depending on BrandID, 
        // rather than AppDomain
        public NameGuidValueList GetWindowsetAnswersForBrand(Guid QuestionID, int BrandID)
        {
            // As with the question lookup, an unknown brand gives an empty list.
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null)
            {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString))
                {
                    conn.Open();

                    // The WHERE clause on LQ.QuestionID, reached through the question-to-answer
                    // link table, keeps only answers linked to the given question. The inner join
                    // to LayoutQuestions also drops link rows whose question row no longer exists.
                    // An ID from GetWindowsetQuestionsForBrand fits here because both queries use
                    // LayoutQuestions.QuestionID.
                    string cmdTxt =
                        "SELECT DISTINCT LA.AnswerID, LA.DisplayName, LA.BackendName " +
                        "FROM LayoutAnswers LA WITH (NOLOCK) " +
                        "INNER JOIN LayoutQuestionsToAnswers LQA WITH (NOLOCK) ON LA.AnswerID = LQA.AnswerID " +
                        "INNER JOIN LayoutQuestions LQ WITH (NOLOCK) ON LQA.QuestionID = LQ.QuestionID " +
                        "WHERE LQ.QuestionID = @QID";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    {
                        // AddWithValue infers the SQL type from the CLR value, so the Guid is sent
                        // as a uniqueidentifier parameter and never pasted into the SQL text.
                        command.Parameters.AddWithValue("@QID", QuestionID);

                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Answer IDs are Guids here, like the question IDs; a non-Guid
                                // column value makes the cast throw.
                                Guid id = (System.Guid)reader["AnswerID"];

                                string displayName = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if the displayName is different than the backend
                                if (displayName != backendName)
                                {
                                    // Same decoration rule as for questions: an answer whose names
                                    // match exactly keeps its plain display name.
                                    displayName += String.Format(" ({0})", backendName);
                                }

                                list.Add(new NameGuidValue(id, displayName, displayName));
                            }
                        }
                    }
                }
            }

            return list;
        }

 

        /// <summary>
        /// Follows the same pattern as the window set question lookup, over the grille app tables.
        /// </summary>
        public NameGuidValueList GetGrilleAppQuestionsForBrand(int BrandID)
        {
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null)
            {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString))
                {
                    conn.Open();

                    // A grille app question is returned once if it is linked to any grille app.
                    // The link table references grille apps by GAI, the same integer key
                    // GetGrilleAppsForBrand returns as ID.
                    string cmdTxt =
                        "SELECT DISTINCT GAQ.QuestionID, GAQ.DisplayName, GAQ.BackendName "
                        + " FROM GrilleAppQuestion GAQ WITH (NOLOCK) "
                        + "INNER JOIN GrilleAppToQuestion GATQ WITH (NOLOCK) ON GAQ.QuestionID = GATQ.QuestionID " 
                        + "INNER JOIN GrilleApp GA WITH (NOLOCK) ON GATQ.GAI = GA.GAI";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The cast requires a Guid question ID, as in the layout question
                            // lookups.
                            Guid id = (System.Guid)reader["QuestionID"];

                            string displayName = reader["DisplayName"].ToString();
                            string backendName = reader["BackendName"].ToString();

                            // Check to see if the displayName is different than the backend
                            if (displayName != backendName)
                            {
                                displayName += String.Format(" ({0})", backendName);
                            }

                            // The decorated name again fills both the second and the third
                            // argument.
                            list.Add(new NameGuidValue(id, displayName, displayName));
                        }
                    }
                }
            }


            return list;
        }

        public NameGuidValueList GetGrilleAppAnswersForBrand(Guid QuestionID, int BrandID)
        {
            // Returns the answers for one grille app question; pair it with an ID from
            // GetGrilleAppQuestionsForBrand.
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null)
            {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString))
                {
                    conn.Open();

                    // Only answers linked through GrilleAppQuestionToAnswer to the given question
                    // ID are returned, each once because of DISTINCT.
                    string cmdTxt =
                        "SELECT DISTINCT GAA.AnswerID, GAA.DisplayName, GAA.BackendName "
                        +" FROM GrilleAppAnswer GAA WITH (NOLOCK) "
                        + "INNER JOIN GrilleAppQuestionToAnswer GAQA WITH (NOLOCK) ON GAA.AnswerID = GAQA.AnswerID "
                        + "INNER JOIN GrilleAppQuestion GAQ WITH (NOLOCK) ON GAQA.QuestionID = GAq.QuestionID "
                        + "WHERE GAQ.QuestionID = @QID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    {
                        // The Guid is bound as a parameter, so the same query text is sent for
                        // every question.
                        command.Parameters.AddWithValue("@QID", QuestionID);

                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                Guid id = (System.Guid)reader["AnswerID"];

                                string displayName = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if the displayName is different than the backend
                                if (displayName != backendName)
                                {
                                    // Example: DisplayName "Colonial" and BackendName "COL" give
                                    // "Colonial (COL)".
                                    displayName += String.Format(" ({0})", backendName);
                                }

                                list.Add(new NameGuidValue(id, displayName, displayName));
                            }
                        }
                    }
                }
            }


            return list;
        }

        public NameIDList GetGrilleAppsForBrand(int BrandID) {
            // Unlike the lookups above, these entries use integer IDs and carry only a name.
            NameIDList list = new NameIDList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // There is no join or filter: every GrilleApp row in the brand database is
                    // returned, and DisplayName is used as it is, without a backend suffix.
                    string cmdTxt =
                        "SELECT GAI, DisplayName FROM GrilleApp  WITH (NOLOCK) ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader()) {
                        while (reader.Read()) {

                            // GAI must be a SQL int; the unboxing cast throws for NULL or for any
                            // other integer type such as bigint or smallint.
                            int id = (int)reader["GAI"];

                            string name = reader["DisplayName"].ToString();
                            // A fresh NameID is built per row, so each list entry is independent
                            // of the others.
                            NameID newNameId = new NameID();
                            newNameId.ID = id;
                            newNameId.Name = name;

                            list.Add(newNameId);
                        }
                    }
                }
            }

            return list;
        }

        public NameIDList GetGrillePatternsForBrand(int BrandID) {
            NameIDList list = new NameIDList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Every GrillePattern row is returned with no filter or join.
                    string cmdTxt =
                        "SELECT GPI, DisplayName, BackendName FROM GrillePattern WITH (NOLOCK) ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader()) {
                        while (reader.Read()) {
                            int id = (int)reader["GPI"];

                            // The entry name is the display name alone, without the backend suffix
                            // the question and answer lookups add.
                            string name = reader["DisplayName"].ToString();
                            
                            NameID newNameId = new NameID();
                            newNameId.ID = id;
                            newNameId.Name = name;

                            list.Add(newNameId);
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Same integer-ID result type as the grille lookups, but filtered by orientation.
        /// </summary>
        public NameIDList GetMullsForBrand(int BrandID, int Orientation) {
            NameIDList list = new NameIDList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Orientation is matched by equality against the int passed in, so one brand
                    // yields a separate list per orientation value and no rows for a value that no
                    // mull has.
                    string cmdTxt =
                        "SELECT MullID, DisplayName, BackendName FROM Mulls WITH (NOLOCK) WHERE Orientation = @Orientation";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn)) {
                        // The int is bound as a parameter, so the SQL type is inferred from the
                        // int value.
                        command.Parameters.AddWithValue("@Orientation", Orientation);

                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                // MullID must be a SQL int for this cast to succeed.
                                int id = (int)reader["MullID"];

                                string name = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if we need to display the backend name
                                if (name != backendName) {
                                    // Example: name "Flat" with backend "FLT" becomes "Flat
                                    // (FLT)"; identical names are left alone.
                                    name += String.Format(" ({0})", backendName);
                                }
                            
                                NameID newNameId = new NameID();
                                newNameId.ID = id;
                                newNameId.Name = name;

                                list.Add(newNameId);
                            }
                        }
                    }
                }
            }

            return list;
        }


        public NameGuidValueList GetMullValuesForBrand(int BrandID)
        {
            // Unlike GetMullsForBrand, this reads the MullValues table, which has Guid IDs, and
            // does not filter by orientation.
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // The whole MullValues table is read; orientation is returned per row instead
                    // of being used as a filter.
                    string cmdTxt =
                        "SELECT MullID, DisplayName, BackendName, MullOrientation FROM MullValues WITH (NOLOCK) ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn)) {
                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                Guid id = (System.Guid)reader["MullID"];

                                string displayName = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();
                                // ToString turns the orientation column into text whatever its SQL
                                // type is.
                                string orientation = reader["MullOrientation"].ToString();

                                // Check to see if we need to display the backend name
                                if (displayName != backendName) {
                                    displayName += String.Format(" ({0})", backendName);
                                }

                                // The third argument here is the orientation text, not the display
                                // name, so each entry carries its orientation alongside the
                                // decorated name.
                                list.Add(new NameGuidValue(id, displayName, orientation));
                            }
                        }
                    }
                }
            }

            return list;
        }

        // Mull Types are the values of the enum MullTypes
        public NameIDList GetMullTypes() 
        {   
            // No database access and no brand are involved; the result depends only on the
            // MullTypes enum.
            NameIDList list = new NameIDList();

            // Enum.GetValues returns the values sorted by their underlying number; each entry's ID
            // is that number and its name is the member name from ToString.
            foreach(MullTypes t in Enum.GetValues(typeof(MullTypes)))
            {
                NameID newNameId = new NameID();
                newNameId.ID = (int)t;
                newNameId.Name = t.ToString();

                list.Add(newNameId);    
            }

            return list;
        }


        public NameIDList GetMullExtensibleQuestionsForBrand(int BrandID) {
            // Mull questions use integer IDs, unlike the Guid-based layout and grille app
            // questions.
            NameIDList list = new NameIDList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Only questions linked to at least one mull through MullsToMullQuestions are
                    // returned, each once because of DISTINCT.
                    string cmdTxt =
                       " SELECT DISTINCT MQ.QuestionID, MQ.DisplayName, MQ.BackendName "
                       +" FROM MullQuestions MQ WITH (NOLOCK) "
                       +" INNER JOIN MullsToMullQuestions MMQ WITH (NOLOCK) ON MQ.QuestionID = MMQ.QuestionID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader()) {
                        while (reader.Read()) {
                            // QuestionID must be a SQL int here; the same name is a Guid column in
                            // the layout and grille app tables.
                            int id = (int)reader["QuestionID"];

                            string name = reader["DisplayName"].ToString();
                            string backendName = reader["BackendName"].ToString();

                            // Check to see if we need to display the backend name
                            if (name != backendName) {
                                name += String.Format(" ({0})", backendName);
                            }

                            NameID newNameId = new NameID();
                            newNameId.ID = id;
                            newNameId.Name = name;

                            list.Add(newNameId);
                        }
                    }
                }
            }

            return list;
        }


        public NameIDList GetMullExtensibleAnswersForBrand(int QuestionID, int BrandID) {
            // Returns the answers for one mull question; pair it with an ID from
            // GetMullExtensibleQuestionsForBrand.
            NameIDList list = new NameIDList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Answers are reached through MullQuestionsToMullAnswers and filtered to the
                    // one question ID.
                    string cmdTxt =
                        "SELECT DISTINCT MA.AnswerID, MA.DisplayName, MA.BackendName FROM MullAnswers MA WITH (NOLOCK) "
                        + "INNER JOIN MullQuestionsToMullAnswers MQMA WITH (NOLOCK) ON MA.AnswerID = MQMA.AnswerID "
                        + "INNER JOIN MullQuestions MQ WITH (NOLOCK) ON MQMA.QuestionID = MQ.QuestionID "
                        +"WHERE MQ.QuestionID = @QID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn)) {
                        // The int question ID is bound as a parameter, not concatenated into the
                        // query.
                        command.Parameters.AddWithValue("@QID", QuestionID);

                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                // AnswerID must be a SQL int for the unboxing cast.
                                int id = (int)reader["AnswerID"];

                                string name = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if we need to display the backend name
                                if (name != backendName) {
                                    name += String.Format(" ({0})", backendName);
                                }

                                NameID newNameId = new NameID();
                                newNameId.ID = id;
                                newNameId.Name = name;

                                list.Add(newNameId);
                            }
                        }
                    }
                }
            }

            return list;

        }

        /// <summary>
        ///  Get a list of WindowDimension (Backend name and ID, as well as other info) for the WindowDimensions depending on BrandID, 
        ///  (NOT DEPENDANT ON APPDOMAIN!)
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public NameGuidValueList GetWindowDimensionsForBrand(int BrandID) {
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Every row of dbo.WindowDimensions is returned, with no link to window sets
                    // or any other filter.
                    string cmdTxt =
                       "SELECT DimensionID, DisplayName, BackendName "
                       + "FROM dbo.WindowDimensions WITH (NOLOCK) ";     

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader()) {
                        while (reader.Read()) {
                            // DimensionID must be a uniqueidentifier column; NULL or another type
                            // makes the cast throw.
                            Guid id = (System.Guid)reader["DimensionID"];

                            string displayName = reader["DisplayName"].ToString();
                            string backendName = reader["BackendName"].ToString();

                            // Check to see if the displayName is different than the backend
                            if (displayName != backendName) {
                                displayName += String.Format(" ({0})", backendName);
                            }

                            // As in the question lookups, the decorated name fills both the second
                            // and third argument.
                            list.Add(new NameGuidValue(id, displayName, displayName));
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Gets a list of WindowDimensionAnswers (Backend Name and ID, as well as other info) for the WindowDimensionID, depending on BrandID, 
        /// NOT TIED TO ANY APPDOMAIN FOR BRANDS!
        /// </summary>
        /// <param name="WindowDimensionID"></param>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public NameGuidValueList GetWindowDimensionAnswersForBrand(Guid WindowDimensionID, int BrandID) {
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();


                    // The CASE uses BackendName when DisplayName is NULL or empty, so the equality
                    // test below then holds and no suffix is added. AnswerOrder takes part in
                    // DISTINCT, so rows that differ only in AnswerOrder both appear, and there is
                    // no ORDER BY. The link table has no NOLOCK hint, unlike WDA.
                    string cmdTxt =
                        "SELECT DISTINCT WDA.AnswerID, WDA.AnswerOrder, CASE WHEN ISNULL(WDA.DisplayName, '') = '' THEN WDA.BackendName "
                        + " ELSE WDA.DisplayName END AS DisplayName, WDA.BackendName FROM WindowDimensionAnswers WDA WITH (NOLOCK) "
                        + "INNER JOIN WindowDimensionsToDimensionAnswers WDTDA ON WDA.AnswerID = WDTDA.AnswerID "
                        + "WHERE WDTDA.DimensionID = @WDID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn)) {
                        // The dimension Guid is bound as a parameter and matched against
                        // WindowDimensionsToDimensionAnswers.DimensionID directly, without joining
                        // the dimensions table.
                        command.Parameters.AddWithValue("@WDID", WindowDimensionID);

                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                Guid id = (System.Guid)reader["AnswerID"];

                                // This reads the DisplayName alias produced by the CASE, not the
                                // raw column.
                                string displayName = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if the displayName is different than the backend
                                if (displayName != backendName) {
                                    displayName += String.Format(" ({0})", backendName);
                                }

                                list.Add(new NameGuidValue(id, displayName, displayName));
                            }
                        }
                    }
                }
            }


            return list;
        }

        // GetWindowsetDimensionsForBrand (Backend name and ID, as well as other info) for the Windowset Dimensions depending on BrandID, 
        // NOT dependent on AppDomain or CultureID
        public NameGuidValueList GetWindowsetDimensionsForBrand(int BrandID) {
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Only dimensions linked to at least one window set are returned. Neither
                    // table carries a NOLOCK hint, so this query takes normal shared locks, unlike
                    // most lookups here.
                    string cmdTxt =
                         "SELECT DISTINCT D.DimensionID, D.DisplayName, D.BackendName FROM Dimensions D "
                         + "INNER JOIN WindowSetsToDimensions WSD ON D.DimensionID = WSD.DimensionID ";                       

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn))
                    using (SqlDataReader reader = command.ExecuteReader()) {
                        while (reader.Read()) {
                            // The cast needs a Guid dimension ID.
                            Guid id = (System.Guid)reader["DimensionID"];

                            string displayName = reader["DisplayName"].ToString();
                            string backendName = reader["BackendName"].ToString();

                            // Check to see if the displayName is different than the backend
                            if (displayName != backendName) {
                                displayName += String.Format(" ({0})", backendName);
                            }

                            list.Add(new NameGuidValue(id, displayName, displayName));
                        }
                    }
                }
            }

            return list;
        }


        /// <summary>
        /// Gets a list of WindowsetDimensionAnswers (Backend Name and ID, as well as other info) for the DimensionID, depending on BrandID, 
        /// NOT TIED TO ANY APPDOMAIN FOR BRANDS!
        /// </summary>
        /// <param name="DimensionID"></param>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public NameGuidValueList GetWindowsetDimensionAnswersForBrand(Guid DimensionID, int BrandID) {
            NameGuidValueList list = new NameGuidValueList();

            Brand b = m_lBrands.Find(BrandID);

            if (b != null) {
                using (SqlConnection conn = new SqlConnection(b.SqlConnectionString)) {
                    conn.Open();

                    // Answers are filtered through DimensionsToDimensionAnswers by the given
                    // dimension ID; NOLOCK applies only to DimensionAnswers.
                    string cmdTxt =
                        "SELECT DISTINCT DA.AnswerID, DA.DisplayName, DA.BackendName FROM DimensionAnswers DA WITH (NOLOCK) "
                        + "INNER JOIN DimensionsToDimensionAnswers DDA ON DA.AnswerID = DDA.AnswerID "
                        + "WHERE DDA.DimensionID = @DID ";

                    using (SqlCommand command = new SqlCommand(cmdTxt, conn)) {
                        // An ID from GetWindowsetDimensionsForBrand fits here, since both queries
                        // use the same DimensionID key of the link tables.
                        command.Parameters.AddWithValue("@DID", DimensionID);

                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                Guid id = (System.Guid)reader["AnswerID"];

                                string displayName = reader["DisplayName"].ToString();
                                string backendName = reader["BackendName"].ToString();

                                // Check to see if the displayName is different than the backend
                                if (displayName != backendName) {
                                    displayName += String.Format(" ({0})", backendName);
                                }

                                list.Add(new NameGuidValue(id, displayName, displayName));
                            }
                        }
                    }
                }
            }


            return list;
        }
        #endregion


        public List<int> RemoveValueAddBranchList(ref string lineItemMaster)
        {
            return null;
        }

        public virtual string GenerateBoneyardMatchingHashCode(string sUnitConfig, int iPKVersion, bool IncludeInactive) {
            return string.Empty;
        }

        public bool NewLineItemMasterFromStockUnit(ref string sLIM)
        {
            // The string overload deserializes into a new line item master, delegates to the
            // object overload, then writes the serialization back into sLIM so the caller's string
            // reflects the result.
            clsLineItemMaster oLineItemMaster = new clsLineItemMaster();
            oLineItemMaster.LoadSerialization(sLIM);
            bool result = NewLineItemMasterFromStockUnit(ref oLineItemMaster);
            // The object overload takes the instance by ref and may hand back a different one, so
            // the serialization is read from the variable after the call.
            if (oLineItemMaster != null)
                sLIM = oLineItemMaster.GetSerialization();
            return result;
        }

        public bool NewLineItemMasterFromStockUnit(ref clsLineItemMaster oLIM)
        {
            // The copy update works on a params object, so the line item master is wrapped before
            // the call.
            CallConfiguratorCopyParams callparams = new CallConfiguratorCopyParams();
            callparams.LineItemMaster = oLIM;
            bool result = UpdateLineItemMasterForCopy(callparams);
            // Reading the property back hands the caller whatever instance the params object holds
            // after the update, whether it is the same one or a new one.
            oLIM = callparams.LineItemMaster;
            return result;
        }

        public bool LoadNewLineItemMasterFromUnitConfig(ref string sLIM)
        {
            // Same deserialize, delegate and reserialize pattern as
            // NewLineItemMasterFromStockUnit.
            clsLineItemMaster oLineItemMaster = new clsLineItemMaster();
            oLineItemMaster.LoadSerialization(sLIM);
            bool result = LoadNewLineItemMasterFromUnitConfig(ref oLineItemMaster);
            if (oLineItemMaster != null)
                sLIM = oLineItemMaster.GetSerialization();
            return result;
        }

        public bool LoadNewLineItemMasterFromUnitConfig(ref clsLineItemMaster oLIM)
        {
            // A window group is built for the line item master, and its UnitConfiguration string
            // is then loaded into that group.
            AWindowGroup oWG = GetNewWindowGroup(oLIM);
            // Preferences are passed only when the preferences field is set and the app config
            // flag ApplyPrefsToLostAnswersOnUpdate is on; the short-circuit means the flag is not
            // read when m_lPreferences is null.
            if (m_lPreferences != null && oWG.SeldaVexAppConfig.ApplyPrefsToLostAnswersOnUpdate)
            {
                oWG.LoadSerialization(oLIM.UnitConfiguration, false, true, m_lPreferences);
            }
            else
            {
                oWG.LoadSerialization(oLIM.UnitConfiguration, false, true);
            }
            // Quantity is forced to 1 whatever the stored configuration held, before the group is
            // turned into a new line.
            oWG.Quantity = 1;
            // The converted line item master, with status NotSet, replaces the caller's instance
            // through the ref parameter.
            oLIM = this.ConvertWGToLIMForNewLine(oLIM, oWG, ConfigurationStatus.NotSet, false,true);
            // The method always returns true; a failure shows only as an exception from one of the
            // calls above.
            return true;
        }

        public bool UpdateStockUnitProductKnowledge(ref string lom, ref string Changes, bool IgnoreChangedPKData,out string HashCodes, out string[] OverridePriceModsPerLine)
        {
            // The string overload calls the object overload with ForceSaveSKUs set to false.
            clsLineItemMaster oLIM = new clsLineItemMaster();
            oLIM.LoadSerialization(lom);
            StockUnitHashCodeList sHashList; 
            clsNameValueVisibleList[] oPriceModList;
            // The object overload always assigns a new hash list, even when it fails, so sHashList
            // is never null afterwards.
            bool result = UpdateStockUnitProductKnowledge(ref oLIM, ref Changes, IgnoreChangedPKData, false, out sHashList, out oPriceModList);
            if (oLIM != null)
            {
                // On failure or when no client stock units apply, the hash list may be empty and
                // oPriceModList is null, and both are still serialized into the out parameters.
                HashCodes = sHashList.GetSerialization();
                lom = oLIM.GetSerialization();
                OverridePriceModsPerLine = clsNameValueVisibleList.GetSerialization(oPriceModList, true);
            }
            else
            {
                HashCodes = null;
                OverridePriceModsPerLine = null;
            }
            return result;
        }

        public bool UpdateStockUnitProductKnowledge
            (ref TormeVex.Quotation.clsLineItemMaster oLIM, ref string Changes, bool IgnoreChangedPKData, bool ForceSaveSKUs, out StockUnitHashCodeList HashCodes, out TormeVex.NameValue.clsNameValueVisibleList[] OverridePriceModsPerLine)
        {
            // The client SKU ID is read before ApplyClientSKU is called with nulls, so it is still
            // available for the stock unit lookup further down.
            int iSKU = oLIM.ClientSKUID;
            oLIM.ApplyClientSKU(null, null);
            // This field is set to true and not reset in this method, so later calls on this
            // configurator instance also see it as true.
            m_NoClientStockUnits = true;

            DateTime dCheckPoint;
            // The params object carries the line item master, the changes XML and the ignore flag
            // in, and returns the results through SerializedLineItemMaster and ChangesXML.
            UpdateProductKnowledgeParams oParams = new UpdateProductKnowledgeParams(oLIM, Changes, IgnoreChangedPKData);
            bool bResult = this.UpdateProductKnowledge(oParams, ForceSaveSKUs);
            // The line item master and Changes are refreshed before the result is checked, so the
            // caller sees them even when the update fails.
            oLIM.LoadSerialization(oParams.SerializedLineItemMaster);
            Changes = oParams.ChangesXML;
            // Capacity 3 matches the largest number of hashes added below.
            HashCodes = new StockUnitHashCodeList(3);
            OverridePriceModsPerLine = null;
            // On failure the caller gets an empty hash list and null price modifiers.
            if (!bResult)
                return false;

            //Generate HashCodes after being pre-priced
            HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.NonColorMonotonicFingerprint));
            HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.SimpleMonotonicFingerprint));
            if (this.windowgroup.SeldaVexAppConfig.PKSetsStockUnitHash)
                HashCodes.Add(this.windowgroup.CalculateSKUHashCode(ZensaVik.ProductKnowledgeSets));   

            //Update client stock unit fields for any mulling sub lines
            if (iSKU > 0 && m_oSKUDA != null)
            {
                // Looks up the line item stock unit descriptions tied to the saved SKU for this
                // brand; an empty result skips the repricing entirely.
                StockUnitDescriptionList oLISKU = m_oSKUDA.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(iSKU, oLIM.BrandID);
                if (oLISKU.Count > 0)
                {
                    // One slot per line, indexed like oLIM.LineItems. When
                    // RunSecondPassForMullingGroups is on, the array is returned with every slot
                    // null.
                    OverridePriceModsPerLine = new clsNameValueVisibleList[oLIM.LineItems.Count];
                    // The window group takes back the client SKU that was cleared from the line
                    // item master at the start.
                    this.windowgroup.ClientStockUnitID = iSKU;

                    if (!windowgroup.SeldaVexAppConfig.RunSecondPassForMullingGroups)
                    {
                        //The windowgroup pricing process handles mulling group stockunits
                        for (int lineIndex = 0; lineIndex < oLIM.LineItems.Count; lineIndex++)
                        {
                            TormeVex.Quotation.clsLineItem oLine = (TormeVex.Quotation.clsLineItem)oLIM.LineItems[lineIndex];
                            AVSACommon clickBlocker = null;
                            // A line is matched to a mull window group by ID equal to LineItemID;
                            // the first match wins, and its CommonDLL is the object that gets
                            // repriced.
                            foreach (AMullWindowGroup oMWG in this.windowgroup.mullWindowGroups)
                            {
                                if (oMWG.ID == oLine.LineItemID)
                                {
                                    clickBlocker = oMWG.CommonDLL;
                                    break;
                                }
                            }

                            if (clickBlocker == null)
                            {
                                // Additional lines are searched only when no mull group matched;
                                // without a break, a later match overwrites an earlier one.
                                foreach (AVSACommon oAVSA in this.windowgroup.AdditionalLines)
                                {
                                    if (oAVSA.ID == oLine.LineItemID)
                                        clickBlocker = oAVSA;
                                }
                            }

                            //Lookup client stock unit
                            if (clickBlocker != null)
                            {
                                // The stock unit is matched by line Number, not by LineItemID;
                                // when none matches, the object keeps its current
                                // ClientStockUnitID.
                                StockUnitDescription sSKU = oLISKU.GetByLineNumber(oLine.Number);
                                if (sSKU != null)
                                    clickBlocker.ClientStockUnitID = sSKU.SKUID; 

                                // The timestamp is taken just before Pricing, so the performance
                                // record spans only the repricing.
                                dCheckPoint = DateTime.Now;

                                clickBlocker.Pricing();

                                // A timed record is written only when the config app object
                                // exists, it records performance data, and the static performance
                                // object is set. The record uses the window set identifier, the
                                // session ID, the UX flag and the current brand.
                                if ((m_ConfigAppObject != null) && (m_ConfigAppObject.RecordPerformanceData))
                                {
                                    if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
                                    {
                                        AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(dCheckPoint, DateTime.Now, TimedInfoOperation.PricingMullGroup, true, ConfiguratorTypes.SeldaVex, Windowset.GetIdentifierForWindowSetList(this.windowgroup.WindowSets),
                                                                                                                            m_ConfigAppObject.ConfiguratorSessionID, this.UseUXConfigurator(), this.windowgroup.DataAccess.CurrentBrandID);
                                    }
                                }

                                // The list is sized to the modifier count, and each modifier is
                                // cloned so later changes to the repriced object's modifiers do
                                // not alter the returned lists.
                                OverridePriceModsPerLine[lineIndex] = new clsNameValueVisibleList(clickBlocker.PricingModifiers.Count);

                                foreach (clsNameValueVisible oNVV in clickBlocker.PricingModifiers)
                                {
                                    OverridePriceModsPerLine[lineIndex].Add((clsNameValueVisible)oNVV.Clone());
                                }

                            }
                            else
                            {
                                //for things like glazing kit there will not be a MWG; instead clone the pricemods
                                OverridePriceModsPerLine[lineIndex] = (clsNameValueVisibleList)oLine.PricingModifiers.Clone();
                            }
                        } //End loop through lines
                    }
                }
            }

            // bResult is always true here, since a failed update returned earlier.
            return bResult;

        }
    }
}
