namespace WeltaRia
{
    /// <summary>
    /// What a drawing section shows on the line item: the unit's drawing, its drawing pages, an image or a photo.
    /// </summary>
    public enum DrawingSectionType
    {
        Drawing,
        DrawingPages,
        Image,
        Photo
    }
}
