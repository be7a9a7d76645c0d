/*
 * Reads and writes touch times, the service, component and problem records tied to them, the
 * relationships linking these, touch time pricing, line item touch times and warranties. Each
 * operation calls one named stored procedure. Public methods open their own connection with
 * GetSqlConnection, apply CommandTimeOut and map reader columns onto new objects; where a column
 * is checked for NULL, that property keeps its default. Every write that owns its connection then
 * calls UpdateUsersLastServerUpdate on that same connection before disposing it. Methods taking a
 * TouchTimesContext choose the procedure from the context and return an empty or zero result when
 * no case matches. The private helpers run on a connection the caller passes in and leave it open.
 */
using System;
using System.Data;
using System.Collections.Generic;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using System.Data.SqlClient;
using TormeVex.Quotation;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns every touch time for the license, one TouchTime per row, and an empty list when
        /// there are no rows; a NULL ID or Time leaves that property at its default.
        /// </summary>
        public override TouchTimeList GetAllTouchTimes(int licenseID) {
            TouchTimeList oTouchTimes = new TouchTimeList();

            // ExecuteReader is called without Open, so GetSqlConnection must hand back an already
            // open connection or the call throws InvalidOperationException; the using blocks
            // dispose reader, command and connection in reverse order even when an exception
            // escapes.
            using (SqlConnection conn = GetSqlConnection())            {
                using (SqlCommand cmd = new SqlCommand("GetAllTouchTimes", conn))                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        while (dr.Read())                        {
                            TouchTime oTime = new TouchTime();
                            if (dr["ID"] != DBNull.Value)
                                oTime.ID = Convert.ToInt32(dr["ID"]);
                            if (dr["Time"] != DBNull.Value)
                                oTime.Time = Convert.ToInt32(dr["Time"]);
                            
                            oTouchTimes.Add(oTime);
                        }
                    }
                }
            }

            return oTouchTimes;
        }

        /// <summary>
        /// Saves one touch time and returns the procedure's scalar converted to int. A null scalar,
        /// which is what an empty result gives, becomes 0, while a DBNull scalar makes
        /// Convert.ToInt32 throw InvalidCastException.
        /// </summary>
        public override int UpdateTouchTime(int ID, int Time, int licenseID) {
            int retValue = 0;
            using (SqlConnection conn = GetSqlConnection())            {
                using (SqlCommand cmd = new SqlCommand("AddEditTouchTime", conn))                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.Parameters.AddWithValue("@Time", Time);
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    retValue = Convert.ToInt32(cmd.ExecuteScalar());
                }

                // This runs after the command's using block has disposed the command but while
                // conn is still open. So the last-update stamp is written only after the save
                // succeeds; an exception from ExecuteScalar skips it.
                UpdateUsersLastServerUpdate(conn);
            }

            return retValue;

        }

        public override void DeleteTouchTime(TouchTimesContext eContext, int ID) {

            string strSProcName = null;
            switch (eContext) {
                case TouchTimesContext.All:
                    // All stands for the touch time itself, so the ID takes the fourth,
                    // TouchTimeID, position.
                    DeleteTouchTimeRelationships(0, 0, 0, ID);
                    strSProcName = "DeleteTouchTime";
                    break;
                case TouchTimesContext.Service:
                    DeleteTouchTimeRelationships(0, ID, 0, 0);
                    strSProcName = "DeleteTouchTimeService";
                    break;
                case TouchTimesContext.Component:
                    DeleteTouchTimeRelationships(ID, 0, 0, 0);
                    strSProcName = "DeleteTouchTimeComponent";
                    break;
                case TouchTimesContext.Problem:
                    DeleteTouchTimeRelationships(0, 0, ID, 0);
                    strSProcName = "DeleteTouchTimeProblem";
                    break;
            }

            // A context with no case leaves the name null. Nothing has been deleted at this point,
            // so returning leaves the database untouched.
            if (string.IsNullOrEmpty(strSProcName)) {
                return;
            }

            // The relationship delete above ran on its own connection and stamped the last update
            // there. This delete uses a second connection, with no transaction shared between the
            // two, so if this step throws the relationship rows stay deleted.
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand(strSProcName, conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);

                    cmd.ExecuteNonQuery();

                }

                UpdateUsersLastServerUpdate(conn);


            }
        }
        /// <summary>
        /// Loads the one service, component or problem record with this ID, reading only the first
        /// row. There is no All case, so All or any unmatched context returns an empty
        /// TouchTimeData without querying, and so does an ID that matches no row.
        /// </summary>
        public override TouchTimeData GetTouchTimeData(int ID, TouchTimesContext eContext) {
            TouchTimeData oData = new TouchTimeData();

            string strSProcName = null;
            switch (eContext) {
                case TouchTimesContext.Service:
                    strSProcName = "GetTouchTimeService";
                    break;
                case TouchTimesContext.Component:
                    strSProcName = "GetTouchTimeComponent";
                    break;
                case TouchTimesContext.Problem:
                    strSProcName = "GetTouchTimeProblem";
                    break;
            }

            if (string.IsNullOrEmpty(strSProcName)) {
                return oData;
            }

            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand(strSProcName, conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);

                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        if (dr.Read()) {
                            if (dr["ID"] != DBNull.Value)
                                oData.ID = Convert.ToInt32(dr["ID"]);
                            if (dr["Code"] != DBNull.Value)
                                oData.Code = Convert.ToString(dr["Code"]);
                            if (dr["Name"] != DBNull.Value)
                                oData.Name = Convert.ToString(dr["Name"]);
                            if (dr["Description"] != DBNull.Value)
                                oData.Description = Convert.ToString(dr["Description"]);
                        }
                    }
                }
            }

            return oData;
        }
        /// <summary>
        /// This method and the two after it pass their arguments unchanged to
        /// m_oResourceSchedulingDataAccess and return its list as is.
        /// </summary>
        public override List<int> GetTouchTimeServiceRelationships(int problemID, int componentID) {
            return m_oResourceSchedulingDataAccess.GetTouchTimeServiceRelationships(problemID, componentID);
        }

        public override List<int> GetTouchTimeProblemRelationships(int serviceID, int componentID) {
            return m_oResourceSchedulingDataAccess.GetTouchTimeProblemRelationships(serviceID, componentID);
        }

        public override List<int> GetTouchTimeComponentRelationships(int serviceID, int problemID) {
            return m_oResourceSchedulingDataAccess.GetTouchTimeComponentRelationships(serviceID, problemID);
        }
        /// <summary>
        /// Lists every service, component or problem record for the license. As in
        /// GetTouchTimeData, All or an unmatched context returns an empty list without connecting.
        /// </summary>
        public override TouchTimeDataList GetAllTouchTimeData(TouchTimesContext eContext, int licenseID) {
            TouchTimeDataList oList = new TouchTimeDataList();

            string strSProcName = null;
            switch (eContext) {
                case TouchTimesContext.Service:
                    strSProcName = "GetAllTouchTimeServices";
                    break;
                case TouchTimesContext.Component:
                    strSProcName = "GetAllTouchTimeComponents";
                    break;
                case TouchTimesContext.Problem:
                    strSProcName = "GetAllTouchTimeProblems";
                    break;
            }

            if (string.IsNullOrEmpty(strSProcName)) {
                return oList;
            }

            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand(strSProcName, conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        while (dr.Read()) {
                            TouchTimeData oData = new TouchTimeData();
                            if (dr["ID"] != DBNull.Value)
                                oData.ID = Convert.ToInt32(dr["ID"]);
                            if (dr["Code"] != DBNull.Value)
                                oData.Code = Convert.ToString(dr["Code"]);
                            if (dr["Name"] != DBNull.Value)
                                oData.Name = Convert.ToString(dr["Name"]);
                            if (dr["Description"] != DBNull.Value)
                                oData.Description = Convert.ToString(dr["Description"]);

                            oList.Add(oData);
                        }
                    }
                }
            }

            return oList;
        }

        /// <summary>
        /// Saves one service, component or problem record through the context's AddEdit procedure
        /// and returns its scalar as an int, with 0 for a null scalar. All or an unmatched context
        /// returns 0 without connecting, so that result looks the same as an empty scalar.
        /// </summary>
        public override int UpdateTouchTimeData(TouchTimesContext eContext, int ID, string Code, string Name, string Description, int licenseID) {
            int retValue = 0;

            string strSProcName = null;
            switch (eContext) {
                case TouchTimesContext.Service:
                    strSProcName = "AddEditTouchTimeService";
                    break;
                case TouchTimesContext.Component:
                    strSProcName = "AddEditTouchTimeComponent";
                    break;
                case TouchTimesContext.Problem:
                    strSProcName = "AddEditTouchTimeProblem";
                    break;
            }

            if (string.IsNullOrEmpty(strSProcName)) {
                return retValue;
            }

            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand(strSProcName, conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.Parameters.AddWithValue("@Code", Code);
                    cmd.Parameters.AddWithValue("@Name", Name);
                    // A null Description and an empty string both reach the procedure as a missing
                    // @Description, because neither one is added.
                    if (!string.IsNullOrEmpty(Description)) {
                        cmd.Parameters.AddWithValue("@Description", Description);
                    }
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    retValue = Convert.ToInt32(cmd.ExecuteScalar());

                }

                UpdateUsersLastServerUpdate(conn);
            }

            return retValue;
        }
        /// <summary>
        /// Reports whether a touch time or one of its records is still referenced, by calling
        /// TouchTimeDataInUse with the ID in the matching slot (component, service, problem). For
        /// All, it fetches the touch time's relationships and tests each one's full component,
        /// service and problem combination. Unmatched contexts return false.
        /// </summary>
        public override bool TouchTimeInUse(TouchTimesContext eContext, int ID) {

            bool bRes = false;
            switch (eContext) {
                case TouchTimesContext.Service:
                    bRes = TouchTimeDataInUse(0, ID, 0);
                    break;
                case TouchTimesContext.Component:
                    bRes = TouchTimeDataInUse(ID, 0, 0);
                    break;
                case TouchTimesContext.Problem:
                    bRes = TouchTimeDataInUse(0, 0, ID);
                    break;
                case TouchTimesContext.All:
                    TouchTimeRelationshipList relationships = GetTouchTimeRelationships(0, 0, 0, ID);
                    foreach (TouchTimeRelationship relationship in relationships) {
                        // The check comes before the query, so the loop ends on the iteration
                        // after the first hit. Example: with relationships (3,0,5) and (1,2,0), if
                        // (3,0,5) is in use then (1,2,0) is never queried. A touch time with no
                        // relationships gives false.
                        if (bRes) {
                            break;
                        }
                        bRes = TouchTimeDataInUse(relationship.ComponentID, relationship.ServiceID, relationship.ProblemID);
                    }
                    break;
            }
            return bRes;
        }

        /// <summary>
        /// Only IDs above zero are sent, so 0 or a negative value removes that ID from the check
        /// and the procedure sees the parameter as missing. Passing all zeros sends no parameters.
        /// </summary>
        public override bool TouchTimeDataInUse(int ComponentID, int ServiceID, int ProblemID) {
            bool bRes = false;
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("TouchTimeDataInUse", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    if (ComponentID > 0) {
                        cmd.Parameters.AddWithValue("@ComponentID", ComponentID);
                    }
                    if (ServiceID > 0) {
                        cmd.Parameters.AddWithValue("@ServiceID", ServiceID);
                    }
                    if (ProblemID > 0) {
                        cmd.Parameters.AddWithValue("@ProblemID", ProblemID);
                    }

                    object ans = cmd.ExecuteScalar();
                    // Only a boxed int equal to 1 counts as in use. A null from an empty result,
                    // DBNull, or a 1 of another type such as bool from a bit column or long from
                    // bigint all give false.
                    if (ans is int && ((int)ans) == 1)
                        bRes = true;

                }
            }

            return bRes;
        }

        /// <summary>
        /// Fetches relationship rows filtered by whichever of the four IDs are above zero; all
        /// zeros sends no parameters. The four ID columns are converted with no NULL check, so a
        /// NULL in any of them makes Convert.ToInt32 throw InvalidCastException.
        /// </summary>
        public override TouchTimeRelationshipList GetTouchTimeRelationships(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID) {

            TouchTimeRelationshipList Relationships = new TouchTimeRelationshipList();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetTouchTimeRelationships", conn)) {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;

                    if (ComponentID > 0) {
                        cmd.Parameters.AddWithValue("@ComponentID", ComponentID);
                    }
                    if (ServiceID > 0) {
                        cmd.Parameters.AddWithValue("@ServiceID", ServiceID);
                    }
                    if (ProblemID > 0) {
                        cmd.Parameters.AddWithValue("@ProblemID", ProblemID);
                    }
                    if (TouchTimeID > 0) {
                        cmd.Parameters.AddWithValue("@TouchTimeID", TouchTimeID);
                    }

                    using (SqlDataReader reader = cmd.ExecuteReader()) {
                        while (reader.Read()) {
                            TouchTimeRelationship Relationship = new TouchTimeRelationship();
                            Relationship.ComponentID = Convert.ToInt32(reader["TouchTimeComponentID"]);
                            Relationship.ServiceID = Convert.ToInt32(reader["TouchTimeServiceID"]);
                            Relationship.ProblemID = Convert.ToInt32(reader["TouchTimeProblemID"]);
                            Relationship.TouchTimeID = Convert.ToInt32(reader["TouchTimeID"]);
                            Relationships.Add(Relationship);
                        }
                    }
                }
            }
            return Relationships;
        }

        /// <summary>
        /// Unlike the lookup and the delete, this sends all four IDs every time, zeros included.
        /// </summary>
        public override void UpdateTouchTimeRelationship(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID) {
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("AddEditTouchTimeRelationship", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ComponentID", ComponentID);
                    cmd.Parameters.AddWithValue("@ServiceID", ServiceID);
                    cmd.Parameters.AddWithValue("@ProblemID", ProblemID);
                    cmd.Parameters.AddWithValue("@TouchTimeID", TouchTimeID);


                    cmd.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(conn);
            }
        }

        /// <summary>
        /// Deletes relationship rows matching the IDs above zero. DeleteTouchTime fills only one
        /// slot, so if that ID is 0 or less this call sends no parameters at all and the procedure
        /// alone decides what it removes.
        /// </summary>
        public override void DeleteTouchTimeRelationships(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID) {
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("DeleteTouchTimeRelationships", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    if (ComponentID > 0) {
                        cmd.Parameters.AddWithValue("@ComponentID", ComponentID);
                    }
                    if (ServiceID > 0) {
                        cmd.Parameters.AddWithValue("@ServiceID", ServiceID);
                    }
                    if (ProblemID > 0) {
                        cmd.Parameters.AddWithValue("@ProblemID", ProblemID);
                    }
                    if (TouchTimeID > 0) {
                        cmd.Parameters.AddWithValue("@TouchTimeID", TouchTimeID);
                    }

                    cmd.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(conn);
            }
        }

        /// <summary>
        /// Returns pricing rows for the license, optionally narrowed by crew size and rate type; a
        /// null filter is left out rather than sent as NULL. CrewSize, Type, Rate and Interval must
        /// be non-NULL or Convert throws, while a NULL MinChargeFactor or MinChargeCutoff leaves
        /// that property at its default.
        /// </summary>
        public override TouchTimePricingList GetTouchTimePricing(int? CrewSize, int? RateType, int licenseID) {
            TouchTimePricingList Pricing = new TouchTimePricingList();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetTouchTimePricing", conn)) {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;

                    if (CrewSize.HasValue) {
                        cmd.Parameters.AddWithValue("@CrewSize", CrewSize);
                    }
                    if (RateType.HasValue) {
                        cmd.Parameters.AddWithValue("@Type", RateType);
                    }
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    using (SqlDataReader reader = cmd.ExecuteReader()) {
                        while (reader.Read()) {
                            TouchTimePricing TimePricing = new TouchTimePricing();
                            TimePricing.CrewSize = Convert.ToInt32(reader["CrewSize"]);
                            // The stored int is cast straight to TouchTimeRateType, so a number
                            // with no matching enum member still yields an enum value holding that
                            // number.
                            TimePricing.RateType = (TouchTimeRateType)Convert.ToInt32(reader["Type"]);
                            // Convert.ToSingle accepts any numeric column type here and narrows
                            // the value to float.
                            TimePricing.Rate = Convert.ToSingle(reader["Rate"]);
                            TimePricing.Interval = Convert.ToInt32(reader["Interval"]);
                            if (reader["MinChargeFactor"] != DBNull.Value)
                                TimePricing.MinChargeFactor = Convert.ToInt32(reader["MinChargeFactor"]);
                            if (reader["MinChargeCutoff"] != DBNull.Value)
                                TimePricing.MinChargeCutoff = Convert.ToInt32(reader["MinChargeCutoff"]);

                            Pricing.Add(TimePricing);
                        }
                    }
                }
            }

            return Pricing;
        }

        /// <summary>
        /// Saves one pricing row. The rate type is sent as its int value, the same number
        /// GetTouchTimePricing casts back into the enum.
        /// </summary>
        public override void UpdateTouchTimePricing(TouchTimePricing TTPricing, int licenseID) {
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("AddEditTouchTimePricing", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@CrewSize", TTPricing.CrewSize);
                    cmd.Parameters.AddWithValue("@Type", (int)TTPricing.RateType);
                    cmd.Parameters.AddWithValue("@Rate", TTPricing.Rate);
                    cmd.Parameters.AddWithValue("@Interval", TTPricing.Interval);
                    // A minimum charge factor or cutoff of zero or less is treated as unset and
                    // not sent, so the procedure's handling of a missing parameter applies.
                    if (TTPricing.MinChargeFactor > 0)
                        cmd.Parameters.AddWithValue("@MinChargeFactor", TTPricing.MinChargeFactor);
                    if (TTPricing.MinChargeCutoff > 0)
                        cmd.Parameters.AddWithValue("@MinChargeCutoff", TTPricing.MinChargeCutoff);
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    cmd.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(conn);
            }
        }

        public override void DeleteTouchTimePricing(int? CrewSize, int? RateType, int licenseID) {
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("DeleteTouchTimePricing", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    if (CrewSize.HasValue) {
                        cmd.Parameters.AddWithValue("@CrewSize", CrewSize);
                    }
                    if (RateType.HasValue) {
                        cmd.Parameters.AddWithValue("@Type", RateType);
                    }
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    cmd.ExecuteNonQuery();
                }

                UpdateUsersLastServerUpdate(conn);
            }
        }

        /// <summary>
        /// Appends the line item's stored touch times to oLI.TouchTimes without clearing the list
        /// first, so loading twice duplicates entries. It runs on the caller's open connection and
        /// does not close it; the command is not disposed here.
        /// </summary>
        private void LoadLineItemTouchTimes(clsLineItem oLI, SqlConnection pplusConn) {

            SqlDataReader dr = null;
            try {
                SqlCommand cmdLTT = new SqlCommand("LoadLineItemTouchTimes", pplusConn);
                cmdLTT.CommandTimeout = CommandTimeOut;
                cmdLTT.CommandType = System.Data.CommandType.StoredProcedure;
                cmdLTT.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                dr = cmdLTT.ExecuteReader();
                while (dr.Read()) {
                    LineItemTouchTime LIChargeable = new LineItemTouchTime();
                    LIChargeable.LineItemID = oLI.LineItemID;
                    // The three link IDs are required, and a NULL in any of them throws. Every
                    // later column is optional and leaves its property at its default when NULL.
                    LIChargeable.ComponentID = Convert.ToInt32(dr["TouchTimeComponentID"]);
                    LIChargeable.ServiceID = Convert.ToInt32(dr["TouchTimeServiceID"]);
                    LIChargeable.ProblemID = Convert.ToInt32(dr["TouchTimeProblemID"]);
                    
                    if (dr["Type"] != DBNull.Value)
                        LIChargeable.RateType = (TouchTimeRateType)Convert.ToInt32(dr["Type"]);
                    if (dr["CrewSize"] != DBNull.Value)
                        LIChargeable.CrewSize = Convert.ToInt32(dr["CrewSize"]);
                    if (dr["SkillLevel"] != DBNull.Value)
                        LIChargeable.SkillLevel = Convert.ToInt32(dr["SkillLevel"]);
                    if (dr["ReasonCodeID"] != DBNull.Value)
                        LIChargeable.ReasonCodeID = Convert.ToInt32(dr["ReasonCodeID"]);
                    if (dr["Quantity"] != DBNull.Value)
                        LIChargeable.Quantity = Convert.ToInt32(dr["Quantity"]);
                    if (dr["MultiplyByLineQty"] != DBNull.Value)
                        LIChargeable.MultiplyByLineQty = Convert.ToBoolean(dr["MultiplyByLineQty"]);
                    if (dr["NoCharge"] != DBNull.Value)
                        LIChargeable.NoCharge = Convert.ToBoolean(dr["NoCharge"]);
                    if (dr["TotalTime"] != DBNull.Value)
                        LIChargeable.TotalTime = Convert.ToInt32(dr["TotalTime"]);
                    if (dr["Complete"] != DBNull.Value)
                        LIChargeable.Complete = Convert.ToBoolean(dr["Complete"]);
                    
                    oLI.TouchTimes.Add(LIChargeable);
                }

            } finally {
                // The reader is closed in finally, even when a row throws, so the shared
                // connection is free for the caller's next command. Without Multiple Active Result
                // Sets, a SqlConnection allows only one open reader.
                if (dr != null && dr.IsClosed == false) {
                    dr.Close();
                }
            }
        }

        /// <summary>
        /// Replaces the line item's touch times: it first deletes every stored row for the
        /// LineItemID, then inserts one row per entry in oLI.TouchTimes, all on the caller's
        /// connection. An empty list therefore only clears the stored rows. The delete and the
        /// inserts are not wrapped together here, so a failing insert leaves the delete and any
        /// earlier inserts in place unless the caller supplies a transaction.
        /// </summary>
        private void SaveLineItemTouchTimes(clsLineItem oLI, SqlConnection pplusConn) {

            //Delete existing records...
            SqlCommand cmd = new SqlCommand("DeleteLineItemTouchTimes", pplusConn);
            // These commands do not set CommandTimeout, so they run with SqlCommand's default of
            // 30 seconds instead of CommandTimeOut.
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            cmd.ExecuteNonQuery();
            
            //Save new records...
            if (oLI.TouchTimes.Count > 0) {
                foreach (LineItemTouchTime ChgLI in oLI.TouchTimes) {
                    // Each entry gets a new command so its parameter set starts empty; reusing cmd
                    // would also send the previous entry's parameters.
                    cmd = new SqlCommand("SaveLineItemTouchTimes", pplusConn);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                    cmd.Parameters.AddWithValue("@ComponentID", ChgLI.ComponentID);
                    cmd.Parameters.AddWithValue("@ServiceID", ChgLI.ServiceID);
                    cmd.Parameters.AddWithValue("@ProblemID", ChgLI.ProblemID);
                    // Default values are left out and reach the procedure as missing parameters:
                    // an Unspecified rate type; a zero or negative crew size, skill level, reason
                    // code, quantity or total time; and false flags.
                    if (ChgLI.RateType != TouchTimeRateType.Unspecified)
                        cmd.Parameters.AddWithValue("@Type", (int)ChgLI.RateType);
                    if (ChgLI.CrewSize > 0)
                        cmd.Parameters.AddWithValue("@CrewSize", ChgLI.CrewSize);
                    if (ChgLI.SkillLevel > 0)
                        cmd.Parameters.AddWithValue("@SkillLevel", ChgLI.SkillLevel);
                    if (ChgLI.ReasonCodeID > 0)
                        cmd.Parameters.AddWithValue("@ReasonCodeID", ChgLI.ReasonCodeID);
                    if (ChgLI.Quantity > 0)
                        cmd.Parameters.AddWithValue("@Quantity", ChgLI.Quantity);
                    if (ChgLI.MultiplyByLineQty)
                        cmd.Parameters.AddWithValue("@MultiplyByLineQty", ChgLI.MultiplyByLineQty);
                    
                    if (ChgLI.NoCharge)
                        cmd.Parameters.AddWithValue("@NoCharge", ChgLI.NoCharge);

                    if (ChgLI.TotalTime > 0)
                        cmd.Parameters.AddWithValue("@TotalTime", ChgLI.TotalTime);
                    // Complete is the only optional-looking field sent every time, whether true or
                    // false.
                    cmd.Parameters.AddWithValue("@Complete", ChgLI.Complete);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Uses the same row mapping and NULL rule as GetTouchTimeRelationships, but returns every
        /// relationship for the license. Because it is public and not an override, callers reach it
        /// only through this class's type, not through the base type.
        /// </summary>
        public TouchTimeRelationshipList GetAllTouchTimeRelationships(int licenseID) {

            TouchTimeRelationshipList Relationships = new TouchTimeRelationshipList();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetAllTouchTimeRelationships", conn)) {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;
                    
                    cmd.Parameters.AddWithValue("@LicenseID", licenseID);

                    using (SqlDataReader reader = cmd.ExecuteReader()) {
                        while (reader.Read()) {
                            TouchTimeRelationship Relationship = new TouchTimeRelationship();
                            Relationship.ComponentID = Convert.ToInt32(reader["TouchTimeComponentID"]);
                            Relationship.ServiceID = Convert.ToInt32(reader["TouchTimeServiceID"]);
                            Relationship.ProblemID = Convert.ToInt32(reader["TouchTimeProblemID"]);
                            Relationship.TouchTimeID = Convert.ToInt32(reader["TouchTimeID"]);
                            Relationships.Add(Relationship);
                        }
                    }
                }
            }
            return Relationships;
        }

        private WarrantyList GetWarrantiesAvailable(Guid ClientID, SqlConnection pplusConn) {
            WarrantyList Warranties = new WarrantyList();

            SqlCommand cmd = new SqlCommand("GetWarrantiesAvailable", pplusConn);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.StoredProcedure;
            if (ClientID != Guid.Empty) {
                cmd.Parameters.AddWithValue("@ClientID", ClientID);
            }
            using (SqlDataReader reader = cmd.ExecuteReader()) {
                while (reader.Read()) {
                    Warranty Warranty = new Warranty();
                    Warranty.SetData(reader);
                    Warranties.Add(Warranty);
                }
            }
            return Warranties;
        }

        /// <summary>
        /// Uses only the first row. When no row matches, it returns a new Warranty that SetData
        /// never filled, never null.
        /// </summary>
        public override Warranty GetWarranty(int WarrantyID) {
            Warranty warranty = new Warranty();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetWarranty", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@WarrantyID", WarrantyID);

                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        if (dr.Read()) {
                            warranty.SetData(dr);
                        }
                    }
                }
            }

            return warranty;
        }

        /// <summary>
        /// Unlike GetWarrantiesAvailable and the touch time lists, this sends no client or license
        /// filter.
        /// </summary>
        public override WarrantyList GetAllWarranties() {
            WarrantyList warranties = new WarrantyList();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetAllWarranties", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        while (dr.Read()) {
                            Warranty warranty = new Warranty();                            
                            warranty.SetData(dr);
                            warranties.Add(warranty);
                        }
                    }
                }
            }
            return warranties;
        }

        /// <summary>
        /// Looks up a warranty length by its own ID. A missing row yields a default WarrantyLength
        /// rather than null.
        /// </summary>
        public override WarrantyLength GetWarrantyLength(int WarrantyLengthID) {
            WarrantyLength warrantyLength = new WarrantyLength();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetWarrantyLength", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@WarrantyLengthID", WarrantyLengthID);
                    using (SqlDataReader dr = cmd.ExecuteReader()) {
                        if (dr.Read()) {
                            warrantyLength.SetData(dr);
                        }
                    }
                }
            }
            return warrantyLength;
        }
        
        /// <summary>
        /// Same mapping as the ID overload, but GetWarrantyLengthByDate selects the row from a
        /// warranty ID and a date. Only the first row returned is used, and a default
        /// WarrantyLength comes back when there is none.
        /// </summary>
        public override WarrantyLength GetWarrantyLength(int WarrantyID, DateTime WarrantyDate) {
            WarrantyLength warrantyLength = new WarrantyLength();
            using (SqlConnection conn = GetSqlConnection()) {
                using (SqlCommand cmd = new SqlCommand("GetWarrantyLengthByDate", conn)) {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@WarrantyID", WarrantyID);
                    cmd.Parameters.AddWithValue("@WarrantyDate", WarrantyDate);
                    using (SqlDataReader dr = cmd.ExecuteReader())                    {
                        if (dr.Read()) {
                            warrantyLength.SetData(dr);
                        }
                    }
                }
            }
            return warrantyLength;
        }
    }
}
