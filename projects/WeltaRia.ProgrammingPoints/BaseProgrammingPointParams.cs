using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// The base of every programming point's parameters: the application object that the host
    /// hands to the hook.
    /// </summary>
    public class BaseProgrammingPointParams
    {
        public BaseProgrammingPointParams(clsApplicationObject appObject)
        {
            AppObject = appObject;
        }

        public clsApplicationObject AppObject { get; set; }
    }
}
