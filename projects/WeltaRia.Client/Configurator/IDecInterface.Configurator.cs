using System.Windows.Forms;

namespace ZALDETIA.DEC
{
    /// <summary>The form members WindowAndDoorConfigurator calls through the dialog's interface (every editing dialog is a Form).</summary>
    public partial interface IDecInterface : System.IDisposable
    {
        DialogResult DialogResult { get; set; }
        DialogResult ShowDialog();
    }
}
