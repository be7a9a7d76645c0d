namespace WeltaRia.Data
{
    /// <summary>A series family of a brand: its ID, name and the window sets it holds.</summary>
    public class Template
    {

        public int ID { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public string ImagePath { get; set; }
    }
}
