/*
 * Code-behind for a discount detail form that finds its named controls in the visual tree once the
 * view loads, wires keyboard and focus handlers to them, and keeps the form usable from the
 * keyboard. Enter on radio buttons and buttons is turned into the same Click or Checked events a
 * mouse would raise. The percent box is checked for a number whenever it loses keyboard focus, and
 * the Save button is enabled or disabled by that check. A static event from the discount list
 * moves focus to the discount combo box when a new discount is started.
 */
using TormeVex;
using TormeVex.WPF;
using ZALDETIA.CommonUI.Common;
using System;
using System.Linq;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ObbeLor.Views
{
	/// <summary>
	/// Interaction logic for DiscountDetailsView.xaml
	/// </summary>
	public partial class DiscountDetailsView : System.Windows.Controls.UserControl
	{
		/// <summary>
		/// These three are cached in Loaded by searching the tree; they stay null before Loaded and
		/// when no control of that name and type is found.
		/// </summary>
		ListView oLsvEffectiveDates;
		RadioButton oRdoUsePresetDiscount;
		RadioButton oRdoUsePercentDiscount;

		public DiscountDetailsView()
		{
			this.InitializeComponent();
			// Detaching on Unloaded matters because a static event keeps every subscribed view
			// reachable and calling NewDiscount after the view is gone.
			this.Unloaded += (s, e) => { DiscountListView.OnNewDiscount -= NewDiscount; };
		}

		private void DiscountDetailView_Loaded(object sender, RoutedEventArgs e)
		{
			TextBox oTxtPercent = FindFirstVisualChild<TextBox>(cntDiscountDetails, "txtDiscountPercent");
			oRdoUsePresetDiscount = FindFirstVisualChild<RadioButton>(cntDiscountDetails, "rdoUsePresetDiscount");
			oRdoUsePercentDiscount = FindFirstVisualChild<RadioButton>(cntDiscountDetails, "rdoUsePercentDiscount");
			oLsvEffectiveDates = FindFirstVisualChild<ListView>(cntDiscountDetails, "lsvEffectiveDates") as ListView;

			if (oTxtPercent != null)
				oTxtPercent.LostKeyboardFocus += TextBox_LostKeyboardFocusRaiseLostFocus;
			
			if (oRdoUsePresetDiscount != null)
			{
				oRdoUsePresetDiscount.KeyDown += rdokUsePresetDiscount_KeyDown;
				oRdoUsePresetDiscount.Click += rdokUsePresetDiscount_Click;
			}

			if (oRdoUsePercentDiscount != null)
			{
				oRdoUsePercentDiscount.KeyDown += rdokUsePercentDiscount_KeyDown;
				oRdoUsePercentDiscount.Click += rdoUsePercentDiscount_Click;
			}

			if (oLsvEffectiveDates != null)
				oLsvEffectiveDates.KeyDown += lsvEffectiveDates_KeyDown;

			// The handler is detached before it is attached on every Loaded, and detached again
			// on Unloaded, so a view that loads more than once subscribes only once.
			DiscountListView.OnNewDiscount -= NewDiscount;
			DiscountListView.OnNewDiscount += NewDiscount;
		}

		/// <summary>
		/// Depth-first search that checks each child's type and Name before descending into it, so
		/// the first match in tree order wins; returns null when nothing matches.
		/// </summary>
		public T FindFirstVisualChild<T>(DependencyObject obj, string childName) where T : DependencyObject
		{

			for (int i = 0; i < VisualTreeHelper.GetChildrenCount(obj); i++)
			{

				DependencyObject child = VisualTreeHelper.GetChild(obj, i);

				if (child != null && child is T && child.GetValue(System.Windows.FrameworkElement.NameProperty).ToString() == childName)
				{
					return (T)child;
				}

				T childItem = FindFirstVisualChild<T>(child, childName);

				if (childItem != null) return childItem;
			}

			return null;
		}


		void NewDiscount()
		{
			// Runs when the list raises OnNewDiscount and moves the cursor straight to the
			// available-discounts combo box.
			ComboBox cmbAvailDisc = FindFirstVisualChild<ComboBox>(cntDiscountDetails, "cmbAvailableDiscounts") as ComboBox;

			if (cmbAvailDisc != null)
				cmbAvailDisc.Focus();
		}

		/// <summary>
		/// Returns the percent text with any "%" removed, for example "15%" becomes "15"; a lone
		/// "%" is returned unchanged because of the length check.
		/// </summary>
		public string ValidateDiscount()
		{
			ClickSelectableTextBoxWPF txtBoxPercent = (ClickSelectableTextBoxWPF)FindFirstVisualChild<ClickSelectableTextBoxWPF>(cntDiscountDetails, "txtDiscountPercent");

			string stxtPercentValue = txtBoxPercent.Text;

			if (txtBoxPercent.Text.Length > 1 && txtBoxPercent.Text.Contains("%"))
				stxtPercentValue = stxtPercentValue.Replace("%", "");

            return stxtPercentValue;
		}

		private void lsvEffectiveDates_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				// Enter with nothing selected marks the first entry by setting IsSelected on its
				// data item, which must be a ClientDiscountEffectiveDate for the cast.
				if (oLsvEffectiveDates != null
					&& oLsvEffectiveDates.Items != null
					&& oLsvEffectiveDates.Items.Count > 0
					&& oLsvEffectiveDates.SelectedItem == null)
				{
					((ClientDiscountEffectiveDate)oLsvEffectiveDates.Items[0]).IsSelected = true;
				}
			}
		}

		private void rdokUsePresetDiscount_Click(object sender, RoutedEventArgs e)
		{
			ComboBox cmbPresDisc = FindFirstVisualChild<ComboBox>(cntDiscountDetails, "cmbPresetDiscounts");

			if (cmbPresDisc != null)
			{
				if (oRdoUsePresetDiscount.IsChecked == true)
					cmbPresDisc.Focus();
			}
		}

		private void rdoUsePercentDiscount_Click(object sender, RoutedEventArgs e)
		{
			ClickSelectableTextBoxWPF txtDiscPerc = FindFirstVisualChild<ClickSelectableTextBoxWPF>(cntDiscountDetails, "txtDiscountPercent");

			if (txtDiscPerc != null)
			{
				if (oRdoUsePercentDiscount.IsChecked == true)
				{
					// A new discount gets the default percent from resources before focusing;
					// DataContext must be the discount detail view model here.
					if (((ViewModels.CALRILINDiscountDetailViewModel)this.DataContext).IsNewDiscount())
						txtDiscPerc.Text = ObbeLor.Resources.Strings.DiscountDefaultPercent;
					
					txtDiscPerc.Focus();
				}
			}
		}

		private void TextBox_LostKeyboardFocusRaiseLostFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs e)
		{
			PercentDiscountValidation();

			UIElement el = sender as UIElement;

			if (el != null)
			{
				// Raising LostFocus by hand lets anything listening to that event on the box run
				// whenever keyboard focus leaves it.
				el.RaiseEvent(new RoutedEventArgs(UIElement.LostFocusEvent));
			}
		}

		private void rdokUsePresetDiscount_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				RadioButton rdoUsePresetDiscount = sender as RadioButton;

				// Checking the button and then raising Click sends Enter through the same Click
				// handler a mouse click uses, so focus moves to the matching input.
				rdoUsePresetDiscount.IsChecked = true;
				rdoUsePresetDiscount.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, rdoUsePresetDiscount));
			}
		}

		private void rdokUsePercentDiscount_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				RadioButton rdoUsePresetDiscount = sender as RadioButton;

				rdoUsePresetDiscount.IsChecked = true;
				rdoUsePresetDiscount.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, rdoUsePresetDiscount));
			}
		}

		private void btnSave_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				btnSave.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, btnSave));
			}
		}

		private void btnCancel_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				btnCancel.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, btnCancel));
			}
		}

		private void rdoClient_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				rdoClient.IsChecked = true;
				// CheckedEvent is raised here instead of Click so that the Checked handlers below
				// update the company controls.
				rdoClient.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ToggleButton.CheckedEvent, rdoClient));
			}
		}

		private void rdoCompany_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
		{
			if (e.Key == System.Windows.Input.Key.Enter || e.Key == System.Windows.Input.Key.Return)
			{
				rdoCompany.IsChecked = true;
				rdoCompany.RaiseEvent(new RoutedEventArgs(System.Windows.Controls.Primitives.ToggleButton.CheckedEvent, rdoCompany));
			}
		}

		private void rdoCompany_Checked(object sender, RoutedEventArgs e)
		{
			if (rdoCompany.IsChecked == true)
			{
				// Choosing the company option enables the company combo box and the search box;
				// choosing the client option disables both.
				cbCompany.IsEnabled = true;
				textBoxSearch.IsEnabled = true;
			}
		}

		private void rdoClient_Checked(object sender, RoutedEventArgs e)
		{
			if (rdoClient.IsChecked == true)
			{
				cbCompany.IsEnabled = false;
				textBoxSearch.IsEnabled = false;
			}
		}

		private void PercentDiscountValidation()
		{
			ClickSelectableTextBoxWPF txtBoxPercent = (ClickSelectableTextBoxWPF)FindFirstVisualChild<ClickSelectableTextBoxWPF>(cntDiscountDetails, "txtDiscountPercent");

			if (txtBoxPercent == null)
				return;

			// The check applies only while the percent option is chosen, so a preset discount
			// never blocks Save.
			if (oRdoUsePercentDiscount.IsChecked != true)
				return;

			Int32 oTestInt;

			// Text passes with at most one dot and digits left once dots and "%" are stripped and
			// it fits an Int32: "12.5%" becomes "125" and passes, "1.2.3" fails on the dot count,
			// and "abc" fails to parse.
			if (txtBoxPercent.Text.Count(c => c == '.') > 1 || !Int32.TryParse(txtBoxPercent.Text.Replace(".", "").Replace("%", ""), out oTestInt))
			{
				System.Windows.MessageBox.Show("Only whole or decimal numbers are allowed", "Discount Percentage");
				// Save stays disabled until a later focus change sees valid text.
				btnSave.IsEnabled = false;
				return;
			}

			btnSave.IsEnabled = true;
		}
	}
}
