namespace WeltaRiaEditor.ManufacturerBrands
{
    /// <summary>A manufacturer brand, as IEditorDataAccess loads, edits and deletes it.</summary>
    public class ManufacturerBrand
    {
    }
}
