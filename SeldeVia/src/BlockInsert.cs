using System.Collections.Generic;
using System.Linq;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// A block reference; like Line and Text it shares the ObjectId of the Entity it is made from.
    /// </summary>
    public class BlockInsert : Entity
    {
        public BlockInsert()
        {
        }

        public BlockInsert(Entity ent) : base(ent.ObjectId)
        {
        }

        public string Name
        {
            get { return Read(ent => ((BlockReference)ent).Name); }
        }

        public Point InsertionPoint
        {
            get
            {
                Point3d Pt = Read(ent => ((BlockReference)ent).Position);
                return new Point(Pt.X, Pt.Y, Pt.Z);
            }
        }

        public bool HasAttributes
        {
            get { return Read(ent => ((BlockReference)ent).AttributeCollection.Count > 0); }
        }

        public Attributes GetAttributes()
        {
            return new Attributes(Read(ent => ((BlockReference)ent).AttributeCollection.Cast<ObjectId>().ToList()));
        }

        /// <summary>
        /// Adds the block's entities to model space where the reference shows them; nested block
        /// references keep their attributes. The reference itself stays until it is deleted.
        /// </summary>
        public void Explode()
        {
            Write(ent => ((BlockReference)ent).ExplodeToOwnerSpace());
        }

        /// <summary>
        /// Copies the reference, attributes included, into a grid of rows (along Y), columns (along X)
        /// and levels (along Z); the reference itself is the first cell. Negative distances go down.
        /// </summary>
        public void ArrayRectangular(int NumberOfRows, int NumberOfColumns, int NumberOfLevels, double DistBetweenRows, double DistBetweenColumns, double DistBetweenLevels)
        {
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockReference acBlkRef = (BlockReference)Tx.GetObject(m_ObjectId, OpenMode.ForRead))
                {
                    using (BlockTableRecord acBlkTblRec = (BlockTableRecord)Tx.GetObject(acBlkRef.OwnerId, OpenMode.ForWrite))
                    {
                        for (int Level = 0; Level < NumberOfLevels; Level++)
                        {
                            for (int Row = 0; Row < NumberOfRows; Row++)
                            {
                                for (int Column = 0; Column < NumberOfColumns; Column++)
                                {
                                    if (Level == 0 && Row == 0 && Column == 0)
                                        continue;

                                    Matrix3d Displacement = Matrix3d.Displacement(new Vector3d(Column * DistBetweenColumns, Row * DistBetweenRows, Level * DistBetweenLevels));
                                    BlockReference acCopy = (BlockReference)acBlkRef.GetTransformedCopy(Displacement);
                                    acBlkTblRec.AppendEntity(acCopy);
                                    Tx.AddNewlyCreatedDBObject(acCopy, true);

                                    foreach (ObjectId AttId in acBlkRef.AttributeCollection)
                                    {
                                        AttributeReference acAttRef = (AttributeReference)Tx.GetObject(AttId, OpenMode.ForRead);
                                        AttributeReference acAttCopy = (AttributeReference)acAttRef.GetTransformedCopy(Displacement);
                                        acCopy.AttributeCollection.AppendAttribute(acAttCopy);
                                        Tx.AddNewlyCreatedDBObject(acAttCopy, true);
                                    }
                                }
                            }
                        }
                    }
                }
                Tx.Commit();
            }
        }
    }
}
