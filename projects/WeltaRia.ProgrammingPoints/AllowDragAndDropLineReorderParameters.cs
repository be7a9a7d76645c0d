using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class AllowDragAndDropLineReorderParameters : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// AllowDragAndDropLineReorder starts false and becomes true only when a hook sets it.
        /// </summary>
        public AllowDragAndDropLineReorderParameters(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {

        }

        /// <summary>
        /// Allow Drag and Drop line reorder in the application - for common use
        /// </summary>
        public bool AllowDragAndDropLineReorder { get; set; }
    }
}
