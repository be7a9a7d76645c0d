/*
 * Describes one entry of an offset group's case list: a series ID, product type, base product
 * type, shape and product configuration, plus a record ID. Clone and DeepClone each create an
 * empty case and fill it through Copy or DeepCopy. Those two assign the same six fields the same
 * way, so both give the same result. IsDuplicateOf compares the five descriptive fields and
 * ignores the ID.
 */
using System;

namespace WeltaRiaEditor
{
    public class DrawingOffsetCase : ADrawingLogicObject<DrawingOffsetCase>
    {
        public const Int32 UNSET_ID = -1;

        public DrawingOffsetCase()
        {
        }

        public override DrawingOffsetCase Clone()
        {
            DrawingOffsetCase NewDrawingOffsetCase = new DrawingOffsetCase();
            NewDrawingOffsetCase.Copy(this);

            return NewDrawingOffsetCase;
        }

        public override DrawingOffsetCase DeepClone()
        {
            DrawingOffsetCase NewDrawingOffsetCase = new DrawingOffsetCase();
            NewDrawingOffsetCase.DeepCopy(this);

            return NewDrawingOffsetCase;
        }

        public override Boolean Copy( DrawingOffsetCase SourceObject )
        {
            base.Copy(SourceObject);

            // Copies the private fields directly rather than through the properties; the setters
            // only assign, so the result is the same.
            this.iID = SourceObject.iID;
            this.iSeriesID = SourceObject.iSeriesID;
            this.oProductType = SourceObject.oProductType;
            this.oBaseProductType = SourceObject.oBaseProductType;
            this.oShape = SourceObject.oShape;
            this.oProductConfiguration = SourceObject.oProductConfiguration;

            return true;
        }

        public override Boolean DeepCopy( DrawingOffsetCase SourceObject )
        {
            base.DeepCopy(SourceObject);

            this.iID = SourceObject.iID;
            this.iSeriesID = SourceObject.iSeriesID;
            this.oProductType = SourceObject.oProductType;
            this.oBaseProductType = SourceObject.oBaseProductType;
            this.oShape = SourceObject.oShape;
            this.oProductConfiguration = SourceObject.oProductConfiguration;

            return true;
        }

        private Int32 iSeriesID;
        private ProductTypes oProductType;
        private ProductTypes oBaseProductType;
        private WindowTypes oShape;
        private ProductConfigurations oProductConfiguration;
        /// <summary>
        /// Starts at UNSET_ID (-1), while the other fields start at their type defaults, so a new
        /// case has series ID 0.
        /// </summary>
        private Int32 iID = UNSET_ID;

        #region Properties
        public Int32 ID
        {
            set
            {
                if ( this.iID != value )
                {
                    this.iID = value;
                }
            }
            get
            {
                return this.iID;
            }
        }

        public Int32 SeriesID
        {
            set
            {
                if ( this.iSeriesID != value )
                {
                    this.iSeriesID = value;
                }
            }
            get
            {
                return this.iSeriesID;
            }
        }

        public ProductTypes ProductType
        {
            set
            {
                if ( this.oProductType != value )
                {
                    this.oProductType = value;
                }
            }
            get
            {
                return this.oProductType;
            }
        }

        public ProductTypes BaseProductType
        {
            set
            {
                if ( this.oBaseProductType != value )
                {
                    this.oBaseProductType = value;
                }
            }
            get
            {
                return this.oBaseProductType;
            }
        }

        public WindowTypes Shape
        {
            set
            {
                if ( this.oShape != value )
                {
                    this.oShape = value;
                }
            }
            get
            {
                return this.oShape;
            }
        }

        public ProductConfigurations ProductConfiguration
        {
            set
            {
                if ( this.oProductConfiguration != value )
                {
                    this.oProductConfiguration = value;
                }
            }
            get
            {
                return this.oProductConfiguration;
            }
        }


        #endregion

        /// <summary>
        /// Returns a boolean representing if this Offset Case is a duplicate
        /// of the passed in DrawingOffsetCase.
        /// </summary>
        public Boolean IsDuplicateOf( DrawingOffsetCase doc )
        {
            // Two cases with IDs 5 and 7 but the same shape, series, product type, base product
            // type and configuration count as duplicates. The fields are read from doc directly,
            // so doc must be non-null, and each == uses whatever equality its type defines.
            return (this.oShape == doc.oShape) && 
                   (this.iSeriesID == doc.iSeriesID) &&
                   (this.oProductType == doc.oProductType) &&
                   (this.oBaseProductType == doc.oBaseProductType) &&
                   (this.oProductConfiguration == doc.oProductConfiguration);
        }
    }
}
