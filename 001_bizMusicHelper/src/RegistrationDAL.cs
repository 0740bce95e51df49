/*
 * Keeps registration details in a Registration table that the code handles as one record.
 * RegistrationDelete empties the table, RegistrationInsert adds a row built from an entity, and
 * RegistrationGetOne reads back the first row.
 */
using System.Data;
using System.Data.SqlServerCe;
using bizMusicHelper.TableEntities;

namespace bizMusicHelper
{
  public class RegistrationDAL : BusinessObject
  {
    /// <summary>
    /// Removes every row, because the statement has no WHERE clause.
    /// </summary>
    public void RegistrationDelete()
    {
      string sql;

      sql = 
          "DELETE Registration";
      this.ExecNonQuery(sql, null);
    }

    /// <summary>
    /// With no rows the caller gets a new, unloaded entity instead of null. With several rows, only
    /// the first row the database returns is loaded.
    /// </summary>
    public RegistrationEntity RegistrationGetOne()
    {
      RegistrationEntity entity = new RegistrationEntity();
      string sql;
      DataTable dt;

      sql =
          "SELECT * "
        + " FROM Registration ";

      dt = this.GetDataSet(sql, null);
      if (dt.Rows.Count > 0)
      {
        entity.LoadRecord(dt.Rows[0]);
      }
      return entity;
    }

    public void RegistrationInsert(RegistrationEntity entity)
    {
      string sql;
      SqlCeParameter[] parameter;
      
      parameter = this.CreateParameterArray(5);
      parameter[0] = new SqlCeParameter("@regFirstName", entity.regFirstName);
      parameter[1] = new SqlCeParameter("@regLastName", entity.regLastName);
      parameter[2] = new SqlCeParameter("@regSerialNumber", entity.regSerialNumber);
      parameter[3] = new SqlCeParameter("@regEmail", entity.regEmail);
      parameter[4] = new SqlCeParameter("@regPassword", entity.regPassword);

      sql = 
          "INSERT INTO Registration "
        + " (regFirstName, regLastName, regSerialNumber, regEmail, regPassword) "
        + " VALUES "
        + " (@regFirstName, @regLastName, @regSerialNumber, @regEmail, @regPassword)";
        
      this.ExecNonQuery(sql, parameter);
    }
  }
}
