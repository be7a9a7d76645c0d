using System.Windows;
using System;
using System.Linq;

namespace WeltaRiaEditor
{
    internal interface IOperationResult
    {
        /// <summary>
        /// Success and Message are both settable, so a result can be filled in step by step after
        /// it is created.
        /// </summary>
        bool Success { get; set; }
        string Message { get; set; }
    }

    public interface IUIWindowDialogService
    {
        /// <summary>
        /// show dialog box from WPF server
        /// </summary>
        /// <param name="title">dialog title</param>
        /// <param name="datacontext">data context</param>
        bool? ShowDialog(string title, object datacontext);
    }
}

namespace WeltaRiaEditor.ClientDiscounts.ViewModels
{
    public delegate void ClientChangedEventHandler(object sender, ClientChangedEventArgs e);
    public delegate void ClientDiscountChangedEventHandler(object sender, ClientDiscountChangedEventArgs e);
    public delegate void DiscountSavedEventHandler(object sender, DiscountSavedEventArgs e);
    public delegate void OnCloseEventHandler(object sender, EventArgs e); 
}

namespace WeltaRiaEditor.ProductLists
{
    /// <summary>
    /// IClosing interface using OnClosing method.
    /// </summary>
    public interface IClosing
    {
        /// <summary>
        /// OnClosing is called when a window is closing.
        /// </summary>
        bool OnClosing();
    }
}

namespace WeltaRiaEditor
{
    /// <summary>
    /// Description types for Pushed-Up messages in the Alternate Editor.
    /// </summary>
    /// <remarks>
    /// <para>The numbering scheme of type integers (and the intentional gaps between 
    /// values) is the same as the one used for Alternate Tools pushed-up message descriptions.</para>
    /// <para>The intent of the gaps is to preserve space in the scheme for additional 
    /// enum items that may be added in the future.</para>
    /// </remarks>
    public enum AlternateDescriptionType
    {
        /// <summary>
        /// Error is the only negative value; the gaps in the numbering must stay aligned with the
        /// Alternate Tools scheme, so existing numbers should not be renumbered.
        /// </summary>
        Error = -1,
        TreeNode = 1,
        WindowSet = 2
    }
    /// <summary>
    /// Plain value type: copies are independent, and each record links to its parent through parent
    /// rather than by holding a reference.
    /// </summary>
    public struct tNode
    {
        public int id, parent, order;
        public string tagXml;
        public int TokenID;
    }
}
