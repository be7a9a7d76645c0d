// ZALDETIA.CreateNewPK's compiler class is internal to the editor; its test calls it directly.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZALDETIA.CreateNewPK.Tests")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WeltaRiaEditor.PKScriptGenerator.Tests")]
