// Written from its callers (formNewClient's add and edit discount buttons): a WPF
// window built in code. It compiles with net48's WPF assemblies but, like the other WPF screens,
// doesn't run under Mono (no PresentationFramework).
using System;
using System.Data;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Imaging;
using TormeVex;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Adds a discount to the client or edits one: the discount (GetAllDiscounts), and either a
    /// preset (GetAllDiscountPresets) or the client's own percent (the form hands the fraction,
    /// 0.15 for 15%; shown and typed as 15). Save writes it through the data access
    /// (SaveClientDiscount, moving an edited row to the discount chosen); a percent that is not a
    /// number from 0 to 100, or no discount chosen, is refused.
    /// </summary>
    public class EditDiscountDialogView : Window
    {
        /// <summary>A preset discount as the preset list shows it (its percent a fraction).</summary>
        private class Preset
        {
            public Guid ID { get; set; }
            public string Name { get; set; }
            public float Percent { get; set; }
        }

        private readonly ARemoteDataAccessSQL m_RDA;
        private readonly Guid m_gClientID, m_gDiscountID;
        private readonly ComboBox comboDiscount = new ComboBox { DisplayMemberPath = "Description", Margin = new Thickness(4) };
        private readonly ComboBox comboPreset = new ComboBox { DisplayMemberPath = "Name", Margin = new Thickness(4) };
        private readonly TextBox textPercent = new TextBox { Margin = new Thickness(4) };

        public EditDiscountDialogView(System.Drawing.Icon icon, ARemoteDataAccessSQL rda, Guid clientID, bool isNew, Guid discountID, Guid presetID, float discount)
        {
            m_RDA = rda;
            m_gClientID = clientID;
            m_gDiscountID = discountID;
            Title = isNew ? "Add Discount" : "Edit Discount";
            if (icon != null)
            {
                Icon = Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
            }
            Width = 360;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;

            foreach (Discounts item in m_RDA.GetAllDiscounts())
            {
                comboDiscount.Items.Add(item);
                if (item.DiscountID == discountID)
                {
                    comboDiscount.SelectedItem = item;
                }
            }
            comboPreset.Items.Add(new Preset { ID = Guid.Empty, Name = "(none)" });
            comboPreset.SelectedIndex = 0;
            foreach (DataRow row in m_RDA.GetAllDiscountPresets().Tables[0].Rows)
            {
                int index = comboPreset.Items.Add(new Preset { ID = (Guid)row["PresetDiscountID"], Name = row["PresetName"].ToString(), Percent = Convert.ToSingle(row["DiscountPercent"]) });
                if ((Guid)row["PresetDiscountID"] == presetID && presetID != Guid.Empty)
                {
                    comboPreset.SelectedIndex = index;
                }
            }
            comboPreset.SelectionChanged += (sender, e) => textPercent.IsEnabled = comboPreset.SelectedIndex == 0;
            textPercent.IsEnabled = comboPreset.SelectedIndex == 0;
            textPercent.Text = (discount * 100).ToString(CultureInfo.CurrentCulture);

            Button save = new Button { Content = "Save", IsDefault = true, Width = 80, Margin = new Thickness(4) };
            Button cancel = new Button { Content = "Cancel", IsCancel = true, Width = 80, Margin = new Thickness(4) };
            save.Click += Save_Click;
            StackPanel buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            buttons.Children.Add(save);
            buttons.Children.Add(cancel);
            StackPanel panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new Label { Content = "Discount" });
            panel.Children.Add(comboDiscount);
            panel.Children.Add(new Label { Content = "Preset" });
            panel.Children.Add(comboPreset);
            panel.Children.Add(new Label { Content = "Percent" });
            panel.Children.Add(textPercent);
            panel.Children.Add(buttons);
            Content = panel;
        }

        private void Save_Click(object sender, RoutedEventArgs e)
        {
            Preset preset = (Preset)comboPreset.SelectedItem;
            float percent = preset.Percent * 100;
            Discounts chosen = comboDiscount.SelectedItem as Discounts;
            if (chosen == null || (preset.ID == Guid.Empty && (!float.TryParse(textPercent.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out percent) || percent < 0 || percent > 100)))
            {
                MessageBox.Show(this, chosen == null ? "Please choose a discount." : "Please enter a percent from 0 to 100.", Title);
                return;
            }
            m_RDA.SaveClientDiscount(m_gClientID, m_gDiscountID == Guid.Empty ? chosen.DiscountID : m_gDiscountID, preset.ID, percent / 100f, chosen.DiscountID);
            DialogResult = true;
        }
    }
}
