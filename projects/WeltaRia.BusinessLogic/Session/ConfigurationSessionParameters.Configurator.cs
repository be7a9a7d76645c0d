namespace WeltaRia.BusinessLogic
{
    public partial class ConfigurationSessionParameters
    {
        /// <summary>What the session adds to its return code (the configurator hands it on).</summary>
        public string ReturnCodeSupplement { get; set; }
    }
}
