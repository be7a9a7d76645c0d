/*
 * Describes one kind of offset: an ID, display name, backend name, sub-label and category. Clone
 * and DeepClone create a blank instance and fill it with Copy or DeepCopy. Those two assign the
 * same five fields the same way, so a clone and a deep clone have equal content.
 * ADrawingOffset.DeepCopy relies on DeepClone to give each copied offset its own type object.
 */
using System;
using System.ComponentModel;

namespace WeltaRiaEditor
{
    public class DrawingOffsetType : ADrawingLogicObject<DrawingOffsetType>
    {
        public DrawingOffsetType()
        {

        }

        public override Boolean Copy( DrawingOffsetType SourceObject )
        {
            base.Copy(SourceObject);

            // Sharing the string references between source and copy has the same effect as copying
            // them, because strings are immutable.
            this.iID = SourceObject.iID;
            this.sDisplayName = SourceObject.sDisplayName;
            this.sBackendName = SourceObject.sBackendName;
            this.sSubLabelName = SourceObject.sSubLabelName;
            this.oCatagory = SourceObject.oCatagory;

            return true;
        }

        public override Boolean DeepCopy( DrawingOffsetType SourceObject )
        {
            base.DeepCopy(SourceObject);

            this.iID = SourceObject.iID;
            this.sDisplayName = SourceObject.sDisplayName;
            this.sBackendName = SourceObject.sBackendName;
            this.sSubLabelName = SourceObject.sSubLabelName;
            this.oCatagory = SourceObject.oCatagory;

            return true;
        }

        public override DrawingOffsetType Clone()
        {
            DrawingOffsetType NewDrawingOffsetType = new DrawingOffsetType();
            NewDrawingOffsetType.Copy(this);

            return NewDrawingOffsetType;
        }

        public override DrawingOffsetType DeepClone()
        {
            DrawingOffsetType NewDrawingOffsetType = new DrawingOffsetType();
            NewDrawingOffsetType.DeepCopy(this);

            return NewDrawingOffsetType;
        }

        /// <summary>
        /// These fields have no access modifier, so they are private; the strings start empty
        /// rather than null, and the ID starts at -1.
        /// </summary>
        DrawingOffsetTypeCatagories oCatagory;
        Int32 iID = -1;
        String sDisplayName = "";
        String sBackendName = "";
        String sSubLabelName = "";

        #region Properties
        /// <summary>
        /// Setters assign only when the value differs and raise no change event, so anything bound
        /// to these properties is not told of edits.
        /// </summary>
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

        public String DisplayName
        {
            set
            {
                if ( this.sDisplayName != value )
                {
                    this.sDisplayName = value;
                }
            }
            get
            {
                return this.sDisplayName;
            }
        }

        public String BackendName
        {
            set
            {
                if ( this.sBackendName != value )
                {
                    this.sBackendName = value;
                }
            }
            get
            {
                return this.sBackendName;
            }
        }

        /// <summary>
        /// DrawingOffsetGroupType.GetCatagorizedDrawingOffsetTypes buckets types by this value.
        /// </summary>
        public DrawingOffsetTypeCatagories Catagory
        {
            set
            {
                if ( this.oCatagory != value )
                {
                    this.oCatagory = value;
                }
            }
            get
            {
                return this.oCatagory;
            }
        }

        public String SubLabelName
        {
            set
            {
                if ( this.sSubLabelName != value )
                {
                    this.sSubLabelName = value;
                }
            }
            get
            {
                return this.sSubLabelName;
            }
        }
        #endregion
    }
}
