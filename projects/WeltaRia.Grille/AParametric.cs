namespace WeltaRia
{
    /// <summary>A parametric shape a PK object draws.</summary>
    public class AParametric : AVSAObject
    {

        public string Moniker { get; set; }

        public string Class { get; set; }

        public virtual AParametric Clone()
        {
            return (AParametric)MemberwiseClone();
        }

        /// <summary>A copy of the parametric for another PK library.</summary>
        public virtual AParametric Clone(AVSALibrary libraryObject)
        {
            AParametric copy = (AParametric)MemberwiseClone();
            copy.LibraryObject = libraryObject;
            return copy;
        }
    }
}
