/*
 * Gives a select-all checkbox its three-state value from a list of call-size cells. The value is
 * true when all cells are selected, null (indeterminate) when only some are, and false when none
 * are. Checking the header never writes back to the cells.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
    public class CheckboxAllCheckedConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool? isHeaderChecked = false;

            if (value is List<CallSizeCell>)
            {
                var sizes = (value as List<CallSizeCell>);
                int numSelected = sizes.FindAll(c => c.IsSelected).Count;
                // An empty list matches 0 == 0 and shows as checked, while a value that is not a
                // List of CallSizeCell stays false.
                if (numSelected == sizes.Count)
                {
                    isHeaderChecked = true;
                }
                else if (numSelected > 0)
                {
                    isHeaderChecked = null;
                }
            }

            return isHeaderChecked;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}
