#region Namespaces

using System;
using System.Drawing;
using System.Drawing.Printing;
using ReportPrinting;

#endregion Namespaces

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// Builds the printable error report.
	/// </summary>
	internal class ReportCreator : IReportMaker
	{
		private ErrorInformation m_oErrorInformation;

		public ReportCreator ( ErrorInformation ei )
		{
			m_oErrorInformation = ei;
		}
		#region IReportMaker

		/// <summary>
		/// GeneralErrorInformation and EnvironmentErrorInformation must be set or this throws
		/// NullReferenceException. The sections appear in the order General, Errors, Assemblies,
		/// Environment, each after a page break.
		/// </summary>
		public void MakeDocument ( ReportDocument reportDocument )
		{
			//reset the styles in the TextStyle class
			TextStyle.ResetStyles();
			
			//set reduced margins on the ReportDocument
			reportDocument.DefaultPageSettings.Margins.Top = 50;
			// Margins are in hundredths of an inch: 50 is half an inch top and bottom, 75 is three
			// quarters of an inch left and right.
			reportDocument.DefaultPageSettings.Margins.Bottom = 50;
			reportDocument.DefaultPageSettings.Margins.Left = 75;
			reportDocument.DefaultPageSettings.Margins.Right = 75;

			//create a ReportBuilder object
			ReportBuilder builder = new ReportBuilder(reportDocument);
			//add page header to report
			builder.AddPageHeader("Error Information", String.Empty, "page %p");
			//start layout going vertical
			builder.StartLinearLayout( Direction.Vertical );

			//add heading
			builder.AddText("General", TextStyle.Heading1);
			//add main table with header to report
			builder.AddTable(m_oErrorInformation.GeneralErrorInformation.GetDataViewGeneralError(), true);

			//add columns to table
			builder.AddColumn("Application", "Application", 1.5f, false, true);
			// Each AddColumn applies to the most recent AddTable. Its first argument must equal a
			// DataColumn name in that view; "DotNetVersion" carries the application version.
			builder.AddColumn("DotNetVersion", "Application Ver.", 1.5f, false, true);
			builder.AddColumn("Date", "Date", 1.5f, false, true);
			builder.AddColumn("DateFormat", "Date Frmt", 1.5f, false, true);
			builder.AddColumn("Region", "Reg.", 1.5f, false, true);
			builder.AddColumn("TimeZone", "Time Zone", 1.5f, false, true);

			// The description table is added only when the text is not blank.
			if(m_oErrorInformation.GeneralErrorInformation.UserEnteredDescription != null &&
				m_oErrorInformation.GeneralErrorInformation.UserEnteredDescription.Trim().Length > 0)
			{
				//add main table with header to report
				builder.AddTable(m_oErrorInformation.GeneralErrorInformation.GetDataViewUserData(), true);
				//add columns to table
				builder.AddColumn("UserDesc", "User Desc", 6.0f, false, false);
			}

			// Add page break
			builder.AddPageBreak();

			// Add heading
			builder.AddText("Errors", TextStyle.Heading1);

			// Add columns
			foreach(ExceptionErrorInformation eei in m_oErrorInformation.ExceptionErrorInformations)
			{
				// Three tables per exception, printed in collection order.
				builder.AddTable(eei.GetDataViewBasic(), true);
				builder.AddColumn("Level", "Level", 2.0f, false, false);
				builder.AddColumn("Type", "Type", 2.0f, false, false);
				builder.AddColumn("Source", "Source", 2.0f, false, false);
				builder.AddTable(eei.GetDataViewMessage(), true);
				builder.AddColumn("Message", "Message", 6.0f, false, false);
				builder.AddTable(eei.GetDataViewStackTrace(), true);
				builder.AddColumn("StackTrace", "Stack Trace", 6.0f, false, false);
			}

			// Add page break
			builder.AddPageBreak();

			// Add heading
			builder.AddText("Assemblies", TextStyle.Heading1);
			builder.AddTable(m_oErrorInformation.AssemblyErrorInformations.GetDataView(), true);
			builder.AddColumn("Name", "Name", 3.0f, false, false);
			builder.AddColumn("Version", "Version", 1.5f, false, false);
			builder.AddColumn("Culture", "Culture", 1.5f, false, false);

			// Add page break
			builder.AddPageBreak();

			// Add heading
			builder.AddText("Environment", TextStyle.Heading1);
			// The column names must match those in EnvironmentErrorInformation.GetDataView.
			builder.AddTable(m_oErrorInformation.EnvironmentErrorInformation.GetDataView(),true);
			builder.AddColumn("UserName", "User Name", 2.0f, false, false);
			builder.AddColumn("MachineName", "Machine Name", 2.0f, false, false);
			builder.AddColumn("OperatingSystem", "OS", 1.5f, false, true);
			builder.AddColumn("OperatingSystemVersion", "OS Ver.", 1.5f, false, true);

			// Add heading
			builder.AddText("Environment Variables", TextStyle.Heading1);
			builder.AddTable(m_oErrorInformation.EnvironmentErrorInformation.EnvironmentVarLists.GetDataView(),true);
			builder.AddColumn("Name", "Name", 3.0f, false, false);
			builder.AddColumn("Value", "Value", 3.0f, false, false);

			// Closes the layout opened by StartLinearLayout.
			builder.FinishLinearLayout();
		}
		#endregion IReportMaker
	}
}
