/*
 * Holds the general facts about an error and moves them to and from XML and into data views for
 * printing. WriteSerialization emits a GeneralErrorInformation element with one child per field,
 * and GetSerialization wraps that element into a standalone string. LoadSerialization reads the
 * same child names back. The date travels as text in a fixed pattern, so it round-trips only to
 * whole seconds.
 */
using System;
using System.Xml;
using System.Globalization;
using System.Text;
using TormeVex;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// This class represents general information related to an error.
	/// </summary>
	internal class GeneralErrorInformation
	{
		private string m_sApplication;
		private string m_sVersion;
		// Region
		private string m_sRegion;
		private DateTime m_dtDate;
		private string m_sDateFormat;
		private string m_sTimeZone;
		/// <summary>
		/// Free text from the user; the report adds its table only when this is non-null and not
		/// blank.
		/// </summary>
		private string m_sUserEnteredDescription;

		#region Properties
		public string Application
		{
			get{return m_sApplication;}
			set{m_sApplication = value;}
		}

		public string Version
		{
			get{return m_sVersion;}
			set{m_sVersion = value;}
		}

		public string Region
		{
			get{return m_sRegion;}
			set{m_sRegion = value;}
		}

		public System.DateTime Date
		{
			get{return m_dtDate;}
			set{m_dtDate = value;}
		}

		public string DateFormat
		{
			get{return m_sDateFormat;}
			set{m_sDateFormat = value;}
		}

		public string TimeZone
		{
			get{return m_sTimeZone;}
			set{m_sTimeZone = value;}
		}

		public string UserEnteredDescription
		{
			get{return m_sUserEnteredDescription;}
			set{m_sUserEnteredDescription = value;}
		}
		#endregion

        /// <summary>
        /// Expects a root whose direct children are named Application, Date, DateFormat, Region,
        /// TimeZone, UserEnteredDescription and Version. A missing child makes SelectSingleNode
        /// return null and the InnerText read throw, after the earlier properties are already set.
        /// </summary>
        public void LoadSerialization(string sXML)
		{
			// Use the culture given by a CultureInfo attribute, if there is one.
			IFormatProvider CultureInfo = System.Globalization.CultureInfo.InvariantCulture;
			XmlDocument tempXmlDocument = new XmlDocument();
			tempXmlDocument.LoadXml(sXML);
			// Only the root's first child is checked for a CultureInfo attribute. If there is no
			// such child, it is not an element, or the culture name is unknown, the catch keeps
			// the invariant culture; if several attributes match, the last one wins.
			XmlNode myNode = tempXmlDocument.DocumentElement.FirstChild;
			try
			{
				for(int i = 0; i < myNode.Attributes.Count; i++)
				{
					if(myNode.Attributes[i].Name == "CultureInfo")
					{
						CultureInfo = new System.Globalization.CultureInfo(myNode.Attributes[i].Value, true);
					}
				}
			}
			catch
			{
			}
			// The same text is parsed again, and each field is read by element name directly under
			// the root.
			XmlDocument myXmlDocument = new XmlDocument();
			myXmlDocument.LoadXml(sXML);
			Application = myXmlDocument.DocumentElement.SelectSingleNode("Application").InnerText;
			// The chosen culture supplies the time separator that ':' stands for in the pattern;
			// text that does not match the pattern exactly makes ParseExact throw.
			Date = DateTime.ParseExact(myXmlDocument.DocumentElement.SelectSingleNode("Date").InnerText,"yyyy-MM-dd HH:mm:ss", CultureInfo);
			DateFormat = myXmlDocument.DocumentElement.SelectSingleNode("DateFormat").InnerText;
			Region = myXmlDocument.DocumentElement.SelectSingleNode("Region").InnerText;
			TimeZone = myXmlDocument.DocumentElement.SelectSingleNode("TimeZone").InnerText;
			UserEnteredDescription = myXmlDocument.DocumentElement.SelectSingleNode("UserEnteredDescription").InnerText;
			Version = myXmlDocument.DocumentElement.SelectSingleNode("Version").InnerText;
		}

        public string GetSerialization()
		{
			StringBuilder myStringBuilder = new StringBuilder();
			// Flush and Close run before ToString so that all buffered output reaches the builder.
			XmlWriter myXmlTextWriter = XmlWriter.Create(myStringBuilder, XmlSettingHelper.GetSettings());
			WriteSerialization(myXmlTextWriter);
			myXmlTextWriter.Flush();
			myXmlTextWriter.Close();
			return myStringBuilder.ToString();
		}

		/// <summary>
		/// Writes into a writer the caller owns, so the element can nest inside a larger document;
		/// the writer is neither flushed nor closed here.
		/// </summary>
		internal void WriteSerialization(XmlWriter myXmlTextWriter)
		{
			myXmlTextWriter.WriteStartElement ("GeneralErrorInformation");
			// Writing uses the invariant culture, which is also what LoadSerialization keeps when
			// it finds no CultureInfo attribute.
			IFormatProvider CultureInfo = System.Globalization.CultureInfo.InvariantCulture;
			myXmlTextWriter.WriteStartElement("Application", null);
			myXmlTextWriter.WriteString(Application);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Date", null);
			myXmlTextWriter.WriteString(Date.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo));
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("DateFormat", null);
			myXmlTextWriter.WriteString(DateFormat);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Region", null);
			myXmlTextWriter.WriteString(Region);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("TimeZone", null);
			myXmlTextWriter.WriteString(TimeZone);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("UserEnteredDescription", null);
			myXmlTextWriter.WriteString(UserEnteredDescription);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Version", null);
			myXmlTextWriter.WriteString(Version);
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// This method creates a new instance of the DataView class with 
		/// all the essential General Error Information data.
		/// </summary>
		/// <returns>DataView object</returns>
		public System.Data.DataView GetDataViewGeneralError()
		{
			//Create table
			System.Data.DataTable dt = new System.Data.DataTable("GeneralInfo");

			//Create columns for DataTable
			dt.Columns.Add(new System.Data.DataColumn("Application",typeof(string)));
			// Typed as DateTime, so the cell holds the date value itself rather than text.
			dt.Columns.Add(new System.Data.DataColumn("Date",typeof(System.DateTime)));
			dt.Columns.Add(new System.Data.DataColumn("DateFormat",typeof(string)));
			dt.Columns.Add(new System.Data.DataColumn("Region",typeof(string)));
			dt.Columns.Add(new System.Data.DataColumn("TimeZone",typeof(string)));
			dt.Columns.Add(new System.Data.DataColumn("DotNetVersion",typeof(string)));

			//Populate table with values
			dt.Rows.Add(new object[] {Application,Date,DateFormat,Region,TimeZone,Version});

			// Each call builds a fresh one-row table, so edits made through the view do not reach
			// this object.
			return dt.DefaultView;
		}

		/// <summary>
		/// This method creates a new instance of the DataView class with 
		/// all the user entered desccription data.
		/// </summary>
		/// <returns>DataView object</returns>
		public System.Data.DataView GetDataViewUserData()
		{
			//Create table
			System.Data.DataTable dt = new System.Data.DataTable("GeneralInfoUser");

			//Create columns for DataTable
			dt.Columns.Add(new System.Data.DataColumn("UserDesc",typeof(string)));

			//Populate table with values
			dt.Rows.Add(new object[] {UserEnteredDescription});

			// Built whether or not the description is blank; the caller decides whether to print
			// it.
			return dt.DefaultView;
		}
	}
}
