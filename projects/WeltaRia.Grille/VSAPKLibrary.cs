namespace WeltaRia
{
    /// <summary>The generic PK class library, made when the PK has none.</summary>
    public partial class VSAPKLibrary : AVSAPKLibrary
    {
    }
}
