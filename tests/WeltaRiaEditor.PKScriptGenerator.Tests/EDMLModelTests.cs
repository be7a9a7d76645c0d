/*
 * Builds an EDML scene with one model, writes it as VB through the code provider, compiles it as
 * PK library entry 145, and checks that after a property change and Recalculate the model's line
 * end follows that property.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Xunit;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Scene;
using ZALDETIA.EDMLCore.Elements.Value;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    public class EDMLModelTests
    {
        /// <summary>
        /// The EDML entry as the generator's GenEDMLScript writes it (the scene's models through the
        /// VB code provider; their load is SQL Server's), compiled by ZALDETIA.CreateNewPK as the PK library's, and a
        /// model recalculated over its property.
        /// </summary>
        [Fact]
        public void AModelWrittenIntoTheEDMLEntryCompilesAndDrawsItsLineAsLongAsItsWidth()
        {
            SimpleModel sill = new SimpleModel { ID = "Sill" };
            // Width starts at 36 and is backed by the field m_Width.
            sill.Properties.Add(new StandardProperty("Width", "Double", "m_Width", new StaticValue("36", "Double")));
            // The line runs from (0, 0) to (Width, 0); its end X is bound to the current model's
            // Width property rather than to a fixed 36.
            sill.Components.Add(new StartPointEndPointLineComponent(
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")),
                new TwoDimensionalPoint(new PropertyBindingValue(sill.Properties[0], PropertyBindingValue.CurrentModel), new StaticValue("0", "Double"))));
            GenericScene scene = new GenericScene();
            scene.Models.Add(sill);
            StringWriter script = new StringWriter();
            new Microsoft.VisualBasic.VBCodeProvider(new Dictionary<string, string> { { "CompilerVersion", WeltaRiaEditor.Data.SourceCodeHelper.CompilerVersion } })
                .GenerateCodeFromCompileUnit(scene.GenerateCompileUnit(null), script, new CodeGeneratorOptions { BracingStyle = "C" });

            string library = ScriptGeneratorTests.CompiledLibrary(script.ToString(), "WeltaRia.PKLibrary", "PK145" + Guid.NewGuid().ToString("N"));
            var model = (WeltaRia.PKLibrary.AEDMLElement)Activator.CreateInstance(Assembly.LoadFile(library).GetType("WeltaRia.PKLibrary.EDMLClasses.Sill"));
            // SetPropertyValue reports success with true.
            Assert.True(model.SetPropertyValue("Width", 48));
            model.Recalculate();

            // Checked after Recalculate, which brings the bound end X from 36 to 48.
            Assert.Equal(48, model.Components[0].EndPoint.X);
            // The property value comes back as the string "48".
            Assert.Equal("48", model.GetPropertyValue("Width"));
        }
    }
}
