using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>Asks the user for a folder (or a file's folder): the chosen path is ReturnPath after OK.</summary>
    public class SelectDirectoryDialog
    {
        public string Title { get; set; } = string.Empty;

        public string ReturnPath { get; set; } = string.Empty;

        /// <summary>Shows the folder browser, with the option of a new folder.</summary>
        public DialogResult ShowDialogForEverything()
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog { Description = Title, SelectedPath = ReturnPath, ShowNewFolderButton = true })
            {
                DialogResult result = dialog.ShowDialog();
                if (result == DialogResult.OK)
                    ReturnPath = dialog.SelectedPath;
                return result;
            }
        }
    }
}
