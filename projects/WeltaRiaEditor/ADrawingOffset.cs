/*
 * Holds one offset: an ID, its offset type and a float value. The abstract class does the field
 * copying, and DrawingOffset supplies Clone and DeepClone by creating an empty instance and
 * calling Copy or DeepCopy on it with itself as the source. Copy shares the source's offset type
 * object, while DeepCopy gives the new offset its own clone of that type.
 */
using System;

namespace WeltaRiaEditor
{
    public abstract class ADrawingOffset : ADrawingLogicObject<ADrawingOffset>
    {
        public const Int32 UNSET_ID = -1;

        public ADrawingOffset()
        {

        }

        public override Boolean Copy( ADrawingOffset SourceObject )
        {
            base.Copy(SourceObject);

            this.iID = SourceObject.ID;
            this.oOffsetType = SourceObject.oOffsetType;
            this.fValue = SourceObject.fValue;

            return true;
        }

        public override Boolean DeepCopy( ADrawingOffset SourceObject )
        {
            base.DeepCopy(SourceObject);

            this.iID = SourceObject.ID;
            // Calls DeepClone on the source's offset type, so the source must have a non-null
            // OffsetType or this throws a NullReferenceException; Copy has no such requirement.
            this.oOffsetType = SourceObject.oOffsetType.DeepClone();
            this.fValue = SourceObject.fValue;

            return true;
        }

        private DrawingOffsetType oOffsetType;
        private float fValue;
        /// <summary>
        /// New offsets start at UNSET_ID (-1) until an ID is assigned, and ClearRecordIDs in the
        /// offset group resets them back to it.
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

        public DrawingOffsetType OffsetType
        {
            set
            {
                if ( this.oOffsetType != value )
                {
                    this.oOffsetType = value;
                }
            }
            get
            {
                return this.oOffsetType;
            }
        }

        public float Value
        {
            set
            {
                if ( this.fValue != value )
                {
                    this.fValue = value;
                }
            }
            get
            {
                return this.fValue;
            }
        }
        #endregion
    }

    public class DrawingOffset : ADrawingOffset
    {
        public DrawingOffset()
        {

        }

        public override ADrawingOffset Clone()
        {
            DrawingOffset NewDrawingOffset = new DrawingOffset();
            NewDrawingOffset.Copy(this);

            return NewDrawingOffset;
        }

        public override ADrawingOffset DeepClone()
        {
            DrawingOffset NewDrawingOffset = new DrawingOffset();
            NewDrawingOffset.DeepCopy(this);

            return NewDrawingOffset;
        }
    }
}
