/*
 * Turns a boxed int level into a Thickness with a negative left margin and an equal positive right
 * margin, so level 2 gives Thickness(-20,0,20,0). A non-int value makes the cast throw, and
 * ConvertBack always throws.
 */
using System;
using System.Windows.Data;
using System.Windows;
using System.Globalization;

namespace WeltaRiaEditor.RuleBuilder.UI
{
    public class LevelToIndentFixupConverter : IValueConverter
    {
        private const double c_IndentSize = -10.0;

        #region IValueConverter Members

        public object Convert(object o, Type type,
            object parameter, CultureInfo culture)
        {
            return new Thickness(((int)o) * c_IndentSize, 0
                , -((int)o) * c_IndentSize, 0);
        }

        public object ConvertBack(object o, Type type,
            object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
