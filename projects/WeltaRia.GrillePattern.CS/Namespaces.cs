// GP10 reads the model's shapes as widow_calls.WindowTypes, assigned to and from the model's WindowTypes:
// widow_calls names the model's namespace.
global using widow_calls = WeltaRia;
// Namespaces that GP12's pieces import and that no built project declares: nothing in these files
// is taken from them, so they stand empty, as the using lines need.
namespace ZALDETIA.Language { }
namespace ZALDETIA.GrillePatternPlugin { }
namespace ZALDETIA.Ambler.Core { }
namespace WeltaRia.BusinessLogic { }
namespace WeltaRia.Interface.QTS { }
namespace WeltaRia.ParaObjectCollection { }
namespace WeltaRia.WindowFormObjects { }
namespace WeltaRia.Core { }
