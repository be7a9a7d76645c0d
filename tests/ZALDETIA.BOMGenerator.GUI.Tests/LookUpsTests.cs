using System;
using System.Collections.Generic;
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
            public OneBOMLookupDataAccess() : base(typeof(IEditorDataAccess)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var returnType = ((MethodInfo)call.MethodBase).ReturnType;
                // A list asked for is empty, as the database hands back one with no rows.
                object result = (returnType.IsValueType && returnType != typeof(void)) || (returnType.IsClass && returnType.GetConstructor(Type.EmptyTypes) != null && typeof(System.Collections.IEnumerable).IsAssignableFrom(returnType))
                    ? Activator.CreateInstance(returnType) : null;
                if (call.MethodName == "GetPartNumbers")
                    result = new HashSet<string> { "P-100" };
                else if (call.MethodName == "GetRuleLookupTableNames" && (RuleLookupUseTypes)call.Args[0] == RuleLookupUseTypes.BOMLookups)
                    result = new List<NameID> { new NameID { ID = 5, Name = "Glass" } };
                else if (call.MethodName == "GetRuleLookupAttributeRecordList" && (int)call.Args[0] == 5)
                    result = new RuleLookupAttrRecordList { ParentLookup = new RuleLookup { ID = 5, Name = "Glass", TableNotes = "Tempered only" } };
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        private static T Field<T>(Form form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        [Fact]
        public void TheBOMLookupTablesAreListedAndTheSelectedOneIsShown()
        {
            var appObject = (EditorAppObject)FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_oEditorDA", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(appObject, (IEditorDataAccess)new OneBOMLookupDataAccess().GetTransparentProxy());
            using (var form = new frmLookUps(appObject))
            {
                form.Show();
                var tables = Field<DataGridView>(form, "dgLookUps");
                Assert.Equal(1, tables.Rows.Count);
                Assert.Equal("Glass", Field<TextBox>(form, "txtName").Text);
                Assert.Equal("5", Field<TextBox>(form, "txtID").Text);
                // The lookup grid starts with its part number column.
                Assert.Single(Field<DataGridView>(form, "dgLookUp").Columns);
            }
        }
    }
}
