/*
 * Builds the scheduler's main window around a table of screen factories. The constructor registers
 * each screen through AddScreen, which files the factory under an "area/name" key and adds a menu
 * item that passes that key to OpenScreen. OpenScreen runs the factory under a wait cursor. A
 * returned form is shown owned by this window; a returned user control replaces the previous one
 * in the fill panel. Every factory captures the same application object, data access and
 * configuration from the readonly fields. A closing handler closes the owned forms first, and a
 * thread-exception handler shows screen errors in a dialog.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.SchedulerNET.BarCoding;
using ZALDETIA.SchedulerNET.Invoicing;
using ZALDETIA.SchedulerNET.ReportDataProvider;
using ZALDETIA.SchedulerNET.Shipping;
using ZALDETIA.SchedulerNET.ShippingRevised;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The scheduler's main window, which no given file holds: one menu entry per top-level screen (those
    /// no other screen opens), grouped by area. An entry makes its screen and sets it up through the
    /// screen's own Initialize; a user control then fills the window, a form opens beside it. The
    /// screens reach everything else themselves.
    /// </summary>
    public class FormScheduler : Form
    {
        /// <summary>
        /// These three objects are set once here and handed on by every factory, so every screen
        /// opened from this window shares the same user, connection and configuration.
        /// </summary>
        private readonly clsApplicationObject m_oAppObject;
        private readonly BaseDataAccess m_oDataAccess;
        private readonly SchedulerConfiguration m_oConfig;
        /// <summary>
        /// Holds one top-level item per area, each added by AddScreen the first time that area
        /// appears.
        /// </summary>
        private readonly MenuStrip menuScreens = new MenuStrip();
        /// <summary>
        /// Holds at most one user control at a time: OpenScreen disposes and clears whatever is
        /// here before adding the next one, and CurrentScreen reads its first child.
        /// </summary>
        private readonly Panel panelScreen = new Panel { Dock = DockStyle.Fill };
        /// <summary>
        /// Maps "area/name" to the factory for that entry; Dictionary.Add throws on a repeated key,
        /// so two entries with the same area and name would stop the constructor.
        /// </summary>
        private readonly Dictionary<string, Func<Control>> m_oScreens = new Dictionary<string, Func<Control>>();

        public FormScheduler(clsApplicationObject AppObject, BaseDataAccess DataAccess, SchedulerConfiguration Config)
        {
            m_oAppObject = AppObject;
            m_oDataAccess = DataAccess;
            m_oConfig = Config;
            // This title holds until a user control is shown; OpenScreen then replaces the user
            // name with that screen's name, and forms opened beside the window leave it unchanged.
            Text = Config.GetApplicationName + " - " + AppObject.User.UserName;
            if (AppObject.AppConfig.ApplicationIconActual != null)
                Icon = AppObject.AppConfig.ApplicationIconActual;
            Size = new System.Drawing.Size(1200, 800);
            // The panel goes in before the strip, so the strip, last in the collection, is docked
            // first along the top and the fill panel gets only the space below it.
            Controls.Add(panelScreen);
            Controls.Add(menuScreens);
            MainMenuStrip = menuScreens;
            // Mono raises no closing events on the screens beside a closing window: each closes first, through its
            // own save, question or clean-up, and one kept open keeps this window open.
            FormClosing += (sender, e) =>
            {
                // Each Close raises that form's own FormClosing, which may cancel it.
                foreach (Form screen in OwnedForms)
                    screen.Close();
                // A form shown modelessly is disposed once it closes, so a form still undisposed
                // here is one that refused, and the main window stays open with it.
                e.Cancel = Array.Exists(OwnedForms, screen => !screen.IsDisposed);
            };

            // An exception a screen leaves (its Initialize's from the menu, its Load's) reaches Application.ThreadException; with no handler,
            // Mono, which takes this program as not interactive, ends it (Application.Exit): as WinForms does, it is shown, and Ignore goes on.
            Application.ThreadException -= ShowThreadException;
            Application.ThreadException += ShowThreadException;

            // Each factory runs only when its entry is clicked, so a fresh screen is built and
            // loads its data on every click rather than at startup.
            AddScreen("Schedules", "Schedules", () => { BaseSchedulesModuleRevised.MainSchedulesControl control = new BaseSchedulesModuleRevised.MainSchedulesControl(); control.Initialize(m_oAppObject, m_oDataAccess, m_oConfig, true); return control; });
            AddScreen("Schedules", "Capacity", () => { BaseSchedulesModuleRevised.MainCapacityControl control = new BaseSchedulesModuleRevised.MainCapacityControl(); control.Initialize(m_oAppObject, m_oDataAccess, m_oConfig, true); return control; });
            AddScreen("Schedules", "Monitor Complete Queue", () => { FormMonitorCompleteQueue form = new FormMonitorCompleteQueue(); form.Initialize(m_oDataAccess); return form; });
            AddScreen("Schedules", "Work Calendar", () => { FormWorkCalendar form = new FormWorkCalendar(); form.Initialize(m_oDataAccess); return form; });
            AddScreen("Schedules", "Data Archive", () => new FormDataArchive(m_oDataAccess, m_oConfig));
            AddScreen("Purchasing", "Purchase Orders", () =>
            {
                FormPurchaseOrderSearch search = new FormPurchaseOrderSearch(Icon, m_oDataAccess, m_oConfig, m_oAppObject);
                // The search asks for the order to show; the editor opens beside it, and the search refreshes when it closes with OK.
                search.DisplayPurchaseOrder += info =>
                {
                    FormEditPurchaseOrder editor = new FormEditPurchaseOrder(Icon, m_oAppObject, m_oDataAccess);
                    editor.Initialize(info.PurchaseOrderID, info.IsStock, info.IsInternalRequisition, info.SelectedVendor, info.SelectedLocation, info.PurchasedPartsGroups, info.InventoryItems);
                    // The editor is owned by the search rather than this window, so it stays above
                    // the search and is minimized or closed along with it.
                    editor.Show(search);
                    // The editor goes back to the search as the event's return value.
                    return editor;
                };
                return search;
            });
            AddScreen("Purchasing", "Landed Cost Templates", () => { FormLandedCostTemplates form = new FormLandedCostTemplates(); form.Initialize(m_oDataAccess, m_oAppObject, Icon); return form; });
            AddScreen("Purchasing", "Vendor Discount Templates", () => { FormVendorDiscountTemplates form = new FormVendorDiscountTemplates(); form.Initialize(m_oDataAccess, Icon); return form; });
            AddScreen("Purchasing", "Free On Board", () => new FormFreeOnBoard(Icon, m_oAppObject, m_oConfig, m_oDataAccess));
            AddScreen("Purchasing", "PO Shipping Methods", () => new FormPOShippingMethod(Icon, m_oAppObject, m_oConfig, m_oDataAccess));
            // ZALDETIA.SchedulerNET's thresholds security, where the configuration uses receiving thresholds (as its search shows their filter).
            if (m_oConfig.EnablePurchaseOrderReceivingThresholds)
                AddScreen("Purchasing", "Receiving Thresholds Security", () => { FormReceivingThresholdsSecurity form = new FormReceivingThresholdsSecurity(); form.Initialize(m_oDataAccess, Icon); return form; });
            AddScreen("Invoicing", "Invoices", () => { StandardInvoiceControl control = new StandardInvoiceControl(); control.Initialize(m_oAppObject, m_oDataAccess, m_oConfig, Icon); return control; });
            AddScreen("Invoicing", "Credit Invoices", () => { CreditInvoiceControl control = new CreditInvoiceControl(); control.Initialize(m_oAppObject, m_oDataAccess, m_oConfig, Icon); return control; });
            AddScreen("Bar Coding", "Receive Parts", () => { FormReceiveParts form = new FormReceiveParts(); form.Initialize(m_oDataAccess, m_oConfig); return form; });
            AddScreen("Bar Coding", "Receive Parts By Line", () => { FormReceivePartsByLI form = new FormReceivePartsByLI(); form.Initialize(m_oDataAccess, m_oConfig, m_oAppObject); return form; });
            // When Initialize returns false, the form was never shown, so it is disposed here, and
            // null tells OpenScreen there is nothing to show.
            AddScreen("Bar Coding", "Inventory Adjustment", () => { FormScanInventoryAdjustment form = new FormScanInventoryAdjustment(); if (form.Initialize(m_oDataAccess)) return form; form.Dispose(); return null; });
            AddScreen("Bar Coding", "Inventory Count", () => new FormScanInventoryCount(m_oDataAccess, m_oAppObject));
            AddScreen("Bar Coding", "Inventory Request", () => new FormInventoryRequest(m_oDataAccess));
            AddScreen("Bar Coding", "Container Branch", () => { FormScanEditContainerBranch form = new FormScanEditContainerBranch(); form.Initialize(m_oConfig, m_oAppObject, m_oDataAccess); return form; });
            AddScreen("Bar Coding", "Parent Container", () => { FormScanParentContainer form = new FormScanParentContainer(); form.Initialize(m_oConfig, m_oAppObject, m_oDataAccess); return form; });
            AddScreen("Bar Coding", "Load Work Order To Shipment", () => { FormLoadWorkOrderToShipment form = new FormLoadWorkOrderToShipment(); form.Initialize(m_oDataAccess, m_oConfig, m_oAppObject); return form; });
            AddScreen("Bar Coding", "Unload Container", () => { FormScanUnloadContainer form = new FormScanUnloadContainer(); form.Initialize(m_oConfig, m_oDataAccess); return form; });
            // FormFromStatus is set in the initializer, so it is already in place when Initialize
            // runs.
            AddScreen("Bar Coding", "Scan Work Order as Complete", () => { FormUpdateWorkOrderStatusRevised form = new FormUpdateWorkOrderStatusRevised { FormFromStatus = FormFrom.adFormCompleteWorkOrder }; form.Initialize(m_oDataAccess, m_oConfig, TormeVex.Scheduling.ScheduledStatus.ProductionComplete, m_oAppObject); return form; });
            AddScreen("Bar Coding", "Scan Print Label", () => { FormScanLabelReportRevised form = new FormScanLabelReportRevised(); form.Initialize(m_oDataAccess, m_oConfig, TormeVex.Scheduling.ScheduledStatus.ProductionComplete, m_oAppObject); return form; });
            AddScreen("Bar Coding", "Rework", () => { FormReworkOrder form = new FormReworkOrder(); form.Initialize(m_oConfig, m_oAppObject, m_oDataAccess); return form; });
            AddScreen("Bar Coding", "Receive Returns", () => new FormScanReceiveReturns(m_oDataAccess));
            AddScreen("Shipping", "Work Order Shipping Search", () =>
            {
                BaseShippingDataProvider provider = new BaseShippingDataProvider();
                provider.Initialize(m_oDataAccess, m_oConfig);
                BaseShippingModule module = new BaseShippingModule();
                module.Initialize(m_oDataAccess, provider);
                module.SearchWorkOrders();
                // Everything this entry does happens inside SearchWorkOrders; returning null
                // leaves the panel and the owned forms as they were.
                return null;
            });
            AddScreen("Shipping", "Trailers", () =>
            {
                // The branch default is re-read on every click and stored on the shared user
                // before the control initializes, so the control starts from the stored value.
                m_oAppObject.User.ParentBranchDefault = m_oDataAccess.GetUserParentBranchDefault(m_oAppObject.User.UserID);
                TrailerControl control = new TrailerControl();
                control.Initialize(m_oAppObject, m_oDataAccess);
                return control;
            });
            // This is the same form Edit Shipment opens, but here it gets an empty Shipment and
            // false where Edit passes a loaded shipment and true.
            AddScreen("Shipping", "New Shipment", () => new FormAddEditShipment(m_oAppObject, m_oDataAccess, m_oConfig, new Shipment(), false));
            AddScreen("Shipping", "Edit Shipment", () =>
            {
                // The picker lists shipments of every ShipmentStatus value, and the using block
                // disposes it once this factory returns.
                using (FormSelectShipments select = new FormSelectShipments(m_oDataAccess.GetShipments((ShipmentStatus[])Enum.GetValues(typeof(ShipmentStatus)))))
                {
                    // Cancel, or OK with nothing checked, opens nothing; only the first checked
                    // shipment is edited.
                    if (select.ShowDialog(this) != DialogResult.OK || select.SelectedShipments.Count == 0)
                        return null;
                    // The shipment is fetched again by its ID, and a null result opens nothing.
                    Shipment shipment = m_oDataAccess.GetShipment(select.SelectedShipments[0].ID);
                    return shipment == null ? null : new FormAddEditShipment(m_oAppObject, m_oDataAccess, m_oConfig, shipment, true);
                }
            });
            AddScreen("Shipping", "Drop ETA", () => { DropETAControl control = new DropETAControl(); control.Initialize(m_oAppObject, m_oDataAccess, Icon); return control; });
            AddScreen("Shipping", "Weekly Shipment", () => { AddWeeklyShipmentControl control = new AddWeeklyShipmentControl(); control.Initialize(m_oDataAccess, m_oConfig, new WeeklyShipment(), m_oAppObject.User); return control; });
            AddScreen("Shipping", "Shipping Reports", () =>
            {
                // Same picker as Edit Shipment, but here every checked shipment goes to the report
                // selection, which is returned to OpenScreen to show beside this window.
                using (FormSelectShipments select = new FormSelectShipments(m_oDataAccess.GetShipments((ShipmentStatus[])Enum.GetValues(typeof(ShipmentStatus)))))
                {
                    if (select.ShowDialog(this) != DialogResult.OK || select.SelectedShipments.Count == 0)
                        return null;
                    ShippingReportSelection form = new ShippingReportSelection();
                    form.Initialize(select.SelectedShipments, m_oDataAccess, m_oAppObject.User);
                    return form;
                }
            });
            AddScreen("Shipping", "Shipping Schedule", () =>
            {
                // FormShippingSchedule changes dates and methods only for a host that hands it the WorkOrderManager's handlers.
                WorkOrderManager manager = new WorkOrderManager(m_oDataAccess, m_oConfig);
                FormShippingSchedule form = new FormShippingSchedule(m_oDataAccess, m_oConfig, m_oAppObject);
                form.ChangeShipDate += manager.ChangeShipDate;
                form.ChangeShipMethod += manager.ChangeShipMethod;
                // Initialize runs only after both handlers are attached.
                form.Initialize();
                return form;
            });
            AddScreen("Setup", "Rework Codes", () => { FormAddEditReworkCodes form = new FormAddEditReworkCodes(); form.Initialize(m_oDataAccess, ReworkCodeSelectEditControl.ReworkCodeEditMode.Edit); return form; });
            AddScreen("Setup", "Back Order Reasons", () => { FormAddEditBackOrderReasons form = new FormAddEditBackOrderReasons(); form.Initialize(m_oDataAccess, BackOrderReasonSelectEditControl.BackOrderReasonEditMode.Edit); return form; });
            AddScreen("Reports", "Status Report", () => new FormStatusReport(m_oDataAccess, m_oAppObject.User));
            AddScreen("Reports", "Backlog Report", () => new FormBacklogReport(m_oDataAccess, Icon, m_oAppObject));
            AddScreen("Inventory", "Inventory", () =>
            {
                ZALDETIA.InventoryManager.MasterControlInventory control = new ZALDETIA.InventoryManager.MasterControlInventory();
                control.Initialize(Icon, m_oAppObject, m_oConfig);
                // DataAccess is not an Initialize argument here, so it is set after Initialize and
                // before InitialLoad.
                control.DataAccess = m_oDataAccess;
                control.InitialLoad();
                control.DisplayPurchaseOrder += info =>
                {
                    FormEditPurchaseOrder editor = new FormEditPurchaseOrder(Icon, m_oAppObject, m_oDataAccess);
                    editor.Initialize(info.PurchaseOrderID, info.IsStock, info.IsInternalRequisition, info.SelectedVendor, info.SelectedLocation, info.PurchasedPartsGroups, info.InventoryItems);
                    // Unlike the purchase-order search, the inventory control is not a form, so
                    // the editor is owned by this window, and the closing handler closes it with
                    // the rest.
                    editor.Show(this);
                    return editor;
                };
                return control;
            });
            // As the inventory manager's menu (MasterControlInventory) shows it: only when configured and for a user with the right.
            if (m_oConfig.TrackPointMassMaintenance && BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPTrackPointMassMaintenance"))
                AddScreen("Inventory", "TrackPoint Mass Maintenance", () => new TrackPointMaintenance.FormMaintenanceMain(m_oConfig, Icon, m_oAppObject.User,
                    BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPEditPartTreeInfo"), m_oAppObject.AppConfig));
        }

        /// <summary>
        /// A static method makes the same delegate each time, so the -= in the constructor can
        /// remove it. The dialog's Quit button gives Abort, which exits the application; any other
        /// result returns to the message loop.
        /// </summary>
        private static void ShowThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            using (ThreadExceptionDialog dialog = new ThreadExceptionDialog(e.Exception))
                if (dialog.ShowDialog() == DialogResult.Abort)
                    Application.Exit();
        }

        /// <summary>The entries, as "area/screen".</summary>
        public IEnumerable<string> Screens
        {
            // Only the keys are exposed; the factories stay private, so a caller opens a screen by
            // passing one of these keys to OpenScreen.
            get { return m_oScreens.Keys; }
        }

        /// <summary>The user control the window shows, if any.</summary>
        public Control CurrentScreen
        {
            // Null until the first user control is opened; forms never enter the panel, so they
            // never appear here.
            get { return panelScreen.Controls.Count > 0 ? panelScreen.Controls[0] : null; }
        }

        private void AddScreen(string Area, string Name, Func<Control> Create)
        {
            // Areas are matched by menu text; since a new item is added only when no match is
            // found, each area appears once, in the order it first appears in AddScreen calls.
            ToolStripMenuItem area = null;
            foreach (ToolStripMenuItem item in menuScreens.Items)
                if (item.Text == Area)
                    area = item;
            if (area == null)
                menuScreens.Items.Add(area = new ToolStripMenuItem(Area));
            // For example, "Shipping" and "Trailers" give "Shipping/Trailers", the key that
            // Screens lists and OpenScreen expects.
            string key = Area + "/" + Name;
            // The key is stored before the menu item is made, so a repeated key throws before a
            // second item appears in the menu.
            m_oScreens.Add(key, Create);
            // The lambda captures this call's own key, so each item opens its own entry.
            area.DropDownItems.Add(Name, null, (sender, e) => OpenScreen(key));
        }

        /// <summary>Makes and initializes the screen of an entry and shows it; returns it (null when its Initialize refused to open it, or when it ran as modal dialogs).</summary>
        public Control OpenScreen(string Key)
        {
            Control screen;
            try
            {
                Cursor = Cursors.WaitCursor;
                // An unknown key throws KeyNotFoundException here. Any exception from a factory
                // leaves through the finally block with the cursor restored, and from a menu click
                // it reaches the ThreadException handler.
                screen = m_oScreens[Key]();
            }
            finally
            {
                Cursor = Cursors.Default;
            }
            Form form = screen as Form;
            // Null means the factory declined, or finished its work itself; the window is left as
            // it was.
            if (screen == null)
                return null;
            if (form != null)
            {
                // Buttons are wired before Show, and only those the form already contains are
                // found; buttons added later get no closing handler.
                CloseOnDialogResult(form, form);
                form.Show(this);
            }
            else
            {
                // The previous control is disposed, not just removed, so it is not kept once it is
                // replaced.
                foreach (Control old in panelScreen.Controls)
                    old.Dispose();
                panelScreen.Controls.Clear();
                screen.Dock = DockStyle.Fill;
                panelScreen.Controls.Add(screen);
                // The title takes the text after the first slash: "Shipping/Drop ETA" gives "Drop
                // ETA".
                Text = m_oConfig.GetApplicationName + " - " + Key.Substring(Key.IndexOf('/') + 1);
            }
            return screen;
        }

        /// <summary>
        /// The screens' Close and Cancel buttons end them through their DialogResult, which closes only a
        /// form shown modally: beside this window, such a button closes its form (unless its handler took the result back).
        /// </summary>
        private static void CloseOnDialogResult(Form form, Control parent)
        {
            // The walk is recursive, so buttons inside panels, group boxes and other containers
            // are found too.
            foreach (Control control in parent.Controls)
            {
                Button button = control as Button;
                if (button != null && button.DialogResult != DialogResult.None)
                    button.Click += (sender, e) => { if (!form.IsDisposed && form.DialogResult != DialogResult.None) form.Close(); };
                CloseOnDialogResult(form, control);
            }
        }
    }
}
