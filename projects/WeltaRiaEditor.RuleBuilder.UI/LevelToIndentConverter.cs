using System;
using System.Windows.Data;
using System.Windows;
using System.Globalization;
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public class LevelToIndentConverter : IValueConverter
    {
        private const double c_IndentSize = 10.0;

        #region IValueConverter Members

        public object Convert(object o, Type type,
            object parameter, CultureInfo culture)
        {
            // Only the left margin grows; level 3 gives Thickness(30,0,0,0). o must be a boxed
            // int, or the cast throws.
            return new Thickness(((int)o)* c_IndentSize,0,0,0);
        }

        public object ConvertBack(object o, Type type,
            object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
        #endregion
    }
}
