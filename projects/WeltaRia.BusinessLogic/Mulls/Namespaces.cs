// The namespaces BusinessLogicMulls imports that no project declares; the names it uses
// from them are declared where its other callers find them.
namespace WeltaRia.DataAccessInterfaces.PhysicalModel.Mull { }
namespace WeltaRia.DataAccessInterfaces.AppConfig { }
