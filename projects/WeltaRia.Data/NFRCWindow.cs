using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>A unit as the NFRC lookup sees it.</summary>
    public class NFRCWindow
    {

        public int SeriesID { get; set; }

        public int ProductTypeID { get; set; }

        public int ShapeID { get; set; }

        public int BaseProductTypeID { get; set; }

        public int ProductConfigurationID { get; set; }

        /// <summary>The unit's series, product type, shape, base product type and configuration.</summary>
        public NFRCWindow(AWindow window)
        {
            SeriesID = window.SeriesID;
            ProductTypeID = window.ProductTypeID;
            ShapeID = window.ShapeID;
            BaseProductTypeID = window.BaseProductTypeID;
            ProductConfigurationID = window.ProductConfigurationID;
        }

        /// <summary>The key the unit's NFRC values are kept under.</summary>
        public override string ToString()
        {
            return string.Join("_", SeriesID, ProductTypeID, ShapeID, BaseProductTypeID, ProductConfigurationID);
        }

        /// <summary>Units of one key share their cached NFRC groups and values.</summary>
        public override bool Equals(object obj)
        {
            return obj is NFRCWindow && obj.ToString() == ToString();
        }

        public override int GetHashCode()
        {
            return ToString().GetHashCode();
        }
    }
}
