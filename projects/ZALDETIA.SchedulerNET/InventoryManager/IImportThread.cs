using System.Windows.Forms;

namespace ZALDETIA.InventoryManager
{
    /// <summary>The progress window of an import running on its own thread.</summary>
    public interface IImportThread
    {
        string Status { get; set; }
        bool ImportSuccess { get; set; }
        Button OKButton { get; }
        void SetupProgressBar(int minimum, int maximum, int step);
        void UpdateProgressBar();
        void FinishProgressBar();
        void CloseForm(bool success);
    }
}
