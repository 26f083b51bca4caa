namespace SchemaScannerUIControls
{
    /// <summary>
    /// A page of a PDF file, rendered at <see cref="Dpi"/>.
    /// </summary>
    public class PDFSchematicFileSource : ISchematicFileSource
    {
        public PDFSchematicFileSource(string file, int page, int dpi)
        {
            File = file;
            Page = page;
            Dpi = dpi;
        }

        public string File { get; }
        /// <summary>
        /// Zero-based page index.
        /// </summary>
        public int Page { get; }
        public int Dpi { get; }
    }
}
