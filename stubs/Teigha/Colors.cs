// Stand-in for the Teigha drawing SDK (see Database.cs): layer colours as colour index numbers.
namespace Teigha.Colors
{
    public sealed class Color
    {
        private Color(short colorIndex) { ColorIndex = colorIndex; }

        /// <summary>1 red, 2 yellow, 3 green, 4 cyan, 5 blue, 6 magenta, 7 black on paper; others grey.</summary>
        public short ColorIndex { get; }

        public static Color FromColorIndex(short colorIndex) => new Color(colorIndex);

        internal string PdfRgb => ColorIndex switch
        {
            1 => "1 0 0",
            2 => "1 1 0",
            3 => "0 1 0",
            4 => "0 1 1",
            5 => "0 0 1",
            6 => "1 0 1",
            7 => "0 0 0",
            _ => "0.5 0.5 0.5"
        };
    }
}
