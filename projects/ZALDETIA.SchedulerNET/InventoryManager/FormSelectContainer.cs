/*
 * Check-box list of containers. The caller calls Initialize with the candidates and shows the
 * form; after OK it reads SelectedContainers, which is built from the ticked rows' Tag objects.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>Picks the containers to load into a container: the ones it is handed, but that container
    /// itself; OK keeps the ticked ones as SelectedContainers.</summary>
    public class FormSelectContainer : Form
    {
        private readonly ListView lvContainers = new ListView { View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true };

        /// <summary>
        /// Starts empty; OK replaces it with a new list, which is empty if nothing is ticked, and
        /// Cancel leaves it as it was.
        /// </summary>
        public List<Container> SelectedContainers { get; private set; } = new List<Container>();

        public FormSelectContainer()
        {
            Text = "Select Containers";
            ClientSize = new Size(360, 320);
            StartPosition = FormStartPosition.CenterParent;
            lvContainers.SetBounds(12, 12, 336, 260);
            lvContainers.Columns.Add("Container", 120);
            lvContainers.Columns.Add("Description", 200);
            Button btnOK = new Button { Text = "OK" };
            btnOK.SetBounds(192, 282, 75, 26);
            btnOK.Click += delegate
            {
                SelectedContainers = new List<Container>();
                foreach (ListViewItem item in lvContainers.CheckedItems)
                    SelectedContainers.Add((Container)item.Tag);
                DialogResult = DialogResult.OK;
            };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(273, 282, 75, 26);
            Controls.AddRange(new Control[] { lvContainers, btnOK, btnCancel });
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Clears the rows first, so it can be called again to refill the list.
        /// </summary>
        public void Initialize(List<Container> Containers, BaseDataAccess DataAccess, ContainerWithQuantity Current)
        {
            lvContainers.Items.Clear();
            foreach (Container container in Containers)
            {
                // A container cannot be loaded into itself, so the one with Current's ContainerID
                // is left out; with Current null, every container is listed.
                if (Current != null && container.ContainerID == Current.ContainerID)
                    continue;
                // The Container object rides in Tag so OK can hand back the same instances.
                ListViewItem item = new ListViewItem(container.ContainerCode) { Tag = container };
                item.SubItems.Add(container.Description);
                lvContainers.Items.Add(item);
            }
        }
    }
}
