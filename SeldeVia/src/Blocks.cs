using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// The block definitions of the active document.
    /// </summary>
    public class Blocks
    {
        private odaOBJ objCAD = odaOBJ.Instance;

        public bool ExistName(string BlockName)
        {
            bool Exists;
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockTable acBlkTbl = (BlockTable)Tx.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    Exists = acBlkTbl.Has(BlockName);
                }
                Tx.Abort();
            }
            return Exists;
        }
    }
}
