/*
 * Exposes a schematic file path with its DPI, and two image formats.
 */
namespace SchemaScannerUIControls
{
    public interface ISchematicFileSource
    {
        public string File { get; }
        public int Dpi { get; }
    }
    public enum SchematicImageType
    {
        Png,
        Jpeg
    };
}
