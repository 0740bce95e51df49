/*
 * Holds one registration row of name, serial number, email and password fields; LoadRecord fills
 * it by matching property names to column names.
 */
using System;
using System.Data.OleDb;

namespace bizMusicHelper.TableEntities
{
	public class RegistrationEntity : bizMusicHelper.BaseEntity
	{
		
		
		/// <summary>regRowID - GUID</summary>
		private object _regRowID;
		/// <summary>regRowID - GUID</summary>
		public object regRowID
		{
			// Holds a string after LoadRecord, since the name contains RowID after index 0.
			get {return _regRowID;}
			set {_regRowID = value;}
		}

		/// <summary>_regDateEntered - date</summary>
		private DateTime _regDateEntered;
		/// <summary>_regDateEntered - date</summary>
		public DateTime regDateEntered
		{
			// A DBNull column leaves DateTime.MinValue, the default.
			get{return _regDateEntered;}
			set{_regDateEntered=value;}
		}

		/// <summary>_regFirstName - varchar(100)</summary>
		private string _regFirstName;
		/// <summary>_regFirstName - varchar(100)</summary>
		public string regFirstName
		{
			get{return _regFirstName;}
			set{_regFirstName=value;}
		}
		/// <summary>_regLastName - varchar(100)</summary>
		private string _regLastName;
		/// <summary>_regLastName - varchar(100)</summary>
		public string regLastName
		{
			get{return _regLastName;}
			set{_regLastName=value;}
		}
		/// <summary>_regSerialNumber - varchar(100)</summary>
		private string _regSerialNumber;
		/// <summary>_regSerialNumber - varchar(100)</summary>
		public string regSerialNumber
		{
			get{return _regSerialNumber;}
			set{_regSerialNumber=value;}
		}
		/// <summary>_regEmail - char(100)</summary>
		private string _regEmail;
		/// <summary>_regEmail - char(100)</summary>
		public string regEmail
		{
			// LoadRecord copies the value untrimmed, so padding from a fixed-width column stays.
			get{return _regEmail;}
			set{_regEmail=value;}
		}
		/// <summary>_regPassword - char(10)</summary>
		private string _regPassword;
		/// <summary>_regPassword - char(10)</summary>
		public string regPassword
		{
			get{return _regPassword;}
			set{_regPassword=value;}
		}
	} //end RegistrationEntity
} //end bizMusicHelper.TableEntities
