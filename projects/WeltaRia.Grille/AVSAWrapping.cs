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
        /// <summary>
        /// A copy of the wrapping for another data access, with question groups, window lists and
        /// drawing of its own: the data access hands out a copy of the PK cache's wrapping, which is
        /// never changed itself (WeltaRia.Data).
        /// </summary>
        public virtual AVSAWrapping Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AVSAWrapping copy = (AVSAWrapping)MemberwiseClone();
            copy.DataAccess = dataAccess;
            copy.QuestionGroups = QuestionGroups?.Clone();
            copy.Windows = new List<AWindow>(Windows);
            copy.WindowSets = new ModelArrayList<AWindowset>();
            copy.WindowSets.AddRange(WindowSets);
            copy.oPC = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
            return copy;
        }

        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();

        public List<AWindow> Windows { get; private set; } = new List<AWindow>();

        public ModelArrayList<AWindowset> WindowSets { get; private set; } = new ModelArrayList<AWindowset>();

        public int WrapID { get; set; }

        /// <summary>The wrapping's width and height: its "Overall Frame Width" and "Overall Frame Height" questions, as WeltaRia.PKLibrary.Derived's PK logic set them, 0 without one.</summary>
        public float GetWidth() => QuestionGroups?.FindQuestion("Overall Frame Width")?.CurrentFloatValue ?? 0;
        public float GetHeight() => QuestionGroups?.FindQuestion("Overall Frame Height")?.CurrentFloatValue ?? 0;

        public virtual void InitDatabaseObjects()
        {
        }
    }
}
