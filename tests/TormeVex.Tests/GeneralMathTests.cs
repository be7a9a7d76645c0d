using Xunit;

namespace TormeVex.Tests
{
    public class GeneralMathTests
    {
        [Fact]
        public void Round_Away_MovesAwayFromZero()
        {
            // 268's cut stock: overall 10 in 3 pieces of 3.333 is stored as 3.375, and a
            // tongue-and-groove width of 3.703125 as 3.75.
            Assert.Equal(3.375f, GeneralMath.Round(10f / 3f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(3.75f, GeneralMath.Round(3.703125f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(3.25f, GeneralMath.Round(3.25f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(-2f, GeneralMath.Round(-1.2, 1, GeneralMath.RoundDirection.Away));
        }
    }
}
