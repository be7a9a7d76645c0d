using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    public partial class GlobalChangesParameters
    {
        /// <summary>The changes to apply.</summary>
        public GlobalChangeList GlobalChanges { get; set; } = new GlobalChangeList();
        /// <summary>The IDs of the line's top-level mulled groups the changes are tracked on.</summary>
        public List<Guid> LineIDs { get; set; }
        /// <summary>Whether the changes' side effects (the other answers they change) are applied too.</summary>
        public bool DoSideEffects { get; set; }
        /// <summary>How a question the changes leave unanswered stops the line.</summary>
        public StopTypeEnum UnansweredStopType { get; set; }
        /// <summary>The nomenclature a change to a similar product searches with, and its brand.</summary>
        public int NomenclatureID { get; set; }
        public int NomenclatureBrandID { get; set; }
        /// <summary>The brand the similar product is searched in (-2: the converted unit's own brand).</summary>
        public int BrandIDSearchOption { get; set; }
        /// <summary>The worker the changes run on; its cancellation stops them.</summary>
        public System.ComponentModel.BackgroundWorker Worker { get; set; }
        /// <summary>The dispatcher of the window that shows the changes' progress.</summary>
        public System.Windows.Threading.Dispatcher UIDispatcher { get; set; }

        /// <summary>A result of the line's changes as a whole, under the name given (the new product's, on a product change).</summary>
        public void AddResult(GlobalChangeResult Result, string Name = "")
        {
            if (Results == null)
                Results = new GlobalChangesResultInfoList();
            Results.AddGlobalChangeResult(Name, "", Result, "", "", false);
        }
    }
}
