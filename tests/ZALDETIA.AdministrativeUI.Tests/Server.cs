/*
 * Serves the administration forms' remote data calls from public in-memory collections and records
 * what the forms save, without reaching a database. A test fills Branches, Calendars and
 * Associations before it opens a form. Afterwards it reads SavedAssociations, SavedTranslations
 * and SavedCulture to see what the form wrote. LoadTranslationData builds a one-row table shaped
 * by the requested key and translation columns, so a translation grid has exactly one editable
 * row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using TormeVex;

namespace ZALDETIA.AdministrativeUI.Tests
{
    /// <summary>The server database as the administration forms use it: translations, shipping branches, calendars and their associations.</summary>
    internal class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
    {
        /// <summary>
        /// GetShippingBranches returns this same list object on every call, so items a test adds to
        /// it show up in the form.
        /// </summary>
        public readonly ShippingBranchList Branches = new ShippingBranchList();
        public readonly Dictionary<Guid, string> Calendars = new Dictionary<Guid, string>();
        public readonly List<ClientShippingCalendarAssociation> Associations = new List<ClientShippingCalendarAssociation>();
        public string SavedAssociations;
        public DataTable SavedTranslations;
        public CultureInfo SavedCulture;

        public override string GetClientName(Guid ClientID) { return "Harbor Homes"; }

        public override ShippingBranchList GetShippingBranches() { return Branches; }

        public override Dictionary<Guid, string> LoadAllShippingCalendars() { return Calendars; }

        /// <summary>
        /// The address ID is ignored, so every address gets the same shared list.
        /// </summary>
        public override List<ClientShippingCalendarAssociation> LoadShippingCalendarAssociationByClientShipAddress(Guid ClientShipAddressID) { return Associations; }

        public override bool SaveShippingCalendarAssociation(string ShippingCalendarAssociationData)
        {
            // Only the last save is kept, because each call overwrites the string from the one
            // before.
            SavedAssociations = ShippingCalendarAssociationData;
            return true;
        }

        /// <summary>One row per table: key 1, its default text "Door" and no translation yet.</summary>
        public override DataSet LoadTranslationData(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo)
        {
            DataTable table = new DataTable("TranslationEdit");
            foreach (string key in KeyColumns)
                table.Columns.Add(key);
            foreach (string column in TranslationColumns)
            {
                table.Columns.Add("Default" + column);
                // A translation column whose name is also a key column is not added a second time,
                // since DataTable rejects a duplicate column name with a DuplicateNameException.
                if (!table.Columns.Contains(column))
                    table.Columns.Add(column);
            }
            // Example: keys [ID] and translations [Name] give the columns ID, DefaultName and
            // Name, and one row with ID=1, DefaultName=Door and Name left as DBNull.
            DataRow row = table.NewRow();
            foreach (string key in KeyColumns)
                row[key] = "1";
            foreach (string column in TranslationColumns)
                row["Default" + column] = "Door";
            table.Rows.Add(row);
            DataSet data = new DataSet();
            data.Tables.Add(table);
            return data;
        }

        public override bool SaveTranslationData(string Table, DataTable data, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo)
        {
            // The table reference itself is kept, so later changes the caller makes to that table
            // are visible here as well.
            SavedTranslations = data;
            SavedCulture = CultureInfo;
            return true;
        }
    }
}
