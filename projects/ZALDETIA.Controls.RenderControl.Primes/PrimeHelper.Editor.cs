using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class PrimeHelper
    {
        /// <summary>The font a text prime draws with (EDML's TextComponent).</summary>
        public Font GetFont(string FamilyName, float Size, FontStyle Style)
        {
            return new Font(FamilyName, Size, Style);
        }
    }
}
