/*
 * Reads and writes lesson plans and their detail rows in a SQL Server Compact database, using the
 * query and command helpers inherited from BusinessObject. A plan is a LessonPlan row keyed by a
 * GUID. Its LessonPlanDetail rows link it to Lesson rows and each carries a play count. Callers
 * create the plan with LessonPlanInsert and use the returned key as lpdlplRowID when adding detail
 * rows. Deleting a plan removes its detail rows first.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using bizMusicHelper.TableEntities;

namespace bizMusicHelper
{
  public class LessonPlanDAL : BusinessObject
  {
    /// <summary>
    /// Walks from plan detail to lesson, track and title master, returning the description, title
    /// and key of each lesson's track. There is no DISTINCT, so a track used by two lessons of the
    /// plan comes back twice.
    /// </summary>
    public DataTable LessonPlanGetTrackInformation(object lplRowID)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplRowID", lplRowID);
      
      sql = 
          "SELECT traDescription, tmsTitle, traRowID "
        + " FROM TitleMaster JOIN Track ON tmsRowID = tratmsRowID  "
        + "   JOIN Lesson ON traRowID = lestraRowID  "
        + "   JOIN LessonPlanDetail ON lpdlesRowID = lesRowID "
        + " WHERE  lpdlplRowID = @lplRowID ";

      return this.GetDataSet(sql, parameter);
    }

    public DataTable LessonPlanGetList()
    {
      string sql;
      
      sql = 
          "SELECT lplRowID, lplDescription "
        + "FROM LessonPlan "
        + "ORDER BY lplDescription ";

      return this.GetDataSet(sql, null);
    }

    /// <summary>
    /// Returns a table holding the plan with this key, or no rows if none matches.
    /// </summary>
    public DataTable LessonPlanGetOne(object lplRowID)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplRowID", lplRowID);
      
      sql = 
          "SELECT lplRowID, lplDescription "
        + "FROM LessonPlan "
        + "WHERE lplRowID = @lplRowID";

      return this.GetDataSet(sql, parameter);
    }

    /// <summary>
    /// Looks for a plan whose description equals the given text under the database's comparison
    /// rules. A null table or zero rows gives false.
    /// </summary>
    public bool LessonPlanExist(string description)
    {
      SqlCeParameter[] parameter;
      string sql;
      DataTable dt;
      bool recordExist = false;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplDescription", description);
      
      sql = 
          "SELECT lplRowID "
        + "FROM LessonPlan "
        + "WHERE lplDescription = @lplDescription ";

      dt = this.GetDataSet(sql, parameter);
      recordExist = dt != null && dt.Rows.Count > 0;
      
      return recordExist;
    }

    /// <summary>
    /// The key is made here rather than by the database, so it can be handed back for linking
    /// detail rows. It is returned as object, matching the key parameters the other methods accept.
    /// </summary>
    public object LessonPlanInsert(string description)
    {
      SqlCeParameter[] parameter;
      string sql;
      object rowID = Guid.NewGuid();

      parameter = this.CreateParameterArray(2);
      parameter[0] = new SqlCeParameter("@lplRowID", rowID);
      parameter[1] = new SqlCeParameter("@lplDescription", description);
  
      sql = 
          "INSERT INTO LessonPlan "
        + " (lplRowID, lplDescription) "
        + "VALUES (@lplRowID, @lplDescription)";
    
      this.ExecNonQuery(sql, parameter);
      return rowID;
    }

    /// <summary>
    /// Inserts one detail row per entity, each with its own new GUID and parameter array. An empty
    /// array inserts nothing, and a null array throws at the foreach.
    /// </summary>
    public void LessonPlanDetailInsert(LessonPlanDetailEntity[] entities)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      foreach (LessonPlanDetailEntity entity in entities)
      {
        parameter = this.CreateParameterArray(4);
        parameter[0] = new SqlCeParameter("@lpdRowID", Guid.NewGuid());
        parameter[1] = new SqlCeParameter("@lpdlplRowID", entity.lpdlplRowID);
        parameter[2] = new SqlCeParameter("@lpdlesRowID", entity.lpdlesRowID);
        parameter[3] = new SqlCeParameter("@lpdPlayTimes", entity.lpdPlayTimes);
  
        sql =
            "INSERT INTO LessonPlanDetail "
          + " (lpdRowID, lpdlplRowID, lpdlesRowID, lpdPlayTimes) "
          + "VALUES (@lpdRowID, @lpdlplRowID, @lpdlesRowID, @lpdPlayTimes)";
        this.ExecNonQuery(sql, parameter);
      }
    }

    /// <summary>
    /// The single-entity form of the insert in LessonPlanDetailInsert.
    /// </summary>
    public void LessonPlanDetailInsertOne(LessonPlanDetailEntity entity)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(4);
      parameter[0] = new SqlCeParameter("@lpdRowID", Guid.NewGuid());
      parameter[1] = new SqlCeParameter("@lpdlplRowID", entity.lpdlplRowID);
      parameter[2] = new SqlCeParameter("@lpdlesRowID", entity.lpdlesRowID);
      parameter[3] = new SqlCeParameter("@lpdPlayTimes", entity.lpdPlayTimes);
  
      sql =
          "INSERT INTO LessonPlanDetail "
        + " (lpdRowID, lpdlplRowID, lpdlesRowID, lpdPlayTimes) "
        + "VALUES (@lpdRowID, @lpdlplRowID, @lpdlesRowID, @lpdPlayTimes)";
      this.ExecNonQuery(sql, parameter);
    }

    /// <summary>
    /// Changes only lpdPlayTimes on the row matched by lpdRowID. The statement reads just those two
    /// of the four parameters.
    /// </summary>
    public void LessonPlanDetailUpdate(LessonPlanDetailEntity entity)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(4);
      parameter[0] = new SqlCeParameter("@lpdRowID", entity.lpdRowID);
      parameter[1] = new SqlCeParameter("@lpdlplRowID", entity.lpdlplRowID);
      parameter[2] = new SqlCeParameter("@lpdlesRowID", entity.lpdlesRowID);
      parameter[3] = new SqlCeParameter("@lpdPlayTimes", entity.lpdPlayTimes);
      
      sql =
          "UPDATE LessonPlanDetail "
        + " SET lpdPlayTimes = @lpdPlayTimes "
        + " WHERE lpdRowID = @lpdRowID ";
      this.ExecNonQuery(sql, parameter);
    }
    
    /// <summary>
    /// Removes one detail row by its own key and leaves the plan and lesson rows in place.
    /// </summary>
    public void LessonPlanDetailDelete(object lpdRowID)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lpdRowID", lpdRowID);
      
      sql =
          "DELETE LessonPlanDetail "
        + " WHERE lpdRowID = @lpdRowID ";
      this.ExecNonQuery(sql, parameter);
    }

    /// <summary>
    /// Returns the plan's lessons with their detail data, plus a constant BIT column named selected
    /// that has the same value in every row.
    /// </summary>
    public DataTable LessonPlanDetailGetList(object lplRowID, string selected)
    {
      SqlCeParameter[] parameter;
      string sql;
      int selectedValue;
      string selectedBit;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplRowID", lplRowID);

      // A string that parses to a nonzero integer gives "1", for example "2" gives 1. "0", null,
      // empty or non-numeric text such as "yes" gives "0". Only one of these two literals is
      // spliced into the SQL text, never the caller's string.
      selectedBit = (int.TryParse(selected, out selectedValue) && selectedValue != 0) ? "1" : "0";

      sql =
          "SELECT CAST(" + selectedBit + " AS BIT) AS selected, "
        + "  lpdRowID, lpdPlayTimes, lesDescription, "
        + "  lesNotes, lesStartTime, lesEndTime, lesPauseTime, lesLessonTime, lesRowID "
        + " FROM Lesson JOIN LessonPlanDetail ON lesRowID = lpdlesRowID "
        + " WHERE lpdlplRowID = @lplRowID ";

      return this.GetDataSet(sql, parameter);
    }

    /// <summary>
    /// Works like LessonPlanDetailGetList, but selected is fixed at true, the lesson's track key is
    /// added, and a timesPlayed column starts at 0 in every row.
    /// </summary>
    public DataTable LessonPlanDetailGetPlayList(object lplRowID)
    {
      SqlCeParameter[] parameter;
      string sql;
      
      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplRowID", lplRowID);

      sql =
          "SELECT CAST(1 AS BIT) AS selected, "
        + "  lpdRowID, lpdPlayTimes, lesDescription, "
        + "  lesNotes, lesStartTime, lesEndTime, lesPauseTime, lesLessonTime, " 
        + "  lestraRowID, lesRowID, CAST(0 AS INT) AS timesPlayed "
        + " FROM Lesson JOIN LessonPlanDetail ON lesRowID = lpdlesRowID "
        + " WHERE lpdlplRowID = @lplRowID ";

      return this.GetDataSet(sql, parameter);
    }

    /// <summary>
    /// Detail rows are deleted before the plan row, so no detail row is left referring to a removed
    /// plan.
    /// </summary>
    public void LessonPlanDelete(object lplRowID)
    {
      SqlCeParameter[] parameter;
      string sql;

      parameter = this.CreateParameterArray(1);
      parameter[0] = new SqlCeParameter("@lplRowID", lplRowID);

      sql = 
          "DELETE LessonPlanDetail "
        + "WHERE lpdlplRowID = @lplRowID";
      this.ExecNonQuery(sql, parameter);

      sql = 
          "DELETE LessonPlan "
        + "WHERE lplRowID = @lplRowID";
      this.ExecNonQuery(sql, parameter);
    }
  }
}
