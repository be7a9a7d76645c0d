/*
 * A script fragment tagged with its component type, plus a Delete flag, initially false, that the
 * savers check to skip it.
 */
using System;

namespace WeltaRiaEditor.PKScriptGenerator
{
    internal class ScriptComponent
    {
        public ScriptComponentTypes Type;
        public string Script;
        public bool Delete;
        public ScriptComponent(ScriptComponentTypes Type, string Script)
        {
            this.Type = Type;
            this.Script = Script;
            Delete = false;
        }
    }
}
