namespace WeltaRia
{
    /// <summary>The groups a transformation (series change) goes from and to, handed to the PK library before it runs.</summary>
    public class TransformationParameters
    {
        public AWindowGroup SourceWindowGroup { get; set; }
        public AWindowGroup TargetWindowGroup { get; set; }
    }

    /// <summary>The window set a nomenclature search runs for, handed to the PK library for its search settings.</summary>
    public class GetNomenclatureSearchSettingsParams
    {
        public GetNomenclatureSearchSettingsParams(AWindowset windowset)
        {
            Windowset = windowset;
        }

        public AWindowset Windowset { get; private set; }
    }
}
