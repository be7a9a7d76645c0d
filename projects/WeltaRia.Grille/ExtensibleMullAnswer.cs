namespace WeltaRia
{
    /// <summary>An answer of an extensible mull question.</summary>
    public class ExtensibleMullAnswer : Answer
    {





        public int IntID { get; set; }








        public ExtensibleMullAnswer Clone()
        {
            return (ExtensibleMullAnswer)MemberwiseClone();
        }
    }
}
