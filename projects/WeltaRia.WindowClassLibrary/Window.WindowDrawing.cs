namespace WeltaRia
{
    public partial class Window
    {
        /// <summary>The unit is drawn by PK library 220's window drawing, as WRAP1 hands its wrapping to it.</summary>
        public override void DrawMe()
        {
            if (LibraryObject != null)
                LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "WindowDrawMe", this);
        }
    }
}
