// Stand-in for the quoting program's wrapping model (not rebuilt): the windows and windowsets a
// wrapping covers, and its question groups.
using System;
using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    public abstract partial class AVSAWrapping : AVSAObject
    {
        /// <summary>A copy of the wrapping for another data access.</summary>
        public virtual AVSAWrapping Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AVSAWrapping copy = (AVSAWrapping)MemberwiseClone();
            copy.DataAccess = dataAccess;
            return copy;
        }

        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();

        public List<AWindow> Windows { get; } = new List<AWindow>();

        public ModelArrayList<AWindowset> WindowSets { get; } = new ModelArrayList<AWindowset>();

        public int WrapID { get; set; }

        public virtual void InitDatabaseObjects()
        {
        }
    }
}
