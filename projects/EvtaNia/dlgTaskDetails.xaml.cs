/*
 * A window for one task, identified by list name and task ID, with a note button that collects
 * text through a modal dialog.
 */
using System;
using System.Net.Mail;
using System.Net.Security;
using System.Windows;
using System.Windows.Controls;

namespace EvtaNia
{
    /// <summary>
    /// Interaction logic for dlgTaskDetails.xaml
    /// </summary>
    public partial class dlgTaskDetails : Window
    {
        
        private string sTaskID;
        private string sNotesFieldName = "CS_x0020_Tasks_x0020_Notes";
        private string sListName;
        private string sUserName;



        public dlgTaskDetails(string ListName, string TaskID, string UserName)
        {
            InitializeComponent();

            sTaskID = TaskID;
            sListName = ListName;
            sUserName = UserName;


            // Runs after InitializeComponent so the XAML controls exist when the task is loaded.
            LoadTask();
        }

        
        private void LoadTask()
        {
            


        }

        private void btnAddNote_Click(object sender, RoutedEventArgs e)
        {
            dlgNewNote frm = new dlgNewNote();
            frm.Owner = this;
            frm.Background = this.Background;
            frm.ShowDialog();
            // ShowDialog returns only when the note dialog closes; whitespace-only text is
            // ignored, but non-blank text is passed on untrimmed.
            if (frm.sNote().Trim() != "")
            {
                AddNewNoteToTask(frm.sNote());
            }

        }

        private void AddNewNoteToTask(string Note)
        {
            
        }

    }
}
