/*
 * Gives a column-header checkbox its three-state value. The first bound value is the call-size
 * cell list, and the second is the column index, parsed from its text. The result is true when
 * every cell in that column is selected, null when only part of it is, and false when none are or
 * when the inputs are unusable.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
    public class CheckboxWidthCheckedConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            bool? isHeaderChecked = false;

            var sizes = values[0] as List<CallSizeCell>;
            int widthIndex = -1;
            // If the cell list is missing or the index text does not parse as an integer, the
            // result stays false.
            if ((sizes != null)
                && (Int32.TryParse(values[1].ToString(), out widthIndex)))
            {
                List<CallSizeCell> sizesByWidth = sizes.FindAll(c => c.Column == widthIndex);
                int numSelected = sizesByWidth.FindAll(c => c.IsSelected).Count;

                // A column index with no matching cells also satisfies 0 == 0 and shows as
                // checked.
                if (numSelected == sizesByWidth.Count)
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
            // Both bindings get DoNothing, so clicking the header changes neither the cells nor
            // the column index.
            return new object[] { Binding.DoNothing, Binding.DoNothing };
        }
    }
}
