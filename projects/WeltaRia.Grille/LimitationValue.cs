/*
 * Holds one limitation value. The constructor fixes its ID, limitation ID and backend name, while
 * its value text, kind, product configuration, product types, shape and series are set afterwards.
 */
namespace WeltaRia
{
    /// <summary>A limitation value of a series, product type and shape.</summary>
    public class LimitationValue
    {
        public LimitationValue(int id, int limitationID, string backendName)
        {
            ID = id;
            LimitationID = limitationID;
            BackendName = backendName;
        }

        public int ID { get; }
        public int LimitationID { get; }
        public string BackendName { get; }
        /// <summary>
        /// Null until assigned, because the constructor leaves it unset.
        /// </summary>
        public string Value { get; set; }
        public LimitationTypes LimitationType { get; set; }

        public ProductConfigurations ProductConfiguration { get; set; }

        public ProductTypes BaseProductType { get; set; }

        public ProductTypes ProductType { get; set; }

        public WindowTypes Shape { get; set; }

        public int SeriesID { get; set; }
    }
}
