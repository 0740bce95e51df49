// Stand-in for SQL Server Compact (System.Data.SqlServerCe), which Linux does not have: the few
// members the data layer calls, handing on to SQLite through Mono.Data.Sqlite. It takes the data
// layer's SQL as SQL Server Compact does: DELETE without FROM, CAST(x AS BIT) read back as Boolean
// and integers (CAST(x AS INT), literals) as Int32, Guids stored and compared as text, and a
// "file:" Data Source whose file name follows a backslash.
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
	public class SqlCeParameter
	{
		public SqlCeParameter(string parameterName, object value)
		{
			ParameterName = parameterName;
			Value = value;
		}
		public string ParameterName { get; set; }
		public object Value { get; set; }
	}

	public class SqlCeParameterCollection : List<SqlCeParameter>
	{
		public SqlCeParameter AddWithValue(string parameterName, object value)
		{
			SqlCeParameter parameter = new SqlCeParameter(parameterName, value);
			Add(parameter);
			return parameter;
		}
	}

	public class SqlCeConnection
	{
		internal readonly SqliteConnection Connection;

		public SqlCeConnection(string connectionString)
		{
			Match source = Regex.Match(connectionString, @"Data Source=([^;]*)", RegexOptions.IgnoreCase);
			string path = Regex.Replace(source.Groups[1].Value, "^file:", "").Replace('\\', '/');
			Connection = new SqliteConnection("Data Source=" + path + ";FailIfMissing=True");
		}
		public void Open() { Connection.Open(); }
		public void Close() { Connection.Close(); }
	}

	public class SqlCeCommand
	{
		private readonly string commandText;
		internal readonly SqlCeConnection Connection;

		public SqlCeCommand(string commandText, SqlCeConnection connection)
		{
			this.commandText = commandText;
			Connection = connection;
			Parameters = new SqlCeParameterCollection();
		}
		public SqlCeParameterCollection Parameters { get; private set; }

		public int ExecuteNonQuery()
		{
			using (SqliteCommand command = CreateCommand())
				return command.ExecuteNonQuery();
		}

		internal SqliteCommand CreateCommand()
		{
			// SQL Server Compact takes DELETE without FROM; SQLite needs it.
			string sql = Regex.Replace(commandText, @"^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", RegexOptions.IgnoreCase);
			SqliteCommand command = new SqliteCommand(sql, Connection.Connection);
			foreach (SqlCeParameter parameter in Parameters)
			{
				object value = parameter.Value;
				command.Parameters.AddWithValue(parameter.ParameterName,
					value == null ? DBNull.Value : value is Guid ? value.ToString() : value);
			}
			return command;
		}

		/// <summary>The CLR type SQL Server Compact gives a computed column of the select list.</summary>
		internal Dictionary<string, Type> ComputedColumnTypes()
		{
			Dictionary<string, Type> types = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
			foreach (Match m in Regex.Matches(commandText,
				@"(?:CAST\s*\([^()]*\sAS\s+(BIT|INT)\s*\)|(\b\d+))\s+AS\s+(\w+)", RegexOptions.IgnoreCase))
				types[m.Groups[3].Value] = m.Groups[1].Value.ToUpper() == "BIT" ? typeof(bool) : typeof(int);
			return types;
		}
	}

	public class SqlCeDataAdapter
	{
		private readonly SqlCeCommand command;

		public SqlCeDataAdapter(SqlCeCommand selectCommand)
		{
			command = selectCommand;
		}

		/// <summary>Opens and closes the connection itself, as an adapter does.</summary>
		public int Fill(DataTable dataTable)
		{
			Dictionary<string, Type> computed = command.ComputedColumnTypes();
			command.Connection.Open();
			try
			{
				using (SqliteCommand sqlite = command.CreateCommand())
				using (SqliteDataReader reader = sqlite.ExecuteReader())
				{
					for (int i = 0; i < reader.FieldCount; i++)
					{
						Type type;
						if (!computed.TryGetValue(reader.GetName(i), out type))
							type = reader.GetFieldType(i);
						dataTable.Columns.Add(reader.GetName(i), type);
					}
					int rows = 0;
					object[] values = new object[reader.FieldCount];
					while (reader.Read())
					{
						reader.GetValues(values);
						for (int i = 0; i < values.Length; i++)
							if (values[i] != DBNull.Value && values[i].GetType() != dataTable.Columns[i].DataType)
								values[i] = Convert.ChangeType(values[i], dataTable.Columns[i].DataType);
						dataTable.Rows.Add(values);
						rows++;
					}
					return rows;
				}
			}
			finally
			{
				command.Connection.Close();
			}
		}
	}
}
