// Namespaces that WeltaRiaEditor's start imports and that no built project declares: nothing is taken from them.
namespace ZALDETIA.Splash { }
namespace WeltaRia.PKToolsStart { }
// WeltaRiaEditor's drawing parameter lookups screen imports this one, declared empty in another assembly.
namespace WeltaRiaEditor.RuleBuilder.Core { }
