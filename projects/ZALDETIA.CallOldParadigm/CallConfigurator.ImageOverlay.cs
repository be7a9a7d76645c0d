using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator
    {
        /// <summary>
        /// Makes the application's product-node image overlays ready before the setup hands
        /// ProdNodeImageOverlayRepository.Instance to the configurator. The repository holds no overlay
        /// yet (no given file declares one), so there is nothing to read from the application object.
        /// </summary>
        private static ProdNodeImageOverlayRepository LoadProdNodeImageOverlayRepository(clsApplicationObject appObject)
        {
            return ProdNodeImageOverlayRepository.Instance;
        }
    }
}
