using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace ZALDETIA.Controls.LineItemControl {
  /// <summary>Binds a column width (GridLength) to a double property such as MaxHeight.</summary>
  public class GridLengthToDoubleConvertor : IValueConverter {
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
      return ((GridLength)value).Value;
    }

    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
      return new GridLength((double)value);
    }
  }
}
