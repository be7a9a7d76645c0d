using System;
using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A windowset of a window group: its windows and the wrappings that cover it.</summary>
    public class AWindowset : AVSAObject, TormeVex.ProductGroups.ProductGroupInterface
    {
        public int WSID { get; set; }

        public List<AWindow> Windows { get; } = new List<AWindow>();

        public List<AVSAWrapping> ParentWrapping { get; } = new List<AVSAWrapping>();

        public Guid ID { get; set; } = Guid.NewGuid();

        public string Moniker { get; set; }

        public string Name { get; set; }

        public string DisplayName { get; set; }

        public DimensionList Dimensions { get; set; } = new DimensionList();

        public QuestionList LayoutQuestions { get; set; } = new QuestionList();

        public WindowObjectTypes ObjectType { get; set; }

        public int SeriesID { get; set; }

        public string SeriesName { get; set; }

        public ProductTypes ProductType { get; set; }

        public ProductTypes BaseProductType { get; set; }

        public WindowTypes Shape { get; set; }

        public ProductConfigurations ProductConfiguration { get; set; }

        public SystemSettingList SystemSettings { get; set; }

        public FlankerCallSizeAvailability FlankerCallSizeAvailability { get; set; }

        public int TreeID { get; set; }

        public int[] TreeParentIDs { get; set; }

        public int TokenID { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public TormeVex.ProductGroups.FilteringTypes FilterType { get; set; }

        public FacingTypes Facing { get; set; }

        public AnsweredBy FacingAnsweredBy { get; set; }

        public bool Stackable { get; set; }

        public bool KeepGrowVisible { get; set; }

        public bool AllowCenterStack { get; set; }

        public ZALDETIAArrayList3 Standards { get; set; }

        public int AssociatedWID { get; set; }

        public bool MullsDefineStandard { get; set; }

        public GrilleQuestionGroup GrilleQuestionGroup { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }

        /// <summary>Sets up the window set's wrapping once it is loaded; a PK class adds its own.</summary>
        public virtual void InitializeWrap()
        {
        }

        public virtual AWindowset Clone()
        {
            return (AWindowset)MemberwiseClone();
        }

        public AWindowGroup ParentWindowGroup { get; set; }

        public string GroupName { get; set; }

        /// <summary>A copy of the window set for another data access.</summary>
        public virtual AWindowset Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AWindowset copy = (AWindowset)MemberwiseClone();
            copy.DataAccess = dataAccess;
            return copy;
        }
    }
}
