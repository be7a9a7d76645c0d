namespace WeltaRia.Data
{
    /// <summary>A machine of a work center.</summary>
    public class Machine
    {

        public int GroupID { get; set; }

        public int MachineID { get; set; }

        public string GroupName { get; set; }

        public string MachineName { get; set; }
    }
}
