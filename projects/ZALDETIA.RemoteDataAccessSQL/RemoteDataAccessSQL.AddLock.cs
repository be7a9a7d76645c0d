/*
 * Calls three SQL Server stored procedures: one to acquire a record lock, one to delete a lock by
 * its ID, and one to ask whether a user uses customer list price codes. Each method gets a
 * connection from GetSqlConnection and disposes both the connection and the command in using
 * blocks. AddLock builds its LockResult from values the procedure writes back, and that ID is what
 * RemoveLock later sends. Only the price code query sets CommandTimeOut.
 */
using System;
using ZALDETIA.IDataAccess;
using System.Data.SqlClient;
using System.Data;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {
        public override LockResult AddLock(Lock oLock)
        {
            // A null lock returns null without touching the database, so callers must handle a
            // null result.
            if (oLock == null)
                return null;

            LockResult oLockResult = null;

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("AddLock", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    // Every parameter is InputOutput, so after ExecuteNonQuery each one holds what
                    // the procedure wrote back, not only what was sent.
                    comm.Parameters.Add(new SqlParameter("@Succeeded", false)
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    // -1 is sent as the starting ID, and the new lock's ID is read back from this
                    // parameter.
                    comm.Parameters.Add(new SqlParameter("@ID", -1)
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    comm.Parameters.Add(new SqlParameter("@RecordType", (int)oLock.Type)
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    comm.Parameters.Add(new SqlParameter("@RecordIDs", oLock.LockToRecords.DelimitatedString())
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    comm.Parameters.Add(new SqlParameter("@UserID", oLock.UserID)
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    // Size matters because this is also an output; a returned name longer than 50
                    // characters is cut to 50.
                    comm.Parameters.Add(new SqlParameter("@UserName", oLock.UserName)
                    {
                        Direction = ParameterDirection.InputOutput,
                        Size = 50
                    });
                    comm.Parameters.Add(new SqlParameter("@AcquiredDate", oLock.AcquiredDate)
                    {
                        Direction = ParameterDirection.InputOutput
                    });
                    // A RuleListID of zero or less is left out entirely, so the procedure runs
                    // without that parameter.
                    if(oLock.RuleListID > 0)
                    {
                        comm.Parameters.AddWithValue("@RuleListID", oLock.RuleListID);
                    }
                    comm.ExecuteNonQuery();

                    // Each output is read as a string and parsed again, so a value that comes back
                    // null or in an unparseable form makes this throw instead of returning a
                    // result.
                    oLockResult = new ZALDETIA.IDataAccess.LockResult()
                    {
                        AcquiredDate = DateTime.Parse(comm.Parameters["@AcquiredDate"].Value.ToString()),
                        ID = int.Parse(comm.Parameters["@ID"].Value.ToString()),
                        Succeeded = bool.Parse(comm.Parameters["@Succeeded"].Value.ToString()),
                        Type = (LockTypes)int.Parse(comm.Parameters["@RecordType"].Value.ToString()),
                        UserID = new Guid(comm.Parameters["@UserID"].Value.ToString()),
                        UserName = comm.Parameters["@UserName"].Value.ToString()
                    };
                }

            }
            return oLockResult;
        }

        public override bool RemoveLock(ZALDETIA.IDataAccess.Lock oLock)
        {
            // A null lock reports false, the same as a lock that matched no row.
            if (oLock == null)
                return false;

            bool Removed = false;

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("DeleteLock", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.Parameters.AddWithValue("@ID", oLock.ID);
                    // ExecuteNonQuery returns the rows affected, so an ID with no matching row
                    // gives 0 and false.
                    Removed = comm.ExecuteNonQuery() > 0;
                }
            }

            return Removed;
        }

        public override bool UseCustomerListPriceCodesForUser(Guid UserID, bool Manufacturer)
        {
            bool UsesCustomerListPriceCode = false;

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand comm = new SqlCommand("UseCustomerListPriceCodesForUser", conn))
                {
                    comm.CommandType = CommandType.StoredProcedure;
                    comm.CommandTimeout = CommandTimeOut;

                    comm.Parameters.Add(new SqlParameter("@UserID", UserID));
                    comm.Parameters.Add(new SqlParameter("@Manufacturer", Manufacturer));

                    // The first column of the first row decides: 1 gives true, 0 gives false, and
                    // no rows gives null, which converts to 0 and so false.
                    UsesCustomerListPriceCode = Convert.ToInt32(comm.ExecuteScalar()) != 0;
                }
            }

            return UsesCustomerListPriceCode;
        }

    }
}
