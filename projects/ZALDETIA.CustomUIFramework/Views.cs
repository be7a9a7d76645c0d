using ZALDETIA.CustomUIFramework.Modularity;

namespace ZALDETIA.CustomUIFramework.Views
{
    /// <summary>A module's view; a view that is a control is placed in the region's container.</summary>
    public interface IView
    {
        IModule Module { get; set; }
        string ViewName { get; set; }
    }
}
