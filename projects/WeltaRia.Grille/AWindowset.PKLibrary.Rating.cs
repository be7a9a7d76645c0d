namespace WeltaRia
{
    public partial class AWindowset
    {
        // Which of the window set's mulls its drawing hides, as WeltaRia.PKLibrary.Derived's grille rating script sets them.
        public bool HideVerticalFactoryMull { get; set; }
        public bool HideHorizontalFactoryMull { get; set; }
        public bool HideVerticalFieldMull { get; set; }
        public bool HideHorizontalFieldMull { get; set; }
        public virtual bool HideAlignedWithMull { get; set; }
    }
}
