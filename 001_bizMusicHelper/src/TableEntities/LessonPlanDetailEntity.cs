/*
 * Holds one LessonPlanDetail row, the link from a lesson plan to a lesson with a play count,
 * filled by LoadRecord.
 */
using System.Data.OleDb;
using System.ComponentModel;

namespace bizMusicHelper.TableEntities
{
	public class LessonPlanDetailEntity : bizMusicHelper.BaseEntity
	{
		
		
		/// <summary>lpdRowID - GUID</summary>
		private object _lpdRowID;
		/// <summary>lpdRowID - GUID</summary>
		[Bindable(true)]
		public object lpdRowID
		{
			// All three RowID properties hold strings after LoadRecord, since each name contains
			// RowID after index 0.
			get {return _lpdRowID;}
			set {_lpdRowID = value;}
		}

		/// <summary>lpdlplRowID</summary>
		private object _lpdlplRowID;
		/// <summary>lpdlplRowID</summary>
		[Bindable(true)]
		public object lpdlplRowID
		{
			get {return _lpdlplRowID;}
			set {_lpdlplRowID = value;}
		}

		/// <summary>lpdlesRowID</summary>
		private object _lpdlesRowID;
		/// <summary>lpdlesRowID</summary>
		[Bindable(true)]
		public object lpdlesRowID
		{
			get {return _lpdlesRowID;}
			set {_lpdlesRowID = value;}
		}

		/// <summary>_lpdPlayTimes - int</summary>
		private int _lpdPlayTimes;
		/// <summary>_lpdPlayTimes - int</summary>
		[Bindable(true)]
		public int lpdPlayTimes
		{
			// A DBNull column leaves 0; a value not of type int throws in SetValue and is reported
			// through ErrorMessage.
			get{return _lpdPlayTimes;}
			set{_lpdPlayTimes=value;}
		}
	} //end LessonPlanDetailEntity
} //end bizMusicHelper.TableEntities
