namespace TormeVex
{
    /// <summary>The images laid over product tree nodes, loaded once for the application and handed to each configurator.</summary>
    public partial class ProdNodeImageOverlayRepository
    {
        public static ProdNodeImageOverlayRepository Instance { get; } = new ProdNodeImageOverlayRepository();

        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
