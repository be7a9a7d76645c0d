namespace BraberenQuoteControlsResources
{
    /// <summary>The quote controls' display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("BraberenQuoteControlsResources.Strings", typeof(Strings).Assembly);

        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete { get { return resourceManager.GetString("ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete", Culture); } }

        public static string Warning { get { return resourceManager.GetString("Warning", Culture); } }

        public static string TheQuoteIsCurrentlyLockedBy { get { return resourceManager.GetString("TheQuoteIsCurrentlyLockedBy", Culture); } }

        public static string CompleteTask { get { return resourceManager.GetString("CompleteTask", Culture); } }

        public static string ThisQuoteIsLockedBy { get { return resourceManager.GetString("ThisQuoteIsLockedBy", Culture); } }

        public static string AndIsReadOnly { get { return resourceManager.GetString("AndIsReadOnly", Culture); } }

        public static string ViewTaskInfo { get { return resourceManager.GetString("ViewTaskInfo", Culture); } }
    }
}
