using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.InventoryManager
{
    /// <summary>Edits the quantity of a part in a container. myItem is a copy of the item: OK keeps the new
    /// quantity there, refused above what the location holds (the item's quantity plus MaxQtyOnHand).</summary>
    public class FormEditItemContainer : Form
    {
        private readonly NumericUpDown numQuantity = new NumericUpDown { DecimalPlaces = 2, Minimum = 0 };

        public ItemContainer myItem;

        public FormEditItemContainer(ItemContainer Item, string Code)
        {
            myItem = (ItemContainer)Item.Clone();
            // What the container may hold of the part: what it holds now and what is left at the location.
            myItem.MaxQtyOnHand = Item.QtyOnHand + Item.MaxQtyOnHand;
            Text = "Edit Quantity";
            ClientSize = new Size(300, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Label label = new Label { Text = Code + " (at most " + myItem.MaxQtyOnHand + "):", AutoSize = true, Location = new Point(12, 15) };
            numQuantity.SetBounds(12, 36, 276, 22);
            numQuantity.Maximum = (decimal)Math.Max(myItem.MaxQtyOnHand, 0);
            numQuantity.Value = Math.Min((decimal)Math.Max(Item.QtyOnHand, 0), numQuantity.Maximum);
            Button btnOK = new Button { Text = "OK" };
            btnOK.SetBounds(132, 66, 75, 26);
            btnOK.Click += delegate
            {
                myItem.QtyOnHand = (double)numQuantity.Value;
                DialogResult = DialogResult.OK;
            };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(213, 66, 75, 26);
            Controls.AddRange(new Control[] { label, numQuantity, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }
    }
}
