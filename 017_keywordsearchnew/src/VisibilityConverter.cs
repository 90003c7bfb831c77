using System;
using System.Globalization;
using System.Windows.Data;

namespace keyword_search_new
{
    /// <summary>
    /// Shows a tree node by the models' own visibility, whose members match WPF's.
    /// </summary>
    public class VisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (System.Windows.Visibility)(int)(Models.Classification.Visibility)value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
