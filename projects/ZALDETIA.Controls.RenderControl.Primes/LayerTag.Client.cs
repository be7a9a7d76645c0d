namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>A drawing layer by name and whether it is shown, as a DXF export filters its layers.</summary>
    public class LayerTag
    {
        public string sDisplayName;
        public string sName;
        public bool fVisible;

        public LayerTag(string name, bool visible) : this(name, name, visible)
        {
        }

        public LayerTag(string displayName, string name, bool visible)
        {
            sDisplayName = displayName;
            sName = name;
            fVisible = visible;
        }
    }
}
