using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace PKToolsDataAccess
{
    // Inside the namespace, so that the editor's types come before the same names in WeltaRia.
    using WeltaRiaEditor;

    /// <summary>
    /// The PK tools' shared SQL that the editor's data access hands its open connection to, written
    /// from the data access's callers over the tables its own queries read (PriceModsIdentityID,
    /// PricingVariablesIdentityID, EntryDoorGroupDefinitions, CallSizeGridHeaders); values go in as parameters.
    /// </summary>
    internal static partial class PKToolsDataAccess
    {
        /// <summary>The table's highest ID, 0 when it has no rows.</summary>
        internal static int GetMaxID(SqlConnection conn, string tableName)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT ISNULL(MAX(ID), 0) FROM [" + tableName.Replace("]", "]]") + "]", conn))
            {
                return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>A new price mod in the price book; its new ID is written back to the mod.</summary>
        internal static void AddPriceMod(SqlConnection conn, PriceMod mod, int priceBookID)
        {
            using (SqlCommand cmd = PriceModCommand(conn, "INSERT INTO PriceModsIdentityID (Name, PriceModType, Temporary, MinValue, MaxValue, DefaultQuantity, Category, Grouper, PricebookID) " +
                "OUTPUT INSERTED.ID VALUES (@Name, @PriceModType, @Temporary, @MinValue, @MaxValue, @DefaultQuantity, @Category, @Grouper, @PricebookID)", mod, priceBookID))
            {
                mod.ID = Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>True when the price mod's row was found and written.</summary>
        internal static bool UpdatePriceMod(SqlConnection conn, PriceMod mod, int priceBookID)
        {
            using (SqlCommand cmd = PriceModCommand(conn, "UPDATE PriceModsIdentityID SET Name = @Name, PriceModType = @PriceModType, Temporary = @Temporary, MinValue = @MinValue, " +
                "MaxValue = @MaxValue, DefaultQuantity = @DefaultQuantity, Category = @Category, Grouper = @Grouper, PricebookID = @PricebookID WHERE ID = @ID", mod, priceBookID))
            {
                cmd.Parameters.AddWithValue("@ID", mod.ID);
                return cmd.ExecuteNonQuery() > 0;
            }
        }

        /// <summary>True when a price mod with the ID was deleted.</summary>
        internal static bool DeletePriceMod(SqlConnection conn, int id)
        {
            return DeleteByID(conn, "PriceModsIdentityID", id);
        }

        /// <summary>A new pricing variable in the price book; its new ID is written back to it.</summary>
        internal static void AddPricingVariable(SqlConnection conn, CustomCalculation variable, int priceBookID)
        {
            using (SqlCommand cmd = PricingVariableCommand(conn, "INSERT INTO PricingVariablesIdentityID (Name, Variable, UsedDimension, PreRoundingPrecision, PreRoundingDirection, " +
                "PostRoundingPrecision, PostRoundingDirection, BackendName, PricebookID) OUTPUT INSERTED.ID VALUES (@Name, @Variable, @UsedDimension, @PreRoundingPrecision, " +
                "@PreRoundingDirection, @PostRoundingPrecision, @PostRoundingDirection, @BackendName, @PricebookID)", variable, priceBookID))
            {
                variable.ID = Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        internal static void UpdatePricingVariable(SqlConnection conn, CustomCalculation variable, int priceBookID)
        {
            using (SqlCommand cmd = PricingVariableCommand(conn, "UPDATE PricingVariablesIdentityID SET Name = @Name, Variable = @Variable, UsedDimension = @UsedDimension, " +
                "PreRoundingPrecision = @PreRoundingPrecision, PreRoundingDirection = @PreRoundingDirection, PostRoundingPrecision = @PostRoundingPrecision, " +
                "PostRoundingDirection = @PostRoundingDirection, BackendName = @BackendName, PricebookID = @PricebookID WHERE ID = @ID", variable, priceBookID))
            {
                cmd.Parameters.AddWithValue("@ID", variable.ID);
                cmd.ExecuteNonQuery();
            }
        }

        internal static void DeletePricingVariable(SqlConnection conn, int id)
        {
            DeleteByID(conn, "PricingVariablesIdentityID", id);
        }

        /// <summary>
        /// Adds the entry door group when id is 0 or less, else renames it and sets its size type,
        /// in EntryDoorGroupDefinitions; returns the group's ID.
        /// </summary>
        internal static int AddEditEntryDoorGroup(SqlConnection conn, int id, string name, byte sizeType)
        {
            string sql = id <= 0
                ? "INSERT INTO EntryDoorGroupDefinitions (Name, SizeType) OUTPUT INSERTED.ID VALUES (@Name, @SizeType)"
                : "UPDATE EntryDoorGroupDefinitions SET Name = @Name, SizeType = @SizeType WHERE ID = @ID; SELECT @ID";
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue("@ID", id);
                cmd.Parameters.AddWithValue("@Name", name);
                cmd.Parameters.AddWithValue("@SizeType", sizeType);
                return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>True when the entry door group was deleted.</summary>
        internal static bool DeleteEntryDoorGroup(SqlConnection conn, int id)
        {
            return DeleteByID(conn, "EntryDoorGroupDefinitions", id);
        }

        /// <summary>The call size grid's headers by tip-to-tip type: the selected ones in their order when selected is true, else all.</summary>
        internal static Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders(SqlConnection conn, bool selected)
        {
            Dictionary<TipToTipTypes, string> headers = new Dictionary<TipToTipTypes, string>();
            using (SqlCommand cmd = new SqlCommand("SELECT CallSizeGridHeaderID, Name FROM CallSizeGridHeaders" + (selected ? " WHERE Selected = 1" : "") + " ORDER BY OrderNumber, CallSizeGridHeaderID", conn))
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                    headers[(TipToTipTypes)Convert.ToInt32(dr["CallSizeGridHeaderID"])] = dr["Name"].ToString();
            }
            return headers;
        }

        private static SqlCommand PriceModCommand(SqlConnection conn, string sql, PriceMod mod, int priceBookID)
        {
            SqlCommand cmd = new SqlCommand(sql, conn);
            cmd.Parameters.AddWithValue("@Name", mod.Name);
            cmd.Parameters.AddWithValue("@PriceModType", (int)mod.Type);
            cmd.Parameters.AddWithValue("@Temporary", mod.Temporary);
            cmd.Parameters.AddWithValue("@MinValue", mod.MinValue);
            cmd.Parameters.AddWithValue("@MaxValue", mod.MaxValue);
            cmd.Parameters.AddWithValue("@DefaultQuantity", mod.DefaultQuantity);
            cmd.Parameters.AddWithValue("@Category", (int)mod.Category);
            cmd.Parameters.AddWithValue("@Grouper", (object)mod.Grouper ?? DBNull.Value);
            cmd.Parameters.AddWithValue("@PricebookID", priceBookID);
            return cmd;
        }

        private static SqlCommand PricingVariableCommand(SqlConnection conn, string sql, CustomCalculation variable, int priceBookID)
        {
            SqlCommand cmd = new SqlCommand(sql, conn);
            cmd.Parameters.AddWithValue("@Name", variable.Name);
            cmd.Parameters.AddWithValue("@Variable", (int)variable.Variable);
            cmd.Parameters.AddWithValue("@UsedDimension", (int)variable.Dimension);
            cmd.Parameters.AddWithValue("@PreRoundingPrecision", variable.PreRoundingPrecision);
            cmd.Parameters.AddWithValue("@PreRoundingDirection", (int)variable.PreRoundingDirection);
            cmd.Parameters.AddWithValue("@PostRoundingPrecision", variable.PostRoundingPrecision);
            cmd.Parameters.AddWithValue("@PostRoundingDirection", (int)variable.PostRoundingDirection);
            cmd.Parameters.AddWithValue("@BackendName", (object)variable.BackendName ?? DBNull.Value);
            cmd.Parameters.AddWithValue("@PricebookID", priceBookID);
            return cmd;
        }

        private static bool DeleteByID(SqlConnection conn, string table, int id)
        {
            using (SqlCommand cmd = new SqlCommand("DELETE FROM " + table + " WHERE ID = @ID", conn))
            {
                cmd.Parameters.AddWithValue("@ID", id);
                return cmd.ExecuteNonQuery() > 0;
            }
        }
    }
}
