/*
 * Runs SQL Server Compact commands against MusicHelper.sdf in a directory derived from the
 * executing assembly's location. Each call builds its own connection string, connection and
 * command and copies the parameters in by name and value; ExecNonQuery opens and closes the
 * connection itself, while GetDataSet leaves that to the adapter's Fill.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.IO;
using System.Reflection;

namespace bizMusicHelper
{
	public class BusinessObject
	{
		/// <summary>
		/// CodeBase is a URI, so this directory carries a file: prefix and possibly a bin\Debug
		/// tail, which each call strips.
		/// </summary>
		private string ConnectionString = "Data Source=" 
			+ Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase) 
			+ @"\MusicHelper.sdf;Persist Security Info=False;";
		
		public BusinessObject() : base()
		{
		}
		protected string NullIfEmpty(string value)
		{
			string result=value;
			if(value==string.Empty)
				result=null;
			return result;
		}
		/// <summary>
		/// Slots start null and every one must be filled, since a null slot throws when its name is
		/// read.
		/// </summary>
		public SqlCeParameter[] CreateParameterArray(int count)
		{
			return new SqlCeParameter[count];
		}
		public void ExecNonQuery(string commandText, SqlCeParameter[] parameters)
		{
			// For a directory of file:\C:\App\bin\Debug the two replacements leave C:\App, so the
			// data source is C:\App\MusicHelper.sdf.
			string connectionString=ConnectionString.Replace(@"\bin\Debug","");
			connectionString=connectionString.Replace(@"file:\","");
			SqlCeConnection cn=new SqlCeConnection(connectionString);
			SqlCeCommand cmd=new SqlCeCommand(commandText, cn);
			if(parameters !=null)
			{
				foreach (SqlCeParameter param in parameters)
				{
					cmd.Parameters.AddWithValue(param.ParameterName, param.Value);
				}
			}
			// Closed also when ExecuteNonQuery throws.
			cn.Open();
			try
			{
				cmd.ExecuteNonQuery();
			}
			finally
			{
				cn.Close();
			}
		}
		public DataTable GetDataSet(string commandText, SqlCeParameter[] parameters)
		{
			string connectionString=ConnectionString.Replace(@"\bin\Debug","");
			connectionString=connectionString.Replace(@"file:\","");
			SqlCeConnection cn=new SqlCeConnection(connectionString);
			SqlCeCommand cmd=new SqlCeCommand(commandText, cn);
			if(parameters !=null)
			{
				foreach (SqlCeParameter param in parameters)
				{
					cmd.Parameters.AddWithValue(param.ParameterName, param.Value);
				}
			}
			SqlCeDataAdapter da=new SqlCeDataAdapter(cmd);
			DataTable dt=new DataTable();
			da.Fill(dt);
			return dt;
		}
	} //end BusinessObject
}
