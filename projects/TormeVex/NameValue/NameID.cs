namespace TormeVex.NameValue
{
    /// <summary>A name with its integer ID.</summary>
    public class NameID
    {

        public int ID { get; set; }

        public string Name { get; set; }
    }
}
