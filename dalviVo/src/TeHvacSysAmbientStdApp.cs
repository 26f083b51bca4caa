/*
 * Lists standard application entries, each a positional record of six strings for a file name,
 * tree family, descriptions and documents.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public record TeHvacSysAmbientStdApp(string FileName, string TreeFamily, string Description,
        string TypicalSch, string LogicheDoc, string DescriptionISO52120);

    public class TtHvacSysAmbientStdApp : List<TeHvacSysAmbientStdApp>
    {
        public TtHvacSysAmbientStdApp() : base()
        { }
    }
}
