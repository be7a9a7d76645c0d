namespace WeltaRia.BusinessLogic.Resources
{
    /// <summary>The business logic's display texts: the mull questions' (MullStrings.resx).</summary>
    public partial class Strings
    {
        private static readonly System.Resources.ResourceManager mullResourceManager =
            new System.Resources.ResourceManager("WeltaRia.BusinessLogic.Mulls.MullStrings", typeof(Strings).Assembly);

        public static string AnswersDiffer { get { return mullResourceManager.GetString("AnswersDiffer"); } }

        public static string CustomMullValueAnswerDispName { get { return mullResourceManager.GetString("CustomMullValueAnswerDispName"); } }

        public static string No { get { return mullResourceManager.GetString("No"); } }

        public static string Yes { get { return mullResourceManager.GetString("Yes"); } }
    }
}
