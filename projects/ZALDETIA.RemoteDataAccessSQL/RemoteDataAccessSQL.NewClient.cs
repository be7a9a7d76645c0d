/*
 * Deletes discount links for a client or for a client ship address. Each delete sends one SQL
 * batch that removes the effective-date rows before the link rows, on a connection from
 * GetSqlConnection that is disposed when the using block ends.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>The client discount deletes the administrative UI's client form calls (written from its callers), on the tables the discount reads use.</summary>
    public partial class RemoteDataAccessSQL
    {
        public override void DeleteClientDiscount(Guid clientID, Guid discountID)
        {
            // Both DELETE statements go in one command text and share the same two parameters.
            using (SqlConnection conn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand(
                "DELETE FROM ClientDiscountEffectiveDates WHERE ClientID = @ClientID AND DiscountID = @DiscountID; " +
                "DELETE FROM Discounts2Clients WHERE ClientID = @ClientID AND DiscountID = @DiscountID", conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@ClientID", clientID);
                cmd.Parameters.AddWithValue("@DiscountID", discountID);
                // The affected row count is discarded, so a pair with no matching rows completes
                // without error.
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Removes every discount for the ship address. The first table's column is
        /// ClientShipAddrID and the second's is ClientShipAddressID, and both are bound to the same
        /// parameter.
        /// </summary>
        public override void DeleteClientShipAddrDiscounts(Guid clientShipAddrID)
        {
            using (SqlConnection conn = GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand(
                "DELETE FROM ClientShipAddrDiscountEffectiveDates WHERE ClientShipAddrID = @ClientShipAddressID; " +
                "DELETE FROM Discounts2ClientsShipAddresses WHERE ClientShipAddressID = @ClientShipAddressID", conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@ClientShipAddressID", clientShipAddrID);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
