using System.Linq;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class EnumComboBoxTests
    {
        [Fact]
        public void ThePricingCodesTableFormatListOffersEachFormatOnce()
        {
            // As the pricing codes screen fills its format combo; the N format has five names, one value.
            var formats = EnumComboBox<AttributesTableFormat>.CreateDataSourceFor(null, false, false, PKToolsBusinessLogic.Strings.ResourceManager);

            Assert.Equal(formats.Select(f => f.EnumValue).Distinct(), formats.Select(f => f.EnumValue));
            Assert.Contains(formats, f => f.EnumValue == AttributesTableFormat.NDimensional);
        }
    }
}
