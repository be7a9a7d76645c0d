// Stand-in for SQL Server Compact's SqlCeParameter (not served by any registry): a named value for a
// SqlCeCommand. Without a DbType set, the value's own type decides how it is bound.
using System.Data.Common;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeParameter : DbParameter
    {
        private DbType dbType = DbType.String;

        internal bool TypeSet { get; private set; }

        public override DbType DbType
        {
            get { return dbType; }
            set
            {
                dbType = value;
                TypeSet = true;
            }
        }

        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;

        public override bool IsNullable { get; set; }

        public override string ParameterName { get; set; } = string.Empty;

        public override int Size { get; set; }

        public override string SourceColumn { get; set; } = string.Empty;

        public override bool SourceColumnNullMapping { get; set; }

        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;

        public override object Value { get; set; }

        public override void ResetDbType()
        {
            dbType = DbType.String;
            TypeSet = false;
        }
    }
}
