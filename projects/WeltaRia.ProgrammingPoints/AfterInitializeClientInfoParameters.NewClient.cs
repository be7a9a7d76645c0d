using System.Windows.Forms;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Written from its caller: what ZALDETIA.AdministrativeUI's client form hands the hook raised once it is set up, itself.</summary>
    public class AfterInitializeClientInfoParameters
    {
        public Form ClientInfo { get; set; }
    }
}
