using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor.Tests
{
    /// <summary>The editor's app object over a data access held in memory, shared by the editor's screens' and program's tests.</summary>
    public static class EditorMemory
    {
        // The editor's data access held in memory: each read returns the answer given for its method, else an
        // empty value of its type; each call is kept.
        public class MemoryDataAccess : System.Runtime.Remoting.Proxies.RealProxy
        {
            public readonly Dictionary<string, object> Answers = new Dictionary<string, object>();
            public readonly List<System.Runtime.Remoting.Messaging.IMethodCallMessage> Calls = new List<System.Runtime.Remoting.Messaging.IMethodCallMessage>();

            public MemoryDataAccess() : base(typeof(WeltaRiaEditor.Data.IEditorDataAccess)) { }

            public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage msg)
            {
                var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)msg;
                Calls.Add(call);
                var type = ((System.Reflection.MethodInfo)call.MethodBase).ReturnType;
                object result = Answers.TryGetValue(call.MethodName, out var answer) ? answer
                    : type == typeof(NFRCConfiguration) ? new NFRCConfiguration(null)
                    : type == typeof(void) || type == typeof(string) ? null
                    : type.IsArray ? Array.CreateInstance(type.GetElementType(), 0)
                    : type.IsValueType || type.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(type) : null;
                return new System.Runtime.Remoting.Messaging.ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        public static EditorAppObject Editor(MemoryDataAccess dataAccess = null)
        {
            // The editor's app object with its databases on this machine, on a port no server listens on.
            var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
            var config = (WeltaRia.PKToolsConfig)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(WeltaRia.PKToolsConfig));
            foreach (var field in typeof(WeltaRia.PKToolsConfig).GetFields(flags).Where(f => f.FieldType == typeof(string) && f.Name.EndsWith("ConnectionString")))
                field.SetValue(config, "Server=127.0.0.1,1;Database=PKPlus;User ID=editor;Password=editor;Connect Timeout=1");
            var editor = (EditorAppObject)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(EditorAppObject));
            typeof(EditorAppObject).GetField("m_Config", flags).SetValue(editor, config);
            typeof(EditorAppObject).GetField("m_oEditorDA", flags).SetValue(editor, (dataAccess ?? new MemoryDataAccess()).GetTransparentProxy());
            return editor;
        }
    }
}
