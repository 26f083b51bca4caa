/*
 * Reads text entity data from the shared database by ObjectId. InsertionPoint opens the object as
 * DBText in a short read-only transaction, which is aborted, and copies its Position into a new
 * Point; the cast throws if the id refers to anything other than single-line text.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class Text : Entity
    {
        public Text(Entity ent):base(ent.ObjectId)
        {
               
        }
        public Text()
        {
        }

        public Point InsertionPoint
        {
            get
            {
                Point3d Pt;

                using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
                {
                    using (DBText dbTx = (DBText)Tx.GetObject(m_ObjectId, OpenMode.ForRead))
                    {
                        Pt = dbTx.Position;
                    }
                    Tx.Abort();
                }

                return new Point(Pt.X, Pt.Y, Pt.Z);

            }
        }


    }
}
