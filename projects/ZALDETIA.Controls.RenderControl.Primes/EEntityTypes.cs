namespace ZALDETIA.Controls.RenderControl.DrawDXF.Autocad
{
    /// <summary>DXF entity types, by the names a writer puts in the file (the ones its callers write).</summary>
    public enum EEntityTypes
    {
        DIMENSION,
    }
}
