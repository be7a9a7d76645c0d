using System;
using System.Windows.Forms;

namespace WeltaRiaEditor.ProductGroups
{
    /// <summary>
    /// The combination links dialog that the product group screen's Combination Links button opens.
    /// Nothing in the tree says what it shows, so it is not available: its
    /// Initialize refuses, and the button's handler shows that in its error message (README).
    /// </summary>
    public class frmCombinationProductGroupLinks : Form
    {
        public void Initialize(EditorAppObject appObject)
        {
            throw new NotSupportedException("The combination product group links screen is not available.");
        }
    }
}
