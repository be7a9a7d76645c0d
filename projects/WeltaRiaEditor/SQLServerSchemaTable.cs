using System;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Record that represents a SQL Server Schema Table.
	/// </summary>
	public class SQLServerSchemaTable : IComparable<SQLServerSchemaTable>
	{
		public SQLServerSchemaTable(string SchemaName, string TableName, string DisplayName)
		{
			this.SchemaName = SchemaName;
			this.TableName = TableName;
			this.DisplayName = DisplayName;
		}

		/// <summary>
		/// Schema Name.
		/// </summary>
		public string SchemaName
		{
			set; get;
		}

		/// <summary>
		/// Table name with no other decorations.
		/// </summary>
		public string TableName
		{
			set; get;
		}

		/// <summary>
		/// Display name typically contains Schema qualifications and delimiters.
		/// </summary>
		public string DisplayName
		{
			set; get;
		}

		/// <summary>
		/// Compares two tables by their table name, then by their schema name.
		/// </summary>
		public int CompareTo(SQLServerSchemaTable other)
		{
			// The comparison uses culture-sensitive string CompareTo, matching the restart filter
			// in SQLServerSchemaTableList.
			int comparison = this.TableName.CompareTo(other.TableName);

			if (comparison == 0)
			{
				comparison = this.SchemaName.CompareTo(other.SchemaName);
			}

			return comparison;
		}

		public string FullyQualifiedName
		{
			get
			{
				return "[" + this.SchemaName + "].[" + this.TableName + "]";
			}
		}

		public override string ToString()
		{
			string lDisplay = string.Empty;

			if (!string.IsNullOrEmpty(this.DisplayName))
			{
				lDisplay = this.DisplayName;
			}
			else if (string.Equals(this.SchemaName, "dbo", StringComparison.OrdinalIgnoreCase))
			{
				lDisplay = this.TableName;
			}
			else
			{
				lDisplay = this.FullyQualifiedName;
			}

			return lDisplay;
		}
	}
}
