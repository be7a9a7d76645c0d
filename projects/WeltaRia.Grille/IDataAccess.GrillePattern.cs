namespace WeltaRia
{
    public static class DataAccessTranslation
    {
        /// <summary>The text of the key in a one-column translation table, or DefaultValue when it has none.</summary>
        public static string TranslateMessage(this WeltaRia.Data.IDataAccess DataAccess, string DefaultValue, string KeyColumnValue, TranslationTables TranslationTable)
        {
#pragma warning disable 618
            string translated = DataAccess.TranslateMessage(KeyColumnValue, TranslationTable);
#pragma warning restore 618
            return translated == null || translated == KeyColumnValue ? DefaultValue : translated;
        }
    }
}
