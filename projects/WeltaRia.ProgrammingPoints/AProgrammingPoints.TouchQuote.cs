using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The hooks WeltaRia.PKTestHarness's touch quote assessments raise; by default each lets the action go on.</summary>
    public abstract partial class AProgrammingPoints
    {
        /// <summary>Before a new assessment line is configured; false stops it.</summary>
        public virtual bool BeforeTQNewAssessmentLine(BeforeTQNewAssessmentLineParam param) { return true; }
        /// <summary>After the assessment's cross-line changes are applied to the quote.</summary>
        public virtual void AfterGlobalChanges(clsQuotation oQuote, clsApplicationObject oAppObject) { }
    }
}
