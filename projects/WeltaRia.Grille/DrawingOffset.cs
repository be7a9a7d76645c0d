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
        /// The offset type ID and backend name can only be set here. The other keys start
        /// unspecified or as defaults, with series 0 and value 0, until they are assigned.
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
        /// Every SubSet method returns a new list holding the same DrawingOffset instances, not
        /// copies, so editing a result changes the source entries. Capacity is copied from the
        /// source list to avoid regrowth. An empty result is an empty list, never null.
        /// </summary>
        public DrawingOffsetList SubSet(int OffsetTypeID)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                if (oDrawOffset.OffsetTypeID == OffsetTypeID)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSet(string OffsetBackendName)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                // Backend names are matched case-insensitively and ordinally. An offset with a
                // null backend name throws here.
                if (oDrawOffset.OffsetBackendName.Equals(OffsetBackendName, StringComparison.OrdinalIgnoreCase))
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSet(int SeriesID,
            ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                // All five keys must match exactly. NotSpecified and NotSet are compared as
                // ordinary values, not as wildcards.
                if (oDrawOffset.SeriesID == SeriesID && oDrawOffset.ProductType == PType
                    && oDrawOffset.Shape == Shape && oDrawOffset.ProductConfiguration == PConf
                    && oDrawOffset.BaseProductType == BasePType)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSetBySeries(int SeriesID)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                if (oDrawOffset.SeriesID == SeriesID)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSetByProductType(ProductTypes PType, ProductTypes BasePType)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                // Both product type and base product type must match.
                if (oDrawOffset.ProductType == PType && oDrawOffset.BaseProductType == BasePType)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSetByShape(WindowTypes Shape)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                if (oDrawOffset.Shape == Shape)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        public DrawingOffsetList SubSetByConfiguration(ProductConfigurations PConf)
        {
            //Create return value
            DrawingOffsetList oRet = new DrawingOffsetList(this.Capacity);

            foreach (DrawingOffset oDrawOffset in this)
            {
                if (oDrawOffset.ProductConfiguration == PConf)
                {
                    oRet.Add(oDrawOffset);
                }
            }

            return oRet;
        }

        /// <summary>
        /// Returns the first offset in list order whose backend name matches case-insensitively, or
        /// null when none does.
        /// </summary>
        public DrawingOffset FirstMatch(string OffsetBackendName)
        {
            foreach (DrawingOffset oOp in this)
            {
                if (oOp.OffsetBackendName.Equals(OffsetBackendName, StringComparison.OrdinalIgnoreCase))
                {
                    return oOp;
                }
            }

            return null;
        }

        /// <summary>
        /// Same five-key match as the full SubSet, but returns only the first hit in list order, or
        /// null when none matches.
        /// </summary>
        public DrawingOffset FirstMatchExact(int SeriesID,
            ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
        {
            foreach (DrawingOffset oOp in this)
            {
                if (oOp.SeriesID == SeriesID && oOp.ProductType == PType && oOp.Shape == Shape
                    && oOp.ProductConfiguration == PConf && oOp.BaseProductType == BasePType)
                {
                    return oOp;
                }
            }

            return null;
        }
    }
}
