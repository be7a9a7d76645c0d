// Stand-in for MindFusion Scheduling's calendar control (see Contact.cs).
namespace MindFusion.Scheduling.WinForms
{
    public class Calendar : System.Windows.Forms.Control
    {
    }
}
