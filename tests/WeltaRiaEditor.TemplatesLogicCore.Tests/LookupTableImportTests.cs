/*
 * Tests the lookup table import and export manager and the lookup helpers against
 * RecordingDataAccess, a RealProxy over IEditorDataAccess. Every call through its transparent
 * proxy is recorded; a few methods return canned values, and the rest return the return type's
 * default. Import writes a one-table export file from ExportedTable, runs ImportNewLookupTables on
 * it and returns that result: null on success or the refusal text. The tests then read the
 * recorded arguments to check what was added, which IDs flowed back, and what was logged to change
 * control.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class LookupTableImportTests
    {
        /// <summary>
        /// {0} takes the table name and {1} the rows; LookupTableID 5 is the source ID the change
        /// log names.
        /// </summary>
        private const string ExportedTable =
            "<PKLookupTables UseType=\"PriceMod\" LookupType=\"AttributeRule\">" +
            "<PKLookupTable LookupTableID=\"5\" Name=\"{0}\">" +
            "<Rows>{1}</Rows></PKLookupTable></PKLookupTables>";

        /// <summary>The editor's data access as the import sees it: each call is kept; a new table's group and ID come back as the database gives them.</summary>
        internal class RecordingDataAccess : RealProxy
        {
            /// <summary>
            /// Calls are kept in call order; UsedNames are the names reported as taken.
            /// </summary>
            public readonly List<IMethodCallMessage> Calls = new List<IMethodCallMessage>();
            public readonly HashSet<string> UsedNames = new HashSet<string>();
            /// <summary>
            /// The table passed to AddRuleLookupTable, handed back by GetRuleLookupTable.
            /// </summary>
            private RuleLookup m_Saved;

            public RecordingDataAccess() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Calls.Add(call);
                object[] args = call.Args;
                Type returnType = ((System.Reflection.MethodInfo)call.MethodBase).ReturnType;
                // Value types default to zero or false; reference types and void get null.
                object result = returnType.IsValueType && returnType != typeof(void) ? Activator.CreateInstance(returnType) : null;
                switch (call.MethodName)
                {
                    case "IsRuleLookupNameAvailable":
                        // args[2] is the name checked.
                        result = !UsedNames.Contains((string)args[2]);
                        break;
                    case "AddRuleLookupAttributesGroup":
                        // Writing into args sends 77 back to the caller through the by-ref group
                        // ID, because args are returned as the out arguments.
                        args[1] = 77;
                        break;
                    case "AddRuleLookupTable":
                        ((RuleLookup)args[0]).ID = 12;
                        m_Saved = (RuleLookup)args[0];
                        result = true;
                        break;
                    case "GetRuleLookupTable":
                        result = m_Saved;
                        break;
                    case "GetRuleLookupAttributeRecordList":
                        // a drawing parameter table as the editor loads it: that table has no lookup type column
                        var table = new RuleLookupAttrRecordList();
                        // UseType echoes args[1], so the export sees the manager's own use type.
                        table.ParentLookup = new RuleLookup { ID = 4, Name = "Offsets", UseType = (RuleLookupUseTypes)args[1], LookupType = RuleLookupTypes.DatabaseLookup };
                        result = table;
                        break;
                    case "GetPriceBookNames":
                        result = new NameIDList();
                        break;
                    case "GetEntryDoorGroupNames":
                        result = new KeyValuePair<string, int>[0];
                        break;
                    case "AddLock":
                        result = new LockResult { Succeeded = true };
                        break;
                }
                // Passing args as the out arguments returns any by-ref changes made above.
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }

            public object Arg(string method, int index)
            {
                // Single throws if the method was called zero times or more than once.
                return Calls.Single(c => c.MethodName == method).Args[index];
            }
        }

        private static string Import(RecordingDataAccess dataAccess, string tableName, out LookupTableImportExportManager manager, int rows = 1)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");
            // Every row is the same 1.5 cell, so rows = 2 gives duplicate rows.
            File.WriteAllText(file, string.Format(ExportedTable, tableName, string.Concat(Enumerable.Repeat("<Row><Cell>1.5</Cell></Row>", rows))));
            var editorDataAccess = (IEditorDataAccess)dataAccess.GetTransparentProxy();
            manager = new LookupTableImportExportManager(RuleLookupUseTypes.PriceMod, RuleLookupTypes.AttributeRule,
                new PKChangeControl(1, Guid.NewGuid(), "ann", editorDataAccess), Guid.NewGuid(), "ann", editorDataAccess, null, null);
            return manager.ImportNewLookupTables(new[] { file });
        }

        [Fact]
        public void AnImportedTableIsSavedAsANewTableWithItsRowsInItsNewGroupAndLogged()
        {
            var dataAccess = new RecordingDataAccess();
            LookupTableImportExportManager manager;

            // Null is the import's success result.
            Assert.Null(Import(dataAccess, "Widths", out manager));

            Assert.Equal("Widths", dataAccess.Arg("AddRuleLookupAttributesGroup", 0));
            // The group ID 77 from AddRuleLookupAttributesGroup flows into the new table and,
            // below, into its records.
            Assert.Equal(77, ((RuleLookup)dataAccess.Arg("AddRuleLookupTable", 0)).GroupID);
            var records = (RuleLookupAttrRecordList)dataAccess.Arg("AddRuleLookupAttrRecordList", 0);
            Assert.Equal(77, records.Single().GroupID);
            Assert.Equal("1.5", records.Single().AttrValue);
            Assert.Equal(12, manager.ImportedRecords.Single().ID);
            // 12 is the new ID from AddRuleLookupTable and 5 the exported LookupTableID.
            Assert.Equal("Lookup table 12 - Widths was created by importing lookup table 5.", dataAccess.Arg("SaveChangeControlChange", 5));
        }

        [Fact]
        public void ADrawingParameterTableIsExportedAndImportedAsNewThroughTheManagerTheDrawingParameterLookupsFormCreates()
        {
            var dataAccess = new RecordingDataAccess();
            var editorDataAccess = (IEditorDataAccess)dataAccess.GetTransparentProxy();
            var manager = new LookupTableImportExportManager(RuleLookupUseTypes.DrawingParameter, RuleLookupTypes.Dimensional,
                new PKChangeControl(1, Guid.NewGuid(), "ann", editorDataAccess), Guid.NewGuid(), "ann", editorDataAccess, null, null);
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");

            // The export reads table 4 through GetRuleLookupAttributeRecordList, which returns
            // Offsets.
            Assert.Null(manager.ExportLookupTables(new List<NameID> { new NameID { ID = 4, Name = "Offsets" } }, file));
            Assert.Null(manager.ImportNewLookupTables(new[] { file }));

            Assert.Equal("Offsets", ((RuleLookup)dataAccess.Arg("AddRuleLookupTable", 0)).Name);
            Assert.Equal(12, manager.ImportedRecords.Single().ID);
        }

        [Fact]
        public void ANameInUseOrWithSpecialCharactersOrDuplicateRowsAreRefusedBeforeAnythingIsSaved()
        {
            var dataAccess = new RecordingDataAccess();
            dataAccess.UsedNames.Add("Widths");
            LookupTableImportExportManager manager;

            // Each refusal comes before any Add call: a name in UsedNames, a slash in the name,
            // then two identical rows.
            Assert.Equal(Strings.TheNameAlreadyExists, Import(dataAccess, "Widths", out manager));
            Assert.Equal(Strings.TheNameCantHaveSpecialCharacters, Import(dataAccess, "Widths/Heights", out manager));
            Assert.Contains(PKToolsBusinessLogic.Strings.MessageLookupTableDuplicateRows, Import(dataAccess, "Heights", out manager, 2));
            // The prefix also covers AddLock, so nothing is locked either.
            Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName.StartsWith("Add"));
        }
    
        [Fact]
        public void ALookupTableSavedNewThenDeletedIsLoggedAsCreatedThenDeleted()
        {
            var dataAccess = new RecordingDataAccess();
            var editorDataAccess = (IEditorDataAccess)dataAccess.GetTransparentProxy();
            var changeControl = new PKChangeControl(1, Guid.NewGuid(), "ann", editorDataAccess);
            var records = new RuleLookupAttrRecordList();
            records.ParentLookup.UseType = RuleLookupUseTypes.BOMLookups;
            records.ParentLookup.LookupType = RuleLookupTypes.NonDimensional;
            bool columnsChanged;

            // ID 0 saves a new table, which is logged as Create.
            LookupTableHelper.SaveNonDimLookup(editorDataAccess, changeControl, records, "Lengths", 0, false, out columnsChanged);
            LookupTableHelper.DeleteLookup(editorDataAccess, changeControl, 12, RuleLookupUseTypes.BOMLookups);

            var logged = dataAccess.Calls.Where(c => c.MethodName == "SaveChangeControlChange").ToList();
            // The create and the delete are logged in call order, each naming the table Lengths.
            Assert.Equal(new object[] { (int)ChangeControlActions.Create, (int)ChangeControlActions.Delete }, logged.Select(c => c.Args[0]));
            Assert.Equal("The BOM Lookup table Lengths has been created.", logged[0].Args[5]);
            Assert.Equal("The BOM Lookup table Lengths has been deleted.", logged[1].Args[5]);
        }
    }
}
