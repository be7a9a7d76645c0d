namespace WeltaRia.DoorModels
{
    /// <summary>A door model and its presets.</summary>
    public class DoorModel
    {

        public DoorModelPresetList Presets { get; set; }

        public int ID { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }
    }
}
