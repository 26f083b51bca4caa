/*
 * Holds a TElColData with two integers, level and progId, all set by the constructor.
 */
namespace dalviVo
{
    public class ColMarkInfo
    {
        public TElColData col;
        public int level;
        public int progId;


        public ColMarkInfo(TElColData _col, int _level, int _progId)
        {
            col = _col;
            level = _level;
            progId = _progId;
        }
    }
}
