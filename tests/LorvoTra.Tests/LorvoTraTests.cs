using System.Linq;
using System.Runtime.Serialization;
using WeltaRiaEditor;
using Xunit;

namespace LorvoTra.Tests
{
    public class LorvoTraTests
    {
        // The editor's app object opens its PK database when made; its rights come from its user alone.
        private static string[] MenuFor(string securityXML)
        {
            var appObject = (EditorAppObject)FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetProperty("User").SetValue(appObject, new ZALDETIA.User.clsUser { SecurityXML = securityXML });
            return new LorvoTra().GetPKToolCustomMenuOptions(new GetCustomPKToolMenuOptionsParameters { AppObject = appObject })
                .Select(o => o.Name).ToArray();
        }

        [Fact]
        public void TheCustomMenuOffersEachDiscountScreenByItsRight()
        {
            Assert.Equal(new[] { "Client/Company Discounts" }, MenuFor("<ZALDETIASecurity><CNR_ReadOnlyDiscountEditor value=\"1\" /></ZALDETIASecurity>"));
            Assert.Equal(new[] { "Client/Company Discounts", "Edit Discounts..." },
                MenuFor("<ZALDETIASecurity><CNR_AccessToDiscountEditor value=\"1\" /><CNR_AccessToDiscountWindow value=\"1\" /></ZALDETIASecurity>"));
            Assert.Empty(MenuFor("<ZALDETIASecurity><CNR_AccessToDiscountEditor value=\"0\" /></ZALDETIASecurity>"));
            Assert.Empty(new LorvoTra().GetPKToolCustomMenuOptions(new GetCustomPKToolMenuOptionsParameters()));
        }
    }
}
