/*
 * Holds drawing offset values keyed by offset type, series, shape, product type, base product type
 * and configuration, and selects from lists of them. A DrawingOffset gets its type ID and backend
 * name at construction, and these cannot change afterwards. Callers set the key fields and value
 * through the properties. DrawingOffsetList filters into new lists, either on the full key or on
 * series alone, and finds a single offset by backend name.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// Drawing offset value for a given offset type, series, shape, product type and configuration
    /// </summary>
    public class DrawingOffset
    {
        private int m_iSeriesID;
        private WindowTypes m_iShape;
        private ProductTypes m_iPType;
        private ProductTypes m_iBasePType;
        private ProductConfigurations m_iPConf;
        private float m_fValue;
        private int m_iOffsetTypeID;
        private string m_sOffsetTypeBackendName;

        /// <summary>
        /// Key fields start unset: series 0, product types NotSpecified, shape NotSet and
        /// configuration Standard, with value 0, until a caller assigns them.
        /// </summary>
        public DrawingOffset(int OffsetTypeID, string OffsetBackendName)
        {
            m_iOffsetTypeID = OffsetTypeID;
            m_sOffsetTypeBackendName = OffsetBackendName;
            this.m_iPType = ProductTypes.NotSpecified;
            this.m_iSeriesID = 0;
            this.m_iBasePType = ProductTypes.NotSpecified;
            this.m_iPConf = ProductConfigurations.Standard;
            this.m_iShape = WindowTypes.NotSet;
            this.m_fValue = 0;
        }

        public int SeriesID
        {
            get { return m_iSeriesID; }
            set { m_iSeriesID = value; }
        }
        public WindowTypes Shape
        {
            get { return m_iShape; }
            set { m_iShape = value; }
        }
        public ProductTypes ProductType
        {
            get { return m_iPType; }
            set { m_iPType = value; }
        }
        public ProductTypes BaseProductType
        {
            get { return m_iBasePType; }
            set { m_iBasePType = value; }
        }
        public ProductConfigurations ProductConfiguration
        {
            get { return m_iPConf; }
            set { m_iPConf = value; }
        }
        public int OffsetTypeID
        {
            get { return m_iOffsetTypeID; }
        }
        public string OffsetBackendName
        {
            get { return m_sOffsetTypeBackendName; }
        }
        public float Value
        {
            get
            {
                return m_fValue;
            }
            set
            {
                m_fValue = value;
            }
        }
    }

    /// <summary>
    /// List of drawing offsets with helpers to select subsets
    /// </summary>
    public class DrawingOffsetList : List<DrawingOffset>
    {
        public DrawingOffsetList()
            : base()
        {
        }

        public DrawingOffsetList(int Capacity)
            : base(Capacity)
        {
        }

        /// <summary>
        /// Copies the matches into a new list sized to this list's capacity, so the source list is
        /// left unchanged; when nothing matches the result is an empty list, not null.
        /// </summary>
        private DrawingOffsetList Where(Predicate<DrawingOffset> match)
        {
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);
            oRet.AddRange(FindAll(match));
            return oRet;
        }

        /// <summary>
        /// Keeps offsets whose five key fields all equal the arguments; NotSpecified or NotSet
        /// compare like any other value rather than matching everything.
        /// </summary>
        public DrawingOffsetList SubSet(int SeriesID,
            ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            return Where(o => IsExactMatch(o, SeriesID, PType, Shape, BasePType, PConf));
        }

        /// <summary>
        /// Matches on series ID alone, whatever the shape, product types or configuration.
        /// </summary>
        public DrawingOffsetList SubSetBySeries(int SeriesID)
        {
            return Where(o => o.SeriesID == SeriesID);
        }

        /// <summary>
        /// Returns the first offset in list order whose backend name matches ignoring case, or null
        /// when none does.
        /// </summary>
        public DrawingOffset FirstMatch(string OffsetBackendName)
        {
            return Find(o => o.OffsetBackendName.Equals(OffsetBackendName, StringComparison.OrdinalIgnoreCase));
        }

        private static bool IsExactMatch(DrawingOffset o, int SeriesID,
            ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            return o.SeriesID == SeriesID && o.ProductType == PType && o.Shape == Shape
                && o.ProductConfiguration == PConf && o.BaseProductType == BasePType;
        }
    }
}
