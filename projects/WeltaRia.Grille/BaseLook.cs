namespace WeltaRia
{
    /// <summary>A base look built when the PK library constructs none.</summary>
    public class BaseLook : ABaseLook
    {
        public BaseLook(ConstructBaseLookParameters parameters)
        {
            Parameters = parameters;
        }

        public ConstructBaseLookParameters Parameters { get; }
    }
}
