/*
 * Window where the user types a note; submitting just closes it, and the caller then reads the
 * typed text through sNote.
 */
using System.Net.Http.Headers;
using System.Net.Http;
using System.Windows;
using System.Windows.Controls;
using Newtonsoft.Json;

namespace EvtaNia
{
    /// <summary>
    /// Interaction logic for dlgNewNote.xaml
    /// </summary>
    public partial class dlgNewNote : Window
    {
        public dlgNewNote()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Reads the text box at call time, so it returns whatever the box holds at that moment.
        /// </summary>
        public string sNote()
        {
            return txtNewNote.Text;
        }

        private void btnSubmit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
