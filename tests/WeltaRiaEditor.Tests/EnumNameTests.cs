using TormeVex;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class EnumNameTests
    {
        [Fact]
        public void ATemplateTypeWithAnotherVersionsNameKeepsItsLocalizedName()
        {
            // As the change control and the lookup tables name a template's type: BaseUnit is the other version's name of BaseProductType.
            Assert.Equal("Base product type", EnumUIStaticLibrary.GetLocalizedName(TemplateTypes.BaseProductType, PKToolsBusinessLogic.Strings.ResourceManager));
        }
    }
}
