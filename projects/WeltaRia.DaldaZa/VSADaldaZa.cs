// Namespaces the DaldaZa files import and that no project declares; it takes nothing from them.
namespace ZALDETIA.Interface.AddIn { }
namespace ZALDETIA.Interface.Process { }
namespace SharedLibrary { }

namespace WeltaRia.DaldaZa
{
    /// <summary>The brand's PK library base, which no given file holds: the PK library's, as the class's other version (WeltaRia.PKLibrary.NonCS's) derives from it.</summary>
    public abstract class VSADaldaZa : VSAPKLibrary
    {
    }
}
