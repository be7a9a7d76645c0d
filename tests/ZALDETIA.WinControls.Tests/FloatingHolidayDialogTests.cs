/*
 * Opens the floating holiday dialog and uses reflection to pick the last entry of its private
 * month combo box, which must be the current culture's name for December. It then runs the private
 * Apply, which must succeed and store month 12 in the selected floating holiday.
 */
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace ZALDETIA.WinControls.Tests
{
	public class FloatingHolidayDialogTests
	{
		[Fact]
		public void TheLastMonthOfferedForAFloatingHolidayIsDecember()
		{
			using (FloatingHolidaySelectionDialog dialog = new FloatingHolidaySelectionDialog())
			{
				dialog.Initialize(null, null);
				ComboBox month = (ComboBox)typeof(FloatingHolidaySelectionDialog).GetField("cboMonth", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(dialog);
				month.SelectedIndex = month.Items.Count - 1;
				Assert.Equal(CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(12), month.SelectedItem);

				Assert.True((bool)typeof(FloatingHolidaySelectionDialog).GetMethod("Apply", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(dialog, null));
				Assert.Equal(12, dialog.SelectedFloatingHoliday.Month);
			}
		}
	}
}
