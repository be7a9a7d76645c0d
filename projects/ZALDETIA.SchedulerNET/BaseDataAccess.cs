using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Scheduling;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The scheduler's data access to its SQL Server databases: the scheduler (FENMERO/Calnovio)
    /// database, the quoting (Braberen) database and the ParadigmPlus parts database. A customer's
    /// data access (ZENDETODataAccess) derives from it and overrides the order queries.
    /// Each call opens its connection from the configuration's connection strings; the server's
    /// stored procedures (named after the calls) hold the product's server logic, so against no
    /// server a call fails with the SqlException of the connection, which its caller reports.
    /// The static members serve callers that hold no instance; they use the configuration of the
    /// data access initialized last.
    /// </summary>
    public partial class BaseDataAccess
    {
        #region Fields
        protected SchedulerConfiguration m_oSchedulerConfig;
        protected Guid m_gTestUser;
        protected string m_sBraberenConnectionString = string.Empty;
        protected string m_sCalnovioConnectionString = string.Empty;
        protected string m_sParadigmPlusConnectionString = string.Empty;
        protected string m_sFENMEROConnectionString = string.Empty;

        /// <summary>The query of released line items; a customer's data access sets its own columns.</summary>
        protected string BASE_ORDER_QUERY = "SELECT Quotes.QuoteID, Quotes.ClientID, Quotes.UserID, Quotes.Status, Quotes.QuoteHeader, Quotes.QuoteNumber, Quotes.Field4 AS SalesOrderNumber, Quotes.DateRequested, Quotes.OrderDate, Quotes.ShipDate, Quotes.Field2 AS ShippingBranch, LineItemMaster.LineItemMasterID, LineItemMaster.LineNumber AS LineNumber, LineItemMaster.PKVersion, LineItems.LineItemID, LineItems.SplitFlag, LineItems.ManufacturingStatus, LineItems.Field1 AS WorkOrderNumber, LineItems.Description, LineItems.Quantity, LineItems.ConfiguratorType, Quotes.PONumber FROM LineItems INNER JOIN LineItemMaster ON LineItems.LineItemMasterID = LineItemMaster.LineItemMasterID INNER JOIN Quotes ON LineItemMaster.QuoteID = Quotes.QuoteID ";
        /// <summary>The query of split work orders, from the scheduler database.</summary>
        protected string SPLIT_BASE_ORDER_QUERY = "SELECT * FROM WorkOrders ";
        protected string WO_NUMBER_COLUMN = "LineItems.Field1";
        protected string WO_NUMBER_COLUMN_2 = "LI.Field1";
        protected string BASE_SO_NUMBER_COLUMN = "Quotes.Field4";
        protected string BASE_SO_NUMBER_COLUMN_2 = "Q.Field4";

        private static SchedulerConfiguration s_oLastConfig;
        #endregion

        public BaseDataAccess()
        {
            m_oSchedulerConfig = s_oLastConfig;
        }

        /// <summary>Sets the connection strings, the configuration and the signed-in user.</summary>
        public virtual void Initialize(string BraberenConnectionString, string CalnovioConnectionString, string ParadigmPlusConnectionString,
            Guid TestUser, SchedulerConfiguration SchedulerConfig, clsUser User, string FENMEROConnectionString)
        {
            m_sBraberenConnectionString = BraberenConnectionString ?? string.Empty;
            m_sCalnovioConnectionString = CalnovioConnectionString ?? string.Empty;
            m_sParadigmPlusConnectionString = ParadigmPlusConnectionString ?? string.Empty;
            m_sFENMEROConnectionString = FENMEROConnectionString ?? string.Empty;
            m_gTestUser = TestUser;
            m_oSchedulerConfig = SchedulerConfig ?? m_oSchedulerConfig;
            this.User = User;
            s_oLastConfig = m_oSchedulerConfig;
        }

        #region Properties
        /// <summary>The configuration given to Initialize; without one, the scheduler's configuration file is read on first use.</summary>
        public SchedulerConfiguration SchedulerConfiguration
        {
            get { return m_oSchedulerConfig ?? (m_oSchedulerConfig = new SchedulerConfiguration()); }
        }

        /// <summary>The signed-in user, whose rights GetUserSecurity checks.</summary>
        public clsUser User { get; set; }

        public string CalnovioConnectionString
        {
            get { return m_sCalnovioConnectionString.Length > 0 ? m_sCalnovioConnectionString : SchedulerConfiguration.SchedulerConnectionString; }
        }

        public string FENMEROConnectionString
        {
            get { return m_sFENMEROConnectionString.Length > 0 ? m_sFENMEROConnectionString : SchedulerConfiguration.FENMEROConnectionString; }
        }

        public string BraberenConnectionString
        {
            get { return m_sBraberenConnectionString; }
        }

        public string ParadigmPlusConnectionString
        {
            get { return m_sParadigmPlusConnectionString.Length > 0 ? m_sParadigmPlusConnectionString : SchedulerConfiguration.ParadigmPlusConnectionString; }
        }
        #endregion

        #region Connections and commands
        protected SqlConnection GetCalnovioConn()
        {
            return Open(CalnovioConnectionString);
        }

        protected SqlConnection GetBraberenConn()
        {
            return Open(BraberenConnectionString);
        }

        public virtual SqlConnection GetFENMEROConn()
        {
            return Open(FENMEROConnectionString);
        }

        private static SqlConnection Open(string connectionString)
        {
            SqlConnection connection = new SqlConnection(connectionString);
            connection.Open();
            return connection;
        }

        protected void SetCommandTimeOut(ref SqlCommand command)
        {
            command.CommandTimeout = SchedulerConfiguration.CommandTimeOut;
        }

        /// <summary>A stored procedure call with its parameters, given as name and value pairs
        /// (a null value is sent as DBNull).</summary>
        protected SqlCommand Procedure(SqlConnection connection, string procedure, params object[] parameters)
        {
            SqlCommand command = new SqlCommand(procedure, connection) { CommandType = CommandType.StoredProcedure };
            for (int i = 0; i + 1 < parameters.Length; i += 2)
                command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1] ?? DBNull.Value);
            SetCommandTimeOut(ref command);
            return command;
        }

        /// <summary>Runs a stored procedure of the scheduler database and returns its result sets.</summary>
        protected virtual DataSet QuerySet(string procedure, params object[] parameters)
        {
            using (SqlConnection connection = GetFENMEROConn())
            {
                DataSet result = new DataSet();
                new SqlDataAdapter(Procedure(connection, procedure, parameters)).Fill(result);
                return result;
            }
        }

        /// <summary>The first result set of a scheduler stored procedure (empty when it returns none).</summary>
        protected virtual DataTable Query(string procedure, params object[] parameters)
        {
            DataSet result = QuerySet(procedure, parameters);
            return result.Tables.Count > 0 ? result.Tables[0] : new DataTable();
        }

        protected virtual int Execute(string procedure, params object[] parameters)
        {
            using (SqlConnection connection = GetFENMEROConn())
                return Procedure(connection, procedure, parameters).ExecuteNonQuery();
        }

        /// <summary>The row's columns as a procedure's parameters, each named by its column.</summary>
        protected static object[] RowParameters(DataRow row)
        {
            return row.Table.Columns.Cast<DataColumn>().SelectMany(c => new[] { "@" + c.ColumnName, row[c] }).ToArray();
        }

        protected virtual object Scalar(string procedure, params object[] parameters)
        {
            using (SqlConnection connection = GetFENMEROConn())
                return Procedure(connection, procedure, parameters).ExecuteScalar();
        }

        /// <summary>For the data classes built on this data access: a scheduler stored procedure's first result set.</summary>
        public DataTable RunQuery(string procedure, params object[] parameters)
        {
            return Query(procedure, parameters);
        }

        public DataSet RunQuerySet(string procedure, params object[] parameters)
        {
            return QuerySet(procedure, parameters);
        }

        /// <summary>Runs a scheduler stored procedure; the number of rows it changed.</summary>
        public int RunExecute(string procedure, params object[] parameters)
        {
            return Execute(procedure, parameters);
        }

        /// <summary>A new T whose writable properties are filled from the row's columns of the same
        /// name (ignoring case); DBNull leaves a property at its default.</summary>
        public static T FillObject<T>(DataRow row) where T : new()
        {
            T item = new T();
            FillObject(item, row);
            return item;
        }

        /// <summary>Fills the object's writable properties from the row's columns of the same name.</summary>
        public static void FillObject(object item, DataRow row)
        {
            Type type = item.GetType();
            foreach (DataColumn column in row.Table.Columns)
            {
                PropertyInfo property = type.GetProperty(column.ColumnName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (property == null || !property.CanWrite || row.IsNull(column))
                    continue;
                Type target = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
                object value = row[column];
                if (target.IsEnum)
                    value = Enum.ToObject(target, Convert.ToInt64(value));
                else if (target == typeof(Guid) && !(value is Guid))
                    value = new Guid(value.ToString());
                else if (!target.IsInstanceOfType(value))
                    value = Convert.ChangeType(value, target, System.Globalization.CultureInfo.InvariantCulture);
                property.SetValue(item, value, null);
            }
        }

        /// <summary>Each row of the table as a new T (see FillObject).</summary>
        public static List<T> FillList<T>(DataTable table) where T : new()
        {
            List<T> list = new List<T>();
            foreach (DataRow row in table.Rows)
                list.Add(FillObject<T>(row));
            return list;
        }

        /// <summary>A scheduler data access on the configuration of the last initialized one.</summary>
        protected static BaseDataAccess Shared()
        {
            BaseDataAccess dataAccess = new BaseDataAccess();
            return dataAccess;
        }
        #endregion

        #region Security
        /// <summary>Whether the user holds the right (a setting of their security XML).</summary>
        public static bool GetUserSecurity(clsUser User, string SecuritySetting)
        {
            return User != null && User.ValidateSecurity(SecuritySetting);
        }
        #endregion
    }
}
