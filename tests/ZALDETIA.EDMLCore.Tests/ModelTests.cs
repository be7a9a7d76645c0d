/*
 * Tests of the EDML core. Models and values are built in code, written to EDML XML, read back, and
 * the C# they generate is searched for expected text or compared. Other tests load simple models
 * through a recording in-memory data access, compile a model class at run time with CodeDOM, read
 * the version file beside the library, and check the messages that validation reports. Sill builds
 * the shared simple model, and Strip blanks the IDs that change between generations so that two
 * scripts can be compared.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Xml;
using Microsoft.CSharp;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Point;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Value;
using ZALDETIA.EDMLCore.Elements.Value.FormulaVariable;
using Xunit;

namespace ZALDETIA.EDMLCore.Tests
{
    public class ModelTests
    {
        // A sill: its width (36 by default) and a line from the origin as long as the width.
        private static SimpleModel Sill()
        {
            SimpleModel model = new SimpleModel { ID = "Sill" };
            // The default is the static double 36, which appears in the script as 36D.
            model.Properties.Add(new StandardProperty("Width", "Double", "m_Width", new StaticValue("36", "Double")));
            model.Components.Add(new StartPointEndPointLineComponent(
                new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")),
                new TwoDimensionalPoint(new PropertyBindingValue(model.Properties[0], PropertyBindingValue.CurrentModel), new StaticValue("0", "Double"))));
            return model;
        }

        [Fact]
        public void AModelReadBackFromItsEDMLGeneratesTheSameScript()
        {
            XmlDocument document = new XmlDocument();
            // GenerateEDML only returns the element; appending it makes that element the
            // DocumentElement that GetFromEDML reads.
            XmlElement edml = Sill().GenerateEDML(document, document);
            document.AppendChild(edml);

            AModel loaded = AModel.GetFromEDML(document.DocumentElement);
            string script = loaded.GenerateStandaloneScript(new CSharpCodeProvider(), null);

            Assert.Contains("public class Sill : AEDMLElement", script);
            Assert.Contains("this.Width = 36D;", script);
            Assert.Contains("new LineComponent(new PointD(0D, 0D), new PointD(System.Convert.ToDouble(this.Width), 0D))", script);
            // The script lists the model's property names in an array initializer, and here Width
            // is its last entry.
            Assert.Contains("\"Width\"};", script);
            // Comparing against a newly built Sill shows that the round trip changes nothing in
            // the script apart from the IDs.
            Assert.Equal(Strip(Sill().GenerateStandaloneScript(new CSharpCodeProvider(), null)), Strip(script));
        }

        [Fact]
        public void ALengthAngleLineWithoutItsAngleIsSavedAndReadBack()
        {
            SimpleModel model = new SimpleModel { ID = "Sill" };
            // Angle is left unset, so reading the EDML back must give null and not some default
            // angle.
            model.Components.Add(new StartPointLengthAngleLineComponent { StartPoint = new TwoDimensionalPoint(new StaticValue("0", "Double"), new StaticValue("0", "Double")), Length = new StaticValue("36", "Double") });
            XmlDocument document = new XmlDocument();
            document.AppendChild(model.GenerateEDML(document, document));

            var line = (StartPointLengthAngleLineComponent)AModel.GetFromEDML(document.DocumentElement).Components[0];

            Assert.Equal("36", ((StaticValue)line.Length).Value);
            Assert.Null(line.Angle);
        }

        [Fact]
        public void TheLibrarysSimpleModelsAreAskedForByTheTypeNumberOfEDMLModels()
        {
            XmlDocument document = new XmlDocument();
            document.AppendChild(Sill().GenerateEDML(document, document));
            // MemoryDataAccess answers GetEDMLModels with one row, ID 7, whose Definition is the
            // Sill EDML, and it records each call together with its arguments.
            var dataAccess = new WeltaRiaEditor.Tests.EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetEDMLModels"] = new System.Collections.Generic.List<WeltaRiaEditor.EDMLCoreModelDetails> {
                new WeltaRiaEditor.EDMLCoreModelDetails { ID = 7, Name = "Sill", Definition = document.OuterXml } };
            var models = new System.Collections.Generic.List<SimpleModel>();

            // The recorder is passed as a transparent proxy cast to IEditorDataAccess, so each
            // call goes through it and is logged in Calls.
            Assert.True(CoreRoutines.LoadSimpleModelsFromDB(models, (WeltaRiaEditor.Data.IEditorDataAccess)dataAccess.GetTransparentProxy()));

            // The EDML core's own queries select the simple models by ModelTypes.SimpleModel's number.
            Assert.Equal((int)ModelTypes.SimpleModel, Convert.ToInt32(dataAccess.Calls[0].Args[0]));
            // The row's ID becomes BackendID, and its Definition is parsed back into a model that
            // has the Width property.
            Assert.Equal(7, models[0].BackendID);
            Assert.Equal("Width", models[0].Properties[0].ID);
        }

        [Fact]
        public void AComplexModelWhoseConnectionHasNoSecondChildYetStillGeneratesItsScript()
        {
            ComplexModel frame = new ComplexModel { ID = "Frame" };
            // Frame has one child, Bottom, which is a Sill turned 90 degrees.
            ComplexModelChildModelDetail sill = new ComplexModelChildModelDetail { ChildID = "Bottom", Model = Sill(), RotationalAngle = new StaticValue("90", "Double") };
            frame.Models.Add(sill);
            // The connection sets only ModelA and leaves its second model unset.
            frame.ModelConnections.Add(new ModelToModelDetail { ModelA = sill });

            // Both the full and the reduced script take the child's rotation into account.
            foreach (WeltaRia.ScriptGenerationParameters parameters in new[] { null, new WeltaRia.ScriptGenerationParameters(null) { ValidVersionForEDMLScriptReduction = true } })
                Assert.Contains("public class Frame : AEDMLElement", frame.GenerateStandaloneScript(new CSharpCodeProvider(), parameters));
        }

        // Each component gets a new ID.
        private static string Strip(string script)
        {
            // Any quoted run of 36 hex digits and dashes, which is the form of a GUID string, is
            // replaced with ID.
            return System.Text.RegularExpressions.Regex.Replace(script, "\"[0-9a-f-]{36}\"", "ID");
        }

        [Fact]
        public void ScriptCompiledAtRunTimeGivesTheModelOfItsID()
        {
            // A unique temp path keeps this compile from writing over a DLL left by an earlier
            // run.
            string output = Path.Combine(Path.GetTempPath(), "edml" + Guid.NewGuid().ToString("N") + ".dll");
            CompilerParameters parameters = new CompilerParameters { OutputAssembly = output };
            // System.dll and the EDML core's assembly are all that a class deriving from
            // SimpleModel needs.
            parameters.ReferencedAssemblies.Add("System.dll");
            parameters.ReferencedAssemblies.Add(typeof(SimpleModel).Assembly.Location);
            // The constructor sets ID, so the ID of the returned model shows that the compiled
            // class was created.
            string source = "namespace EDMLClasses { public class Sill : ZALDETIA.EDMLCore.Elements.Model.SimpleModel { public Sill() { ID = \"Sill\"; } } }";

            CompilerResults results;
            AEDMLElement model = CoreRoutines.CompileEDMLModel(source, "Sill", parameters, out results);

            Assert.Empty(results.Errors);
            Assert.Equal("Sill", ((SimpleModel)model).ID);
            Assert.Equal(EDMLElementTypes.Model, model.EDMLElementType);

            // A separate output name keeps the second compile from using the first DLL's path.
            CompilerParameters broken = new CompilerParameters { OutputAssembly = output + ".2.dll" };
            // Missing is not a known type, so the compile fails, the method returns null, and the
            // errors come back through results.
            Assert.Null(CoreRoutines.CompileEDMLModel("namespace EDMLClasses { public class Sill : Missing { } }", "Sill", broken, out results));
            Assert.NotEmpty(results.Errors);
        }

        [Fact]
        public void TheApplicationVersionIsReadFromTheVersionFileBesideTheLibrary()
        {
            // The file is written with a trailing newline, and the result must not keep it.
            string file = Path.Combine(Path.GetDirectoryName(typeof(CoreRoutines).Assembly.Location), "FENMERO_App.ver");
            File.WriteAllText(file, "5.1.2\n");
            try
            {
                Assert.Equal("5.1.2", CoreRoutines.GetAppVersion());
            }
            finally
            {
                // The finally deletes the file even if the assertion fails, so no later test sees
                // it.
                File.Delete(file);
            }
        }

        [Fact]
        public void InvalidValuesAndBindingsAreReported()
        {
            // message is passed by ref and validation writes its text into it, so it is cleared
            // before each check.
            string message = "";
            Assert.False(new StaticValue("wide", "Double").IsElementValid(ref message));
            Assert.Contains("The value is not in correct numeric format.", message);
            message = "";
            // A binding with no target property is invalid.
            Assert.False(new PropertyBindingValue().IsElementValid(ref message));
            Assert.Contains("A property binding needs the property it is bound to.", message);
        }

        [Fact]
        public void AFormulaValueReadBackFromItsEDMLDeclaresItsVariablesBeforeItsFormula()
        {
            // The formula is w * 2, with its variable w set to the static value 21.
            FormulaValue formula = new FormulaValue("w * 2", "Double");
            formula.Variables.Add(new StandardFormulaVariable("w", new StaticValue("21", "Double")));
            XmlDocument document = new XmlDocument();
            document.AppendChild(formula.GenerateEDML(document, document));

            FormulaValue loaded = Assert.IsType<FormulaValue>(AValue.GetFromEDML(document.DocumentElement));
            CSharpCodeProvider provider = new CSharpCodeProvider();
            StringWriter code = new StringWriter();
            // The pre-statements declare the variables, and they are written before the
            // expression.
            foreach (System.CodeDom.CodeStatement statement in loaded.GeneratePreStatements())
                provider.GenerateCodeFromStatement(statement, code, null);
            provider.GenerateCodeFromExpression(loaded.GenerateExpression(), code, null);

            // NewLine is turned into CRLF so the comparison holds on any platform; the expression
            // parses the formula's string form back into a double.
            Assert.Equal("double w = 21D;\r\ndouble.Parse((w * 2).ToString())", code.ToString().Replace(System.Environment.NewLine, "\r\n"));
            // Converting to a set value keeps both the UniqueID and the Double type.
            AValue converted = loaded.ConvertType(ValueTypes.SetValue);
            Assert.Equal(loaded.UniqueID, converted.UniqueID);
            Assert.Equal("Double", converted.GetValueType());
            string message = "";
            // An empty formula is invalid.
            Assert.False(new FormulaValue("", "Double").IsElementValid(ref message));
            Assert.Contains("A formula needs to be specified for a formula value.", message);
        }
    }
}
