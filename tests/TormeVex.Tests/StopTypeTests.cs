using System.Drawing;
using Xunit;

namespace TormeVex.Tests
{
    public class StopTypeTests
    {
        [Fact]
        public void GrilleWizard_AQuestionResetToNoStopIsNotHighlighted()
        {
            // WeltaRia.PKLibrary's limitations reset each grille question's stop type to None; WeltaRia.Grille's wizard colors its row by it.
            Assert.Equal(SystemColors.Window, CommonFunctions.GetBackgroundColorForStopType(StopTypeEnum.None, false));
            Assert.Equal(SystemColors.Window, CommonFunctions.GetBackgroundColorForStopType(StopTypeEnum.DON_T_STOP, false));
            Assert.Equal(Color.LightYellow, CommonFunctions.GetBackgroundColorForStopType(StopTypeEnum.StopHere, false));
            Assert.Equal("NOSTOP", StopTypeEnum.None.ToString());
        }
    }
}
