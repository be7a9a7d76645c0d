// A namespace that the editor's GenerateGlobalPreferences imports and that no built project declares: nothing
// in that file is taken from it (the translator it names is WeltaRia's), so it stands empty, as the using line needs.
namespace TormeVex.Languages { }
