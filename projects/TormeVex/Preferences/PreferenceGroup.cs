/*
 * Each group carries a backend name, a shown name, a brand and its headers; Headers starts as an
 * empty list.
 */
namespace WeltaRia.Data
{
    /// <summary>A group of preferences.</summary>
    public partial class PreferenceGroup
    {

        public string BackendName { get; set; }

        public string GroupName { get; set; }

        public int BrandID { get; set; }



        public WeltaRia.clsPrefHeaderList Headers { get; set; } = new WeltaRia.clsPrefHeaderList();
    }
}
