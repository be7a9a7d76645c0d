/*
 * Each public method builds its command through CreateCommand and returns the affected row count,
 * the return value, the first cell or a filled DataSet, so no transaction spans two calls.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIAShared.Data
{
	/// <summary>
	/// Runs a command on SQL Server: each call opens its own connection from the connection
	/// string and closes it when done.
	/// </summary>
	public static class SqlHelper
	{
		private static SqlCommand CreateCommand(SqlConnection connection, CommandType commandType, string commandText, SqlParameter[] parameters)
		{
			SqlCommand command = new SqlCommand(commandText, connection);
			command.CommandType = commandType;
			// A SqlParameter can belong to only one command, so passing the same parameter objects
			// to a second call throws.
			if (parameters != null)
				command.Parameters.AddRange(parameters);
			return command;
		}

		public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText, params SqlParameter[] parameters)
		{
			using (SqlConnection connection = new SqlConnection(connectionString))
			{
				connection.Open();
				return CreateCommand(connection, commandType, commandText, parameters).ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Runs the command and gives the stored procedure's return value.
		/// </summary>
		public static object ExecuteNonQueryReturn(string connectionString, CommandType commandType, string commandText, params SqlParameter[] parameters)
		{
			using (SqlConnection connection = new SqlConnection(connectionString))
			{
				connection.Open();
				SqlCommand command = CreateCommand(connection, commandType, commandText, parameters);
				SqlParameter returnValue = command.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
				returnValue.Direction = ParameterDirection.ReturnValue;
				command.ExecuteNonQuery();
				// Read after ExecuteNonQuery completes, for example a boxed 0 when the procedure
				// ends with RETURN 0.
				return returnValue.Value;
			}
		}

		public static object ExecuteScalar(string connectionString, CommandType commandType, string commandText, params SqlParameter[] parameters)
		{
			using (SqlConnection connection = new SqlConnection(connectionString))
			{
				connection.Open();
				// Gives the first column of the first row, null when no row comes back, and DBNull
				// when that cell is NULL.
				return CreateCommand(connection, commandType, commandText, parameters).ExecuteScalar();
			}
		}

		public static DataSet ExecuteDataset(string connectionString, CommandType commandType, string commandText, params SqlParameter[] parameters)
		{
			using (SqlConnection connection = new SqlConnection(connectionString))
			{
				DataSet ds = new DataSet();
				// Fill opens the closed connection itself and closes it again, so this method has
				// no Open call.
				new SqlDataAdapter(CreateCommand(connection, commandType, commandText, parameters)).Fill(ds);
				return ds;
			}
		}
	}
}
