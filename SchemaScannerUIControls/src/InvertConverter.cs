using System.Globalization;
using System.Windows.Data;

namespace SchemaScannerUIControls
{
    /// <summary>
    /// Negates a double.
    /// </summary>
    public class InvertConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture) => -(double)value;

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => -(double)value;
    }
}
