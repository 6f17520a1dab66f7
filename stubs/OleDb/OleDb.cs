// Stand-in for System.Data.OleDb (Mono does not implement it and Jet/Access is not to be had).
// Only the members solmetia calls. The work is handed to SQLite through Mono.Data.Sqlite: the file
// comes from "Data Source=" of the Jet connection string, and Jet's "SELECT TOP n ..." becomes
// "... LIMIT n". Compiled into solmetia on non-Windows only, where it takes precedence over
// System.Data's OleDb classes.
using System;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	public sealed class OleDbConnection : IDisposable
	{
		internal readonly SqliteConnection Sqlite;

		public OleDbConnection(string connectionString)
		{
			Match source = Regex.Match(connectionString ?? "", @"Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase);
			Sqlite = new SqliteConnection("Data Source=" + source.Groups[1].Value.Trim() + ";Version=3;FailIfMissing=True");
		}

		public void Open() { Sqlite.Open(); }
		public void Close() { Sqlite.Close(); }
		public void Dispose() { Sqlite.Dispose(); }

		internal static string ToSqlite(string sql)
		{
			Match top = Regex.Match(sql, @"^\s*select\s+top\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			return top.Success ? "SELECT " + top.Groups[2].Value.TrimEnd() + " LIMIT " + top.Groups[1].Value : sql;
		}
	}

	public sealed class OleDbCommand : IDisposable
	{
		readonly SqliteCommand command;

		public OleDbCommand(string commandText, OleDbConnection connection)
		{
			command = new SqliteCommand(OleDbConnection.ToSqlite(commandText), connection.Sqlite);
		}

		public int ExecuteNonQuery() { return command.ExecuteNonQuery(); }
		public OleDbDataReader ExecuteReader() { return new OleDbDataReader(command.ExecuteReader()); }
		public void Dispose() { command.Dispose(); }
	}

	public sealed class OleDbDataReader : IDisposable
	{
		readonly DbDataReader reader;

		internal OleDbDataReader(DbDataReader reader) { this.reader = reader; }

		public bool Read() { return reader.Read(); }
		public void Close() { reader.Close(); }
		public void Dispose() { reader.Dispose(); }
		public object this[int ordinal] { get { return reader.GetValue(ordinal); } }

		// Jet matches column names without regard to case.
		public object this[string name]
		{
			get
			{
				for (int i = 0; i < reader.FieldCount; i++)
				{
					if (string.Equals(reader.GetName(i), name, StringComparison.OrdinalIgnoreCase))
					{
						return reader.GetValue(i);
					}
				}
				throw new IndexOutOfRangeException(name);
			}
		}
	}

	public sealed class OleDbDataAdapter : IDisposable
	{
		readonly SqliteDataAdapter adapter;

		public OleDbDataAdapter(string selectCommandText, OleDbConnection connection)
		{
			adapter = new SqliteDataAdapter(OleDbConnection.ToSqlite(selectCommandText), connection.Sqlite);
		}

		public int Fill(DataSet dataSet, string srcTable) { return adapter.Fill(dataSet, srcTable); }
		public int Fill(DataTable dataTable) { return adapter.Fill(dataTable); }
		public void Dispose() { adapter.Dispose(); }
	}
}
