// The regex rules import zaldetia.asicommon.Library; they use none of its types, and no given file holds it.
namespace zaldetia.asicommon.Library { }
