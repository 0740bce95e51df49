/*
 * Holds one Lesson row, filled by LoadRecord through property names that equal the column names
 * and written back by InsertLesson and SaveLesson.
 */
using System;
using System.Data.OleDb;
using System.ComponentModel;

namespace bizMusicHelper.TableEntities
{
	public class LessonEntity : bizMusicHelper.BaseEntity
	{
		
		
		/// <summary>lesRowID - GUID</summary>
		private Object _lesRowID;
		/// <summary>lesRowID - GUID</summary>
		[Bindable(true)]
		public Object lesRowID
		{
			// Holds a string after LoadRecord under its RowID rule; InsertLesson ignores it and
			// makes its own GUID.
			get {return _lesRowID;}
			set {_lesRowID = value;}
		}
		/// <summary>lestraRowID - GUID</summary>
		private Object _lestraRowID;
		/// <summary>lestraRowID - GUID</summary>
		[Bindable(true)]
		public Object lestraRowID
		{
			// Also a string after LoadRecord; it is the key that GetLessons and LessonDeleteAll
			// filter on.
			get {return _lestraRowID;}
			set {_lestraRowID = value;}
		}
		/// <summary>_lesDescription - varchar(255)</summary>
		private string _lesDescription;
		/// <summary>_lesDescription - varchar(255)</summary>
		[Bindable(true)]
		public string lesDescription
		{
			get{return _lesDescription;}
			set{_lesDescription=value;}
		}

		/// <summary>_lesNotes - Text</summary>
		private string _lesNotes;
		/// <summary>_lesNotes - Text</summary>
		[Bindable(true)]
		public string lesNotes
		{
			// InsertLesson writes an empty string when this is null; SaveLesson passes null on.
			get{return _lesNotes;}
			set{_lesNotes=value;}
		}
		/// <summary>_lesStartTime - varchar(10)</summary>
		private string _lesStartTime;
		/// <summary>_lesStartTime - varchar(10)</summary>
		[Bindable(true)]
		public string lesStartTime
		{
			get{return _lesStartTime;}
			set{_lesStartTime=value;}
		}
		/// <summary>_lesEndTime - varchar(10)</summary>
		private string _lesEndTime;
		/// <summary>_lesEndTime - varchar(10)</summary>
		[Bindable(true)]
		public string lesEndTime
		{
			get{return _lesEndTime;}
			set{_lesEndTime=value;}
		}

		/// <summary>_lesPauseTime - varchar(10)</summary>
		private string _lesPauseTime;
		/// <summary>_lesPauseTime - varchar(10)</summary>
		[Bindable(true)]
		public string lesPauseTime
		{
			// InsertLesson stores "1" when this is null; SaveLesson passes it as is.
			get{return _lesPauseTime;}
			set{_lesPauseTime=value;}
		}

		/// <summary>_lesLessonTime - varchar(10)</summary>
		private string _lesLessonTime;
		/// <summary>_lesLessonTime - varchar(10)</summary>
		[Bindable(true)]
		public string lesLessonTime
		{
			get{return _lesLessonTime;}
			set{_lesLessonTime=value;}
		}

	} //end LessonEntity
} //end bizMusicHelper.TableEntities
