namespace SchemaScannerUIControls
{
    /// <summary>
    /// An image file scanned at <see cref="Dpi"/>.
    /// </summary>
    public class ImageSchematicFileSource : ISchematicFileSource
    {
        public ImageSchematicFileSource(string file, int dpi)
        {
            File = file;
            Dpi = dpi;
        }

        public string File { get; }
        public int Dpi { get; }
    }
}
