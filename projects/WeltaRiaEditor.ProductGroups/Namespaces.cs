// Namespaces that the product group screens import and that no built project declares: nothing in these files
// is taken from them, so they stand empty, as the using lines need.
namespace WeltaRiaEditor.Products.Admin.Tables { }
namespace ZALDETIA.ParsedForms { }
namespace ZALDETIA.Data { }
