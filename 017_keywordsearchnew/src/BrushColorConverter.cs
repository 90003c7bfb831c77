/*
 * Turns a descendants-checked state into a brush for one-way WPF binding: blue for None, black for
 * every other state.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using Models.Classification;

namespace keyword_search_new
{
    public class BrushColorConverter:IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value must be a boxed EDescendantsChecked; any other type, or null, makes the
            // unboxing cast throw.
            if ((ClassificationItemModel.EDescendantsChecked) value !=
                ClassificationItemModel.EDescendantsChecked.None)
                return new SolidColorBrush(Colors.Black);
            else
                return new SolidColorBrush(Color.FromArgb(255, 48, 126, 233));
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
