using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised once the client has started and its main window is built.</summary>
    public class AfterLaunchBraberenInfo : BaseProgrammingPointParams
    {
        public AfterLaunchBraberenInfo(clsApplicationObject appObject) : base(appObject)
        {
        }
    }
}
