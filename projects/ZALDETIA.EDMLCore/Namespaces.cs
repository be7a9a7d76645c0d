// TextComponent imports ZALDETIA.Controls.RenderControl for the drawing primitives, which stand in its Primes namespace.
global using ZALDETIA.Controls.RenderControl.Primes;

// The EDML core's files import these namespaces and use none of their types; nothing declares them.
namespace EDMLMessage { }
namespace ZALDETIA.EDMLCore.Elements.Shape { }
namespace ZALDETIA.EDMLCore.Services { }
