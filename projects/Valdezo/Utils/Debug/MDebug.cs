/*
 * Static debug logging: when active, each message goes to a modal message box, an appended log
 * file, or both, chosen by an Output value that defaults to the shared outputLevel. The
 * one-argument Log uses level Green. The showMessage flag is true only while a message box or bug
 * dialog is on screen. SendError reuses one BugReporter dialog and skips showing it when SameBug
 * returns true for the text.
 */
using System;
using System.IO;

namespace Valdezo.Utils.Debug
{
	public class MDebug
	{
		public enum Level{Red=0,Yellow,Green}
		public enum Output{MessageBox, File , All } 

		public static bool isActive=false;
		public static bool NoteMessage=false;
		internal static bool showMessage=false;
		internal static bool SendBug=false;

		public static Output outputLevel=Output.File;
		static string FileName="C:\\ValdezoDebug.log";

		static BugReporter bugDialog ;

		public static bool IsActive
		{
			get{return isActive;}
			set{isActive=value;} 
		}

		public static bool MessageActive
		{
			get{return NoteMessage;}
			set{ NoteMessage=value;}
		}

		public static void Log(string errormessage)
		{
			Log(errormessage,Level.Green);
		}
		
		public static void Log(string errormessage,Level criticality)
		{
			Log(errormessage,criticality,outputLevel);
		}

		public static void Log(string s , Level l , Output op)
		{
			if (!IsActive ) return ; 

			try
			{
				// File writes only to the file, MessageBox only shows a box, and All does both.
				if (op != Output.File)
					MessageShow(s,l);
				if (op != Output.MessageBox)
					WriteFile(s,l);
			}
			catch(Exception ex)
			{
				// Any failure while showing or writing shows the stack trace here instead of
				// reaching the caller.
				System.Windows.Forms.MessageBox.Show(ex.StackTrace);
			}
		}

		public static bool ShowMessage
		{
			get { return showMessage ; }
		}
		public static void SendError(string s,Level l)
		{
			if (!SendBug) return ;
			showMessage = true ;
			if (bugDialog == null)
				bugDialog = new BugReporter();
			string errText = "( Error Level = " +l.ToString() +") Error Message : \n " + s ;
			if (!bugDialog.SameBug(errText))
			{
				bugDialog.SetErrorText(errText ) ;
				bugDialog.ShowDialog();
			}
			showMessage = false ;
		}
		public static void MessageShow(string s ,Level l)
		{
			if (!NoteMessage) return ;

			showMessage = true ;
			System.Windows.Forms.MessageBox.Show(	l +" : "+s,"ValdezoChart-Error",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Stop);
			showMessage = false ;
		}
		
		public static void WriteFile(string s , Level l)
		{
			CreateFile();
			StreamWriter file = File.AppendText(FileName);
			// Each entry is one line of tab-separated time, level and message.
			file.Write("\t"+DateTime.Now+"\t");
			file.Write("\t"+l+"\t");
			file.Write("\t"+s);
			file.WriteLine();
			file.Close();
		}

		static void CreateFile()
		{
			if (!File.Exists(FileName))
				File.Create(FileName).Close();
		}

		public static void DeleteLog(string delfile)
		{
			File.Delete(delfile);
		}

	}
}
