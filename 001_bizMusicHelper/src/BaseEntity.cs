/*
 * Fills the writable public properties of a derived entity from a DataRow by matching each
 * property name to a column name, and converts text to and from ASCII Base64. LoadRecord picks a
 * conversion for each property and catches any failure so the loop goes on; ErrorMessage is
 * cleared at the start and keeps only the last failure's text.
 */
using System;
using System.Data;
using System.Reflection;
using System.Text;
using System.ComponentModel;

namespace bizMusicHelper
{
	public class BaseEntity : Component 
	{
		public string ErrorMessage;
		public void LoadRecord(DataRow tableRow)
		{
			ErrorMessage=null;
			String propName = "";
			PropertyInfo property;
			Boolean boolFlag;
			PropertyInfo[] properties = this.GetType().GetProperties();
			for(int i=0; i < properties.Length; i++)
			{
				property = properties[i];
				try
				{
					if(property.CanWrite)
					{
						propName = property.Name;
						// Matches Nullable<Guid>, whose full name holds System.Guid and Nullable
						// past index 0; empty column text, which DBNull gives, sets null.
						if(property.PropertyType.FullName.IndexOf("System.Guid") > 0
							&& property.PropertyType.FullName.IndexOf("Nullable") > 0)
						{
							if(tableRow[property.Name].ToString()=="")
							{
								property.SetValue(this, null, null);
							}else{
								property.SetValue(this, tableRow[property.Name], null);
							}
						}else if(property.PropertyType.FullName != "System.Guid"
							&& (property.Name.IndexOf("RowID") > 0
							|| tableRow[property.Name].GetType().ToString()=="System.Guid"))
						{
							property.SetValue(this, tableRow[property.Name].ToString(), null);
						}else if(tableRow[property.Name]!=DBNull.Value)
						{
							// property.ToString() begins with the type name, so this catches
							// Boolean properties; a Boolean column's type name lowercases to
							// boolean, so it too is parsed from its text, and unparsable text
							// leaves the property unchanged.
							if(property.ToString().IndexOf("Boolean")==0)
							{
								if(tableRow[property.Name].GetType().Name.ToLower()!="bool")
								{
									if(bool.TryParse(tableRow[property.Name].ToString(), out boolFlag))
									{
										property.SetValue(this, boolFlag, null);
									}

								}
								
							}else{
								// A type mismatch throws into the catch and the property keeps its
								// value; DBNull values never reach here, so they also leave it
								// unchanged.
								property.SetValue(this, tableRow[property.Name], null);
							}
						}
					}
				}
				catch(Exception ex)
				{
					// A column missing from the row also lands here, named by propName.
					ErrorMessage = "Property Name: " + propName + " - " + ex.Message;
				}   
			}

		}
		/// <summary>
		/// Throws FormatException on invalid Base64; bytes above 127 decode as '?'.
		/// </summary>
		public string DecodeFromBase64(string value)
		{
			byte[] arr = Convert.FromBase64String(value);
			string result=Encoding.ASCII.GetString(arr);
			return result;
		}
		/// <summary>
		/// Non-ASCII characters encode as '?'; for example "Hi" becomes SGk=.
		/// </summary>
		public string EncodeToBase64(string value)
		{
			byte[] arr = Encoding.ASCII.GetBytes(value);
			string result=Convert.ToBase64String(arr);
			return result;
		}
	}
	//end BaseEntity
}
