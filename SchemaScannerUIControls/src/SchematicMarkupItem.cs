using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace SchemaScannerUIControls
{
    /// <summary>
    /// A markup box over the schematic, in item units (see <see cref="SchematicMarkupUC.ItemPointToMMRatio"/>).
    /// </summary>
    public class SchematicMarkupItem : INotifyPropertyChanged
    {
        private double x;
        private double y;
        private double width;
        private double height;

        public double X { get => x; set => Set(ref x, value); }
        public double Y { get => y; set => Set(ref y, value); }
        public double Width { get => width; set => Set(ref width, value); }
        public double Height { get => height; set => Set(ref height, value); }

        public event PropertyChangedEventHandler? PropertyChanged;

        private void Set(ref double field, double value, [CallerMemberName] string propertyName = "")
        {
            if (field == value)
                return;
            field = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
