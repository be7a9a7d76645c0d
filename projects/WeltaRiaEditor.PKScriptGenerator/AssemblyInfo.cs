// The generators are internal to the editor; their tests call them directly.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WeltaRiaEditor.PKScriptGenerator.Tests")]
