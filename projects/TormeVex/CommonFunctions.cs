using System.Drawing;

namespace TormeVex
{
    public static partial class CommonFunctions
    {
        /// <summary>
        /// The background of a question's row: highlighted while a question that stops is
        /// unanswered, else the plain window color.
        /// </summary>
        public static Color GetBackgroundColorForStopType(StopTypeEnum stopType, bool answered)
        {
            if (stopType == StopTypeEnum.NOSTOP || answered)
                return SystemColors.Window;
            return Color.LightYellow;
        }
    }
}
