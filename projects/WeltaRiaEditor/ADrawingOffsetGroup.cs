/*
 * Models a named group of offsets of one group type, plus a list of offset cases, with shallow and
 * deep copying. Copy and DeepCopy both replace this group's two lists with the source's contents.
 * Copy adds the same offset and case objects, so both groups then share them, while DeepCopy adds
 * clones of each. DrawingOffsetGroup supplies Clone, DeepClone and a factory for new groups, and
 * ClearRecordIDs resets every ID back to UNSET_ID.
 */
using System;
using System.ComponentModel;


namespace WeltaRiaEditor
{
    public abstract class ADrawingOffsetGroup : ADrawingLogicObject<ADrawingOffsetGroup>
    {
        public const Int32 UNSET_ID = -1;

        public ADrawingOffsetGroup()
        {
        }

        public override Boolean Copy( ADrawingOffsetGroup SourceObject )
        {
            base.Copy(SourceObject);

            this.iID = SourceObject.iID;
            this.sName = SourceObject.sName;
            // The group type is assigned by reference in both Copy and DeepCopy, so copies always
            // share one DrawingOffsetGroupType object.
            this.oGroupType = SourceObject.oGroupType;

            // The lists are cleared and refilled rather than replaced, so the BindingList handed
            // out by DrawingOffsets or DrawingOffsetCases stays the same object and raises
            // list-changed events for anything bound to it.
            this.oDrawingOffsets.Clear();
            foreach ( ADrawingOffset Offset in SourceObject.oDrawingOffsets )
            {
                this.oDrawingOffsets.Add(Offset);
            }

            this.oDrawingOffsetCases.Clear();
            foreach ( DrawingOffsetCase OffsetCase in SourceObject.oDrawingOffsetCases )
            {
                this.oDrawingOffsetCases.Add(OffsetCase);
            }

            return true;
        }

        public override Boolean DeepCopy( ADrawingOffsetGroup SourceObject )
        {
            base.DeepCopy(SourceObject);

            this.iID = SourceObject.iID;
            this.sName = SourceObject.sName;
            this.oGroupType = SourceObject.oGroupType;

            this.oDrawingOffsets.Clear();
            foreach ( ADrawingOffset Offset in SourceObject.oDrawingOffsets )
            {
                // For DrawingOffset items, DeepClone goes through ADrawingOffset.DeepCopy, which
                // clones the offset type, so each offset here needs a non-null OffsetType.
                this.oDrawingOffsets.Add(Offset.DeepClone());
            }

            this.oDrawingOffsetCases.Clear();
            foreach ( DrawingOffsetCase OffsetCase in SourceObject.oDrawingOffsetCases )
            {
                this.oDrawingOffsetCases.Add(OffsetCase.DeepClone());
            }

            return true;
        }

        /// <summary>
        /// Leaves names, values and list contents untouched. After a shallow Copy the offsets and
        /// cases are shared objects, so this also resets the item IDs seen by the source group.
        /// </summary>
        public void ClearRecordIDs()
        {
            this.ID = UNSET_ID;

            foreach ( ADrawingOffset Offset in this.oDrawingOffsets )
            {
                Offset.ID = UNSET_ID;
            }

            foreach ( DrawingOffsetCase Offset in this.oDrawingOffsetCases )
            {
                Offset.ID = UNSET_ID;
            }
        }

        private DrawingOffsetGroupType oGroupType;
        private Int32 iID = UNSET_ID;
        private String sName = "";

        private BindingList<ADrawingOffset> oDrawingOffsets = new BindingList<ADrawingOffset>();
        private BindingList<DrawingOffsetCase> oDrawingOffsetCases = new BindingList<DrawingOffsetCase>();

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

        public String Name
        {
            set
            {
                if ( this.sName != value )
                {
                    this.sName = value;
                }
            }
            get
            {
                return this.sName;
            }
        }

        public DrawingOffsetGroupType GroupType
        {
            set
            {
                if ( this.oGroupType != value )
                {
                    this.oGroupType = value;
                }
            }
            get
            {
                return this.oGroupType;
            }
        }

        public BindingList<ADrawingOffset> DrawingOffsets
        {
            get
            {
                return this.oDrawingOffsets;
            }
        }

        public BindingList<DrawingOffsetCase> DrawingOffsetCases
        {
            get
            {
                return this.oDrawingOffsetCases;
            }
        }
        #endregion
    }

    public class DrawingOffsetGroup : ADrawingOffsetGroup
    {
        /// <summary>
        /// Builds a group named "New Group" holding one DrawingOffset per entry in the group type's
        /// DrawingOffsetTypes, in that order, each with Value 0 and UNSET_ID. For example, a type
        /// with three offset types gives three offsets and no cases. The offsets point at the group
        /// type's own DrawingOffsetType objects, not clones, and NewGroupType must be non-null
        /// because its list is read.
        /// </summary>
        public static DrawingOffsetGroup GenerateNewOffsetGroup( DrawingOffsetGroupType NewGroupType )
        {
            DrawingOffsetGroup NewGroup = new DrawingOffsetGroup();

            NewGroup.Name = "New Group";
            NewGroup.GroupType = NewGroupType;

            foreach ( DrawingOffsetType Type in NewGroup.GroupType.DrawingOffsetTypes )
            {
                DrawingOffset NewOffset = new DrawingOffset();

                NewOffset.OffsetType = Type;
                NewOffset.Value = 0;

                NewGroup.DrawingOffsets.Add(NewOffset);
            }

            return NewGroup;
        }

        public DrawingOffsetGroup()
        {

        }

        public override ADrawingOffsetGroup Clone()
        {
            DrawingOffsetGroup NewDrawingOffsetGroup = new DrawingOffsetGroup();
            NewDrawingOffsetGroup.Copy(this);

            return NewDrawingOffsetGroup;
        }

        public override ADrawingOffsetGroup DeepClone()
        {
            DrawingOffsetGroup NewDrawingOffsetGroup = new DrawingOffsetGroup();
            NewDrawingOffsetGroup.DeepCopy(this);

            return NewDrawingOffsetGroup;
        }
    }
}
