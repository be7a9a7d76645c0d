// ProductTreeAndImagesControl imports ZALDETIA.ConfiguratorBusinessLogic, a namespace this assembly's
// references don't declare (WeltaRia.Client, which references this one, has its own empty declaration), and takes
// nothing from it.
namespace ZALDETIA.ConfiguratorBusinessLogic { }
