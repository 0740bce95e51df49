/*
 * Holds one Track row, filled by LoadRecord in TrackGetOne.
 */
using System.Data.OleDb;
using System.ComponentModel;

namespace bizMusicHelper.TableEntities
{
	public class TrackEntity : bizMusicHelper.BaseEntity
	{		
		/// <summary>traRowID - GUID</summary>
		private object _traRowID;
		/// <summary>traRowID - GUID</summary>
		[Bindable(true)]
		public object traRowID
		{
			// Both RowID properties hold strings after LoadRecord, since each name contains RowID
			// after index 0.
			get {return _traRowID;}
			set {_traRowID = value;}
		}

		/// <summary>tratmsRowID</summary>
		private object _tratmsRowID;
		/// <summary>tratmsRowID</summary>
		[Bindable(true)]
		public object tratmsRowID
		{
			get {return _tratmsRowID;}
			set {_tratmsRowID = value;}
		}

		private string _traDuration;
		/// <summary>_traDuration</summary>
		[Bindable(true)]
		public string traDuration
		{
			// Loaded untrimmed, unlike GetTrackDuration, which trims trailing whitespace.
			get{return _traDuration;}
			set{_traDuration=value;}
		}
		private int _traNumber;
		/// <summary>_traNumber</summary>
		[Bindable(true)]
		public int traNumber
		{
			// A DBNull column leaves 0.
			get{return _traNumber;}
			set{_traNumber=value;}
		}

		private string _traDescription;
		/// <summary>_traDescription</summary>
		[Bindable(true)]
		public string traDescription
		{
			get{return _traDescription;}
			set{_traDescription=value;}
		}
	} //end TrackEntity
} //end bizMusicHelper.TableEntities
