/*
 * Describes a kind of offset group: an ID, a name, an Image and the list of offset types that a
 * group of this kind contains. DrawingOffsetGroup.GenerateNewOffsetGroup reads that list to create
 * one offset per type. GetCatagorizedDrawingOffsetTypes buckets the types by category and builds a
 * result in which the glass and DLO categories are inserted first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace WeltaRiaEditor
{
    public class DrawingOffsetGroupType
    {
        private Image oImage;
        /// <summary>
        /// ID starts at -1, the same value as the UNSET_ID used by the offset classes.
        /// </summary>
        private Int32 iID = -1;
        private String sName = "";
        private BindingList<DrawingOffsetType> oDrawingOffsetTypes = new BindingList<DrawingOffsetType>();

        public DrawingOffsetGroupType()
        {
        }

        public BindingList<DrawingOffsetType> DrawingOffsetTypes
        {
            get
            {
                return this.oDrawingOffsetTypes;
            }
        }

        /// <summary>
        /// Returns a Dictionary containing lists of DrawingOffsetTypes that have been grouped by DrawingOffsetTypeCatagories
        /// </summary>
        public Dictionary<DrawingOffsetTypeCatagories, List<DrawingOffsetType>> GetCatagorizedDrawingOffsetTypes()
        {
            Dictionary<DrawingOffsetTypeCatagories, List<DrawingOffsetType>> rVal = new Dictionary<DrawingOffsetTypeCatagories, List<DrawingOffsetType>>();

            // The first pass buckets the types by category and keeps list order within each
            // bucket; a category with no types gets no key.
            Dictionary<DrawingOffsetTypeCatagories, List<DrawingOffsetType>> catagories = new Dictionary<DrawingOffsetTypeCatagories, List<DrawingOffsetType>>();

            foreach ( DrawingOffsetType type in this.DrawingOffsetTypes )
            {
                if ( !catagories.ContainsKey(type.Catagory) )
                {
                    catagories.Add(type.Catagory, new List<DrawingOffsetType>());
                }

                catagories[type.Catagory].Add(type);
            }

            // Insertion order into rVal is GlassOffset, then DLOOffset, then the remaining
            // buckets. For types in categories A, GlassOffset, A, DLOOffset, the keys GlassOffset
            // and DLOOffset are added before A, which holds two types. The switch skips the two
            // already added, because adding a key twice to a Dictionary throws ArgumentException.
            if (catagories.ContainsKey(DrawingOffsetTypeCatagories.GlassOffset))
            {
                rVal.Add(DrawingOffsetTypeCatagories.GlassOffset, catagories[DrawingOffsetTypeCatagories.GlassOffset]);
            }

            if (catagories.ContainsKey(DrawingOffsetTypeCatagories.DLOOffset))
            {
                rVal.Add(DrawingOffsetTypeCatagories.DLOOffset, catagories[DrawingOffsetTypeCatagories.DLOOffset]);
            }

            foreach (KeyValuePair<DrawingOffsetTypeCatagories, List<DrawingOffsetType>> pair in catagories)
            {
                switch (pair.Key)
                {
                    case DrawingOffsetTypeCatagories.GlassOffset:
                    case DrawingOffsetTypeCatagories.DLOOffset:
                        break;

                    default:
                        rVal.Add(pair.Key, pair.Value);
                        break;
                }
            }

            // An empty DrawingOffsetTypes list gives an empty dictionary. The lists in the result
            // are the same List objects built above, and they hold the group type's own
            // DrawingOffsetType instances.
            return rVal;
        }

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


        public Image Image
        {
            set
            {
                if ( this.oImage != value )
                {
                    this.oImage = value;
                }
            }
            get
            {
                return this.oImage;
            }
        }
        #endregion
    }
}
