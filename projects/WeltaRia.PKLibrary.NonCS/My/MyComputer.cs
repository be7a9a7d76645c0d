/*
 * Gives this library the VB My.Computer object, exposing the machine services of
 * Microsoft.VisualBasic.Devices.Computer (file system, clipboard, audio and others) through a
 * parameterless, debugger-hidden constructor.
 */
namespace WeltaRia.PKLibrary.My
{
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "14.0.0.0")]
    internal class MyComputer : Microsoft.VisualBasic.Devices.Computer
    {
        
        [global::System.Diagnostics.DebuggerHiddenAttribute()]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
        public MyComputer()
        {
        }
    }
}
