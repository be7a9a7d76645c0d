using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised when the client starts, before its main window is shown.</summary>
    public class BeforeLaunchBraberenInfo : BaseProgrammingPointParams
    {
        public BeforeLaunchBraberenInfo(clsApplicationObject appObject) : base(appObject)
        {
        }
    }
}
