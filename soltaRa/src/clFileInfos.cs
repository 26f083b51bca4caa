/*
 * Pairs a file name with its sheet type, one record per entry.
 */
namespace soltaRa
{
    class clFileInfos
    {
        public SheetManagerType FileType;
        public string FileName = "";
    }
}
