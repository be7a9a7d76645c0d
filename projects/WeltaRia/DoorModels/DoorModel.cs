namespace WeltaRia.DoorModels
{
    /// <summary>A door model and its presets.</summary>
    public class DoorModel
    {
    }
}
