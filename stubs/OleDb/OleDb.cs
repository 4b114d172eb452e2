// Stand-in for the Jet OLE DB provider, a Windows DLL, and for Mono's System.Data.OleDb, which is not
// implemented: only the members that Reporting.Form1 uses, compiled into Reporting when it is not
// built on Windows. The work is handed on to Mono.Data.Sqlite: the file named by "Data Source=" is a
// SQLite database, and "?" binds the parameters by position.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	public class OleDbConnection
	{
		internal readonly SqliteConnection Connection;
		readonly string database;

		public OleDbConnection(string connectionString)
		{
			DbConnectionStringBuilder builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
			database = ((string)builder["Data Source"]).Replace('\\', Path.DirectorySeparatorChar);
			Connection = new SqliteConnection("Data Source=" + database);
		}

		public void Open()
		{
			// Jet does not create a database that is not there.
			if (!File.Exists(database))
				throw new FileNotFoundException("Could not find file '" + database + "'.", database);
			Connection.Open();
		}

		public void Close()
		{
			Connection.Close();
		}
	}

	public class OleDbParameterCollection
	{
		internal readonly List<object> Values = new List<object>();

		public void AddWithValue(string parameterName, object value)
		{
			Values.Add(value);
		}
	}

	public class OleDbCommand
	{
		internal readonly SqliteCommand Command;

		public OleDbCommand(string cmdText, OleDbConnection connection)
		{
			Command = new SqliteCommand(cmdText, connection.Connection);
		}

		public OleDbParameterCollection Parameters { get; } = new OleDbParameterCollection();
	}

	public class OleDbDataAdapter
	{
		readonly OleDbCommand selectCommand;

		public OleDbDataAdapter(OleDbCommand selectCommand)
		{
			this.selectCommand = selectCommand;
		}

		SqliteDataAdapter Adapter()
		{
			selectCommand.Command.Parameters.Clear();
			foreach (object value in selectCommand.Parameters.Values)
				selectCommand.Command.Parameters.Add(new SqliteParameter { Value = value });
			return new SqliteDataAdapter(selectCommand.Command);
		}

		public DataTable[] FillSchema(DataSet dataSet, SchemaType schemaType, string srcTable)
		{
			return Adapter().FillSchema(dataSet, schemaType, srcTable);
		}

		public int Fill(DataSet dataSet, string srcTable)
		{
			return Adapter().Fill(dataSet, srcTable);
		}
	}
}
