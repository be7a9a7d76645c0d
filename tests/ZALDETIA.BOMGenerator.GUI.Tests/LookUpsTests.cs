/*
 * Drives frmLookUps against an IEditorDataAccess built from a RealProxy that records every call
 * and answers some of them by method name. Editor creates an EditorAppObject without running its
 * constructor and puts the proxy's transparent proxy into its private m_oEditorDA field. The tests
 * open the form and call its private button handlers by reflection. They then check which data
 * access calls were recorded and with which arguments. The two change control tests first set a
 * PKChangeControl on the app object, so the delete or edit is expected to be logged through the
 * same proxy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Runtime.Serialization;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using Xunit;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    public class LookUpsTests
    {
        /// <summary>The editor's data access holding one BOM lookup table, "Glass" (ID 5).</summary>
        private class OneBOMLookupDataAccess : RealProxy
        {
            /// <summary>
            /// Every intercepted call in arrival order; the tests search this list by method name
            /// and read its Args.
            /// </summary>
            public readonly List<IMethodCallMessage> Calls = new List<IMethodCallMessage>();

            public OneBOMLookupDataAccess() : base(typeof(IEditorDataAccess)) { }

            /// <summary>
            /// Records the call before answering it. The default result depends only on the return
            /// type; the checks below then replace it by method name and, for some methods, by
            /// argument values.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Calls.Add(call);
                var returnType = ((MethodInfo)call.MethodBase).ReturnType;
                // A list asked for is empty, as the database hands back one with no rows.
                object result = (returnType.IsValueType && returnType != typeof(void)) || (returnType.IsClass && returnType.GetConstructor(Type.EmptyTypes) != null && typeof(System.Collections.IEnumerable).IsAssignableFrom(returnType))
                    ? Activator.CreateInstance(returnType) : null;
                // IsRuleLookupNameAvailable answers true for any name, so every name check the
                // form makes passes.
                if (call.MethodName == "IsRuleLookupNameAvailable")
                    result = true;
                else if (call.MethodName == "GetPartNumbers")
                    result = new HashSet<string> { "P-100" };
                else if (call.MethodName == "GetRuleLookupTableNames" && (RuleLookupUseTypes)call.Args[0] == RuleLookupUseTypes.BOMLookups)
                    result = new List<NameID> { new NameID { ID = 5, Name = "Glass" } };
                else if (call.MethodName == "GetRuleLookupAttributeRecordList" && (int)call.Args[0] == 5)
                    result = new RuleLookupAttrRecordList { ParentLookup = new RuleLookup { ID = 5, Name = "Glass", TableNotes = "Tempered only" } };
                // The editor data access reads a stored BOM table (BOM_LookupTables) under BillOfMaterials alone; it saves and deletes it under BOMLookups.
                else if (call.MethodName == "GetRuleLookupTable" && (RuleLookupUseTypes)call.Args[0] == RuleLookupUseTypes.BillOfMaterials && (int)call.Args[1] == 5)
                    result = new RuleLookup { ID = 5, Name = "Glass", UseType = RuleLookupUseTypes.BillOfMaterials, LookupType = RuleLookupTypes.NonDimensional };
                // The call's own argument array goes back unchanged as its out and ref values.
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// GetType() gives the runtime type, and GetField does not return private fields declared
        /// on base classes, so the name must be a field of the form class itself.
        /// </summary>
        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static EditorAppObject Editor(OneBOMLookupDataAccess dataAccess)
        {
            // GetUninitializedObject runs no constructor, so every other field of the app object
            // stays null or zero; only the data access field is set.
            var appObject = (EditorAppObject)FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_oEditorDA", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(appObject, (IEditorDataAccess)dataAccess.GetTransparentProxy());
            return appObject;
        }

        [Fact]
        public void TheBOMLookupTablesAreListedAndTheSelectedOneIsShown()
        {
            using (var form = new frmLookUps(Editor(new OneBOMLookupDataAccess())))
            {
                form.Show();
                var tables = Field<DataGridView>(form, "dgLookUps");
                // One row is expected because the proxy lists Glass under BOMLookups and nothing
                // else.
                Assert.Equal(1, tables.Rows.Count);
                Assert.Equal("Glass", Field<TextBox>(form, "txtName").Text);
                Assert.Equal("5", Field<TextBox>(form, "txtID").Text);
                // The lookup grid starts with its part number column.
                Assert.Single(Field<DataGridView>(form, "dgLookUp").Columns);
            }
        }

        [Fact]
        public void ARemovedBOMLookupTableIsLoggedInTheChangeControlAsABOMLookup()
        {
            var dataAccess = new OneBOMLookupDataAccess();
            EditorAppObject appObject = Editor(dataAccess);
            // The setter is reached by reflection. The change control gets appObject.DataAccess,
            // and the test expects its SaveChangeControlChange call to appear in this proxy's
            // list.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(appObject, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "editor", appObject.DataAccess));
            using (var form = new frmLookUps(appObject))
            {
                form.Show();
                // Remove asks for confirmation; answering Yes lets the delete of table 5 go ahead.
                MessageBoxCloser.Answer(() => form.GetType().GetMethod("btnRemove_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null }), f => DialogResult.Yes);

                Assert.Contains(dataAccess.Calls, c => c.MethodName == "DeleteRuleLookupTable" && (int)c.Args[0] == 5);
                var logged = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange");
                // The first three logged arguments are the action and the object type, both cast
                // to int, then the table ID 5. Args[5] holds the message text.
                Assert.Equal(new object[] { (int)ChangeControlActions.Delete, (int)ChangeControlObjectTypes.BOMLookup, 5 }, logged.Args.Take(3).ToArray());
                Assert.Equal("The BOM Lookup table Glass has been deleted.", logged.Args[5]);
            }
        }

        [Fact]
        public void AnEditedBOMLookupTableIsSavedAndLoggedInTheChangeControlAsABOMLookup()
        {
            var dataAccess = new OneBOMLookupDataAccess();
            EditorAppObject appObject = Editor(dataAccess);
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(appObject, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "editor", appObject.DataAccess));
            using (var form = new frmLookUps(appObject))
            {
                form.Show();
                form.GetType().GetMethod("btnEdit_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null });
                // The proxy knows P-100 as a part number, so this row is expected to pass the save
                // without any message.
                Field<DataGridView>(form, "dgLookUp").Rows.Add("P-100");
                List<string> said = MessageBoxCloser.Answer(() => form.GetType().GetMethod("btnSave_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null }), f => DialogResult.OK);

                // No message box appeared during the save.
                Assert.Empty(said);
                Assert.Contains(dataAccess.Calls, c => c.MethodName == "UpdateRuleLookupTable");
                var logged = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange");
                Assert.Equal(new object[] { (int)ChangeControlActions.Alter, (int)ChangeControlObjectTypes.BOMLookup, 5 }, logged.Args.Take(3).ToArray());
            }
        }
    }
}
