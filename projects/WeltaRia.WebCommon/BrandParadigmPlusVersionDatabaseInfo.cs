using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The branded database entries of one brand's version, as a flat list (web service) or
    /// keyed by the entries' own key fields (local).
    /// </summary>
    public class BrandParadigmPlusVersionDatabaseInfo : IDisposable
    {
        public BrandParadigmPlusVersionDatabaseInfo(BrandParadigmPlusVersionDatabaseInfoContext context)
        {
            Context = context;
            DatabaseInfosFlat = new List<BrandedParadigmPlusDatabaseInfo>();
            DatabaseInfos = new Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo>();
        }

        public BrandParadigmPlusVersionDatabaseInfoContext Context { get; private set; }

        public List<BrandedParadigmPlusDatabaseInfo> DatabaseInfosFlat { get; private set; }

        public Dictionary<BrandedParadigmPlusDatabaseInfo, BrandedParadigmPlusDatabaseInfo> DatabaseInfos { get; private set; }

        private SqlConnection m_oConnection;

        /// <summary>LineItemOptions' form: the brand version's own database (AllTablesLocal), or null.</summary>
        public BrandParadigmPlusVersionDatabaseInfo(SqlConnection connection, BrandParadigmPlusVersionDatabaseInfoContext context)
            : this(context)
        {
            m_oConnection = connection;
        }

        /// <summary>Lookups can be made: collected for the web service, or read from a local database.</summary>
        public bool IsValid()
        {
            return Context != BrandParadigmPlusVersionDatabaseInfoContext.AllTablesLocal || m_oConnection != null;
        }

        /// <summary>
        /// Records a pending lookup and the row it fills; a lookup already held gets the row added
        /// instead of a second entry.
        /// </summary>
        public void AddInfo(BrandedParadigmPlusDatabaseInfo info, DataRow row)
        {
            BrandedParadigmPlusDatabaseInfo held;
            if (!DatabaseInfos.TryGetValue(info, out held))
            {
                held = info;
                DatabaseInfos.Add(held, held);
                DatabaseInfosFlat.Add(held);
            }
            held.AddRow(row);
        }

        // The AllTablesLocal lookups read the brand version's ParadigmPlus tables, whose layout the
        // tree does not hold; they are not written yet.
        public void LoadQnA(BrandedParadigmPlusDatabaseInfoType type, Guid questionID, Guid answerID, ref string questionGroupBackendName, ref string questionBackendName, ref string answerBackendName)
        {
            throw LocalTablesMissing();
        }

        public string LoadTemplateDisplayName(int templateType, int templateID)
        {
            throw LocalTablesMissing();
        }

        public string LoadDimensionAnswerDisplayName(BrandedParadigmPlusDatabaseInfoType type, Guid answerID)
        {
            throw LocalTablesMissing();
        }

        public string LoadMullValueDisplayName(Guid answerID)
        {
            throw LocalTablesMissing();
        }

        public string LoadMullAnswer(int mullAnswerID)
        {
            throw LocalTablesMissing();
        }

        private static Exception LocalTablesMissing()
        {
            return new NotSupportedException("The local ParadigmPlus lookup tables are not available.");
        }

        public void Dispose()
        {
            m_oConnection = null;
        }
    }
}
