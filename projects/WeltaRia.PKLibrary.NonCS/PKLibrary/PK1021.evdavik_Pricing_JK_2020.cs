/*
 * Reads the current back-end values of the Jamb Depth and Jamb Base questions in a wrapping's
 * Casing-Jambs-Trim group.
 */
namespace WeltaRia.PKLibrary
{
    public partial class Pricing_JK_2020 : VSAPKLibrary
    {
        public Pricing_JK_2020()
        {

        }

        private void WrappingQuestionFiltering_Casing(AVSAWrapping SourceWrap)
        {
            string resultdata;
            string errmsg = "";
            Question question = SourceWrap.QuestionGroups["Casing-Jambs-Trim"].Questions["Jamb Base"];

            resultdata = CSSharedFunctions.GetQuestionCurrentBackEndValue((VSAWrapping)SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", false, ref errmsg);
            // errmsg is passed by ref, so clearing it keeps any message from the Jamb Depth lookup
            // from carrying into the Jamb Base lookup.
            errmsg = "";
            resultdata = CSSharedFunctions.GetQuestionCurrentBackEndValue((VSAWrapping)SourceWrap, "Casing-Jambs-Trim", "Jamb Base", false, ref errmsg);
        }
    }
}
