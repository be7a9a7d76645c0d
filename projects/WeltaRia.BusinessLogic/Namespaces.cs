// Namespaces that the session imports and that no built project declares: nothing in the session
// is taken from them, so they stand empty, as the using lines need.
namespace WeltaRia.CommonDLL { }
namespace WeltaRia.GrilleEngine { }
