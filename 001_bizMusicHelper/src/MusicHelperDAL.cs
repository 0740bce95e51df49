/*
 * Reads and writes the title, track, lesson, lesson plan and artist tables through the inherited
 * GetDataSet and ExecNonQuery, one connection per statement. Lookups return DataTables or entities
 * filled by LoadRecord, and the find-or-create methods return an existing row ID or insert a new
 * GUID. Deletes cascade by hand, children first: a title's tracks, each track's lessons, then the
 * parent row. No steps share a transaction, so a failure partway leaves earlier statements in
 * effect.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using bizMusicHelper.TableEntities;

namespace bizMusicHelper
{
	public class MusicHelperDAL : BusinessObject
	{
		/// <summary>
		/// Joins the track to its title by tmsRowID = tratmsRowID; the table is empty when the
		/// track ID matches nothing.
		/// </summary>
		public DataTable GetTitleAndTrackDescription(string traRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "SELECT traDescription, tmsTitle " 
				+ " FROM TitleMaster, Track "
				+ " WHERE tmsRowID = tratmsRowID" 
				+ " AND traRowID = @traRowID "; 
			return GetDataSet(commandText, parameters);	
		}
		public void TitleMasterDelete(string tmsRowID)
		{
			// Tracks, and through TrackDelete their lessons, are removed before the title row so
			// none are left pointing at it.
			DataTable dt = GetTitleTracks(tmsRowID);
			for(int i=0; i < dt.Rows.Count; i++)
			{
				TrackDelete(dt.Rows[i]["traRowID"].ToString());
			}
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@tmsRowID", tmsRowID);
			string commandText = "DELETE FROM TitleMaster WHERE tmsRowID = @tmsRowID"; 
			ExecNonQuery(commandText, parameters);	
		}
		/// <summary>
		/// Returns tmsTitle, not traDescription, from the first joined row, or an empty string when
		/// no track matches.
		/// </summary>
		public string TitleMasterGetTitleDescription(object traRowID)
		{
			string titleDescription="";
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "SELECT traDescription, tmsTitle " 
				+ " FROM TitleMaster, Track "
				+ " WHERE tmsRowID = tratmsRowID" 
				+ " AND traRowID = @traRowID "; 
			DataTable dt = GetDataSet(commandText, parameters);	
			if(dt.Rows.Count > 0)
			{
				titleDescription=dt.Rows[0]["tmsTitle"].ToString();
			}
			return titleDescription;	
		}

		public DataTable GetLessonPlans()
		{
			string commandText = "SELECT lplDescription, lplRowID FROM LessonPlan" 
				+ " ORDER BY lplDescription";
			DataTable dt = GetDataSet(commandText, null);
			// A row with an empty description goes first only when at least one plan exists; an
			// empty result is returned as it is.
			if(dt.Rows.Count > 0)
			{
				DataRow dr=dt.NewRow();
				dr["lplRowID"]="00000000-0000-0000-0000-000000000000";
				dr["lplDescription"]="";
				dt.Rows.InsertAt(dr,0);
			}

			return dt;			
		}
		public DataTable GetLessonPlanDetails(string lplRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@lplRowID", lplRowID);
			// Each row pairs a detail's lpdPlayTimes with its lesson's columns; lessons not in the
			// plan are dropped by the join.
			string commandText = "SELECT lpdRowID, lesDescription, lestraRowID, lesRowID," 
				+ "    lesEndTime, lesStartTime, lpdPlayTimes, lesPauseTime "
				+ " FROM Lesson, LessonPlanDetail "
				+ " WHERE lesRowID = lpdlesRowID"
				+ " AND lpdlplRowID = @lplRowID " 
				+ " ORDER BY lesDescription";
			return GetDataSet(commandText, parameters);	
		}

		public void SaveLessonPlan(string lplRowID, string description, string details)
		{
			if(details=="")
			{
				details=" ";
			}
		}
		public DataTable GetTrackLessons(object traRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			// Two computed columns lead every lesson row, selected as a false bit and playTimes as
			// 1, which callers can change in the returned table.
			string commandText = "SELECT CAST(0 AS BIT) AS selected, 1 AS playTimes, *"
				+ " FROM Lesson WHERE lestraRowID = @traRowID"
				+ " ORDER BY lesDescription"; 
			return GetDataSet(commandText, parameters);	
		}
		public string GetTrackDuration(string traRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText="";
			string result="";
			commandText="SELECT traDuration "
				+ " FROM Track "
				+ " WHERE traRowID = @traRowID "; 
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				DataRow dr=dt.Rows[0];
				// TrimEnd drops trailing whitespace; a missing track and a DBNull duration both
				// give an empty string.
				result=dr["traDuration"].ToString().TrimEnd();
			}

			return result;	
		}
		public TrackEntity TrackGetOne(object traRowID)
		{
			// With no matching row the entity keeps its default values; check ErrorMessage for
			// properties that failed to load.
			TrackEntity entity=new TrackEntity();
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "SELECT * " 
				+ " FROM Track "
				+ " WHERE traRowID = @traRowID "; 
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				entity.LoadRecord(dt.Rows[0]);
			}
			
			return entity;
		}

		public string GetTrackDescription(string traRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText="";
			string result="";
			commandText="SELECT traDescription "
				+ " FROM Track "
				+ " WHERE traRowID = @traRowID "; 
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				DataRow dr=dt.Rows[0];
				result=dr["traDescription"].ToString().TrimEnd();
			}

			return result;	
		}
		public void TrackInsert(string tmsRowID, string trackTitle, string trackDuration, string trackNumber)
		{
			SqlCeParameter[] parameters = CreateParameterArray(2);
			parameters[0] = new SqlCeParameter("@tmsRowID", tmsRowID);
			parameters[1] = new SqlCeParameter("@trackTitle", trackTitle);
			string commandText="";
			// This GUID is made before the check and dropped when a matching track already exists.
			string traRowID=Guid.NewGuid().ToString();
			commandText="SELECT traRowID"
				+ " FROM Track "
				+ " WHERE tratmsRowID = @tmsRowID"
				+ " AND traDescription = @trackTitle "; 
			DataTable dt=GetDataSet(commandText, parameters);
			// Inserts only when the title has no track with the same description, so two calls
			// with the same arguments add one row; nothing is returned, so the new ID is not
			// available here.
			if(dt.Rows.Count==0)
			{
				parameters = CreateParameterArray(5);
				parameters[0] = new SqlCeParameter("@traRowID", traRowID);
				parameters[1] = new SqlCeParameter("@tratmsRowID", tmsRowID);
				parameters[2] = new SqlCeParameter("@traDescription", trackTitle);
				parameters[3] = new SqlCeParameter("@traDuration", trackDuration);
				parameters[4] = new SqlCeParameter("@traNumber", trackNumber);
				commandText="INSERT INTO Track " 
					+ " (traRowID, tratmsRowID, traDescription, traDuration, traNumber) "
					+ " VALUES (@traRowID, @tratmsRowID, @traDescription, @traDuration, @traNumber)";
				ExecNonQuery(commandText, parameters);	
			}

		}

		public void TrackDelete(string traRowID)
		{
			// Lessons go first so none are left referring to the deleted track.
			LessonDeleteAll(traRowID);
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "DELETE FROM Track WHERE traRowID = @traRowID"; 
			ExecNonQuery(commandText, parameters);	
		}
		private void LessonDeleteAll(string traRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "DELETE FROM Lesson WHERE lestraRowID = @traRowID"; 
			ExecNonQuery(commandText, parameters);	
		}
		public string GetTitleRowID(string title, string author, string artRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(2);
			parameters[0] = new SqlCeParameter("@title", title);
			parameters[1] = new SqlCeParameter("@author", author);
			string commandText="";
			string result="";
			// Matches on title and author only, and artRowID is written only on insert; calling
			// with (Song, Me, a1) then (Song, Me, a2) returns one ID and the row keeps a1.
			commandText="SELECT tmsRowID " 
				+ " FROM TitleMaster "
				+ " WHERE tmsTitle = @title " 
				+ " AND tmsAuthor = @author"; 
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				DataRow dr=dt.Rows[0];
				// Any rows beyond the first are ignored.
				result=dr["tmsRowID"].ToString();
			}else{
				result=Guid.NewGuid().ToString();
				parameters = CreateParameterArray(4);
				parameters[0] = new SqlCeParameter("@tmsRowID", result);
				parameters[1] = new SqlCeParameter("@tmsTitle", title);
				parameters[2] = new SqlCeParameter("@tmsAuthor", author);
				parameters[3] = new SqlCeParameter("@tmsartRowID", artRowID);
				commandText="INSERT INTO TitleMaster (tmsRowID, tmsTitle, tmsAuthor, tmsartRowID) " 
					+ " VALUES (@tmsRowID, @tmsTitle, @tmsAuthor, @tmsartRowID)";
				ExecNonQuery(commandText, parameters);	
			}

			return result;	
		}
		public string ArtistGetRowID(string artist)
		{
			// Returns the artRowID for an exact description match, inserting an artist row under a
			// new GUID when none exists.
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@artist", artist);
			string commandText="";
			string result="";
			commandText="SELECT artRowID " 
				+ " FROM Artist "
				+ " WHERE artDescription = @artist "; 
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				DataRow dr=dt.Rows[0];
				result=dr["artRowID"].ToString();
			}else{
				result=Guid.NewGuid().ToString();
				parameters = CreateParameterArray(2);
				parameters[0] = new SqlCeParameter("@artRowID", result);
				parameters[1] = new SqlCeParameter("@artDescription", artist);
				commandText="INSERT INTO Artist (artRowID, artDescription) " 
					+ " VALUES (@artRowID, @artDescription)";
				ExecNonQuery(commandText, parameters);	
			}

			return result;	
		}
		public DataTable GetTutorialList()
		{
			string commandText="SELECT * FROM TitleMaster ORDER BY tmsTitle"; 
			return GetDataSet(commandText, null);	
		}
		public DataTable GetTitleTracks(object tmsRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@tmsRowID", tmsRowID);
			// Ordered by traNumber; TitleMasterDelete walks this table to delete a title's tracks.
			string commandText = "SELECT * " 
				+ " FROM Track "
				+ " WHERE tratmsRowID = @tmsRowID" 
				+ " ORDER BY traNumber"; 

			return GetDataSet(commandText, parameters);	
		}
		public DataTable GetLessons(string traRowID)
		{
			// Same rows as GetTrackLessons without the two computed columns.
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@traRowID", traRowID);
			string commandText = "SELECT * " 
				+ " FROM Lesson "
				+ " WHERE lestraRowID = @traRowID" 
				+ " ORDER BY lesDescription"; 
			return GetDataSet(commandText, parameters);	
		}

		/// <summary>InsertLesson</summary>
		public void InsertLesson(LessonEntity entity)
		{
			// lesRowID always gets a fresh GUID; entity.lesRowID is ignored and not written back,
			// so the new ID must be read back from the table.
			SqlCeParameter[] parameters = CreateParameterArray(8);
			parameters[0] = new SqlCeParameter("@lestraRowID", entity.lestraRowID);
			parameters[1] = new SqlCeParameter("@lesDescription", entity.lesDescription);
			// Null notes are stored as an empty string and a null pause time as "1"; other values
			// go in as given.
			parameters[2] = new SqlCeParameter("@lesNotes"
				, entity.lesNotes==null ? "" : entity.lesNotes);
			parameters[3] = new SqlCeParameter("@lesStartTime", entity.lesStartTime);
			parameters[4] = new SqlCeParameter("@lesEndTime", entity.lesEndTime);
			parameters[5] = new SqlCeParameter("@lesPauseTime", entity.lesPauseTime==null ? "1" : entity.lesPauseTime);
			parameters[6] = new SqlCeParameter("@lesRowID", Guid.NewGuid());
			parameters[7] = new SqlCeParameter("@lesLessonTime", entity.lesLessonTime);
			string commandText="INSERT INTO Lesson (lestraRowID," 
				+ "    lesDescription," 
				+ "    lesNotes," 
				+ "    lesStartTime," 
				+ "    lesEndTime," 
				+ "    lesPauseTime," 
				+ "    lesRowID," 
				+ "    lesLessonTime)"

				+ "  VALUES"
				+ "  (@lestraRowID,"
				+ "    @lesDescription,"
				+ "    @lesNotes," 
				+ "    @lesStartTime," 
				+ "    @lesEndTime," 
				+ "    @lesPauseTime," 
				+ "    @lesRowID," 
				+ "    @lesLessonTime)";
			ExecNonQuery(commandText, parameters);	
		}
		public void SaveLesson(LessonEntity entity)
		{
			// Updates the editable columns by lesRowID and leaves lestraRowID alone; an unknown ID
			// changes no row, and notes and pause time go in without InsertLesson's defaults.
			SqlCeParameter[] parameters = CreateParameterArray(7);
			parameters[0] = new SqlCeParameter("@lesRowID", entity.lesRowID);
			parameters[1] = new SqlCeParameter("@lesDescription", entity.lesDescription);
			parameters[2] = new SqlCeParameter("@lesNotes", entity.lesNotes);
			parameters[3] = new SqlCeParameter("@lesStartTime", entity.lesStartTime);
			parameters[4] = new SqlCeParameter("@lesEndTime", entity.lesEndTime);
			parameters[5] = new SqlCeParameter("@lesPauseTime", entity.lesPauseTime);
			parameters[6] = new SqlCeParameter("@lesLessonTime", entity.lesLessonTime);
			string commandText="UPDATE Lesson " 
				+ " SET lesDescription = @lesDescription," 
				+ "    lesNotes = @lesNotes," 
				+ "    lesStartTime = @lesStartTime," 
				+ "    lesEndTime = @lesEndTime," 
				+ "    lesPauseTime = @lesPauseTime," 
				+ "    lesLessonTime = @lesLessonTime"
				+ "  WHERE (lesRowID = @lesRowID)";
				
			ExecNonQuery(commandText, parameters);	
		}

		public void DeleteLesson(Object lesRowID)
		{
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@lesRowID", lesRowID);
			string commandText = "DELETE FROM Lesson WHERE lesRowID = @lesRowID"; 
			ExecNonQuery(commandText, parameters);	
		}
		public LessonEntity GetLesson(string lesRowID)
		{
			// LoadRecord stores lesRowID and lestraRowID as strings, as both names contain RowID
			// after index 0; an unknown ID returns a lesson with every property null.
			LessonEntity entity=new LessonEntity();
			SqlCeParameter[] parameters = CreateParameterArray(1);
			parameters[0] = new SqlCeParameter("@lesRowID", lesRowID);
			string commandText = "SELECT * " 
				+ " FROM Lesson "
				+ " WHERE lesRowID = @lesRowID"; 
				
			DataTable dt=GetDataSet(commandText, parameters);
			if(dt.Rows.Count > 0)
			{
				entity.LoadRecord(dt.Rows[0]);
			}
			return entity;
		}

	} //end MusicHelperDAL
}
