using Xunit;

namespace VelveRel.Tests
{
    public class ViewFieldCustomizerTests
    {
        [Fact]
        public void WithoutTheMilenixSettingsNoCustomViewFieldIsAdded()
        {
            Assert.Empty(new MilenixViewFieldCustomizer().GetAdditionalViewFields(ZALDETIA.View.ViewTypes.WorkOrder));
        }
    }
}
