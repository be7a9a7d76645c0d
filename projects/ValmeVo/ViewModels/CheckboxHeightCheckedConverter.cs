/*
 * Gives a row-header checkbox its three-state value. The first bound value is the call-size cell
 * list, and the second is the row index, read through its text. The value is true when all cells
 * in that row are selected, null when only some are, and false when none are or when the inputs
 * cannot be used.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
    public class CheckboxHeightCheckedConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            bool? isHeaderChecked = false;

            var sizes = values[0] as List<CallSizeCell>;
            int heightIndex = -1;
            // If the list is missing or the index text is not an integer, the header stays
            // unchecked.
            if ((sizes != null)
                && (Int32.TryParse(values[1].ToString(), out heightIndex)))
            {
                List<CallSizeCell> sizesByHeight = sizes.FindAll(c => c.Row == heightIndex);
                int numSelected = sizesByHeight.FindAll(c => c.IsSelected).Count;

                // A row index that matches no cells gives 0 == 0 and therefore shows as checked.
                if (numSelected == sizesByHeight.Count)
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

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            // One DoNothing is returned per bound value, so neither the cell list nor the index is
            // updated.
            return new object[] { Binding.DoNothing, Binding.DoNothing };
        }
    }
}
