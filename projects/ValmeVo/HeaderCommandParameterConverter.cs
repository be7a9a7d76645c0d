// The call size grid's header check boxes hand their command a header's index and its new check
// state together (ValmeVo's SelectWidth/SelectHeight read an object[] of the two); no XAML came with them,
// so the view written here packs them with this converter.
using System;
using System.Globalization;
using System.Windows.Data;

namespace ValmeVo.Views
{
    public class HeaderCommandParameterConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            return values.Clone();
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return new[] { Binding.DoNothing, Binding.DoNothing };
        }
    }
}
