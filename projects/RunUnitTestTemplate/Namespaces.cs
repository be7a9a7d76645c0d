// Namespaces that RunUnitTestTemplate imports and that no built project declares publicly: nothing is taken from them.
namespace ZALDETIA.EDMLModelMap { }
