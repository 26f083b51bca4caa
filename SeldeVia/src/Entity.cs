using System;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// Wraps an entity of the shared drawing database by its ObjectId; every call opens its own
    /// transaction, so the wrapper always shows what is stored.
    /// </summary>
    public class Entity
    {
        protected odaOBJ objCAD = odaOBJ.Instance;
        protected ObjectId m_ObjectId;

        public Entity()
        {
        }

        public Entity(ObjectId Id)
        {
            m_ObjectId = Id;
        }

        public ObjectId ObjectId
        {
            get { return m_ObjectId; }
            set { m_ObjectId = value; }
        }

        /// <summary>
        /// The DXF name of the entity's kind: "INSERT", "TEXT", "LINE", "ATTRIBUTE"...
        /// </summary>
        public string EntityName
        {
            get { return m_ObjectId.ObjectClass.DxfName; }
        }

        public string Layer
        {
            get { return Read(ent => ent.Layer); }
            set { Write(ent => ent.Layer = value); }
        }

        public void Delete()
        {
            Write(ent => ent.Erase());
        }

        /// <summary>
        /// Moves by the difference of the two points, so Move(p, p) leaves the entity in place.
        /// </summary>
        public void Move(Point FromPoint, Point ToPoint)
        {
            Vector3d Displacement = new Vector3d(ToPoint.x - FromPoint.x, ToPoint.y - FromPoint.y, ToPoint.z - FromPoint.z);
            Write(ent => ent.TransformBy(Matrix3d.Displacement(Displacement)));
        }

        public void GetBoundingBox(ref Point MinPoint, ref Point MaxPoint)
        {
            Extents3d Ext = Read(ent => ent.GeometricExtents);
            MinPoint = new Point(Ext.MinPoint.X, Ext.MinPoint.Y, Ext.MinPoint.Z);
            MaxPoint = new Point(Ext.MaxPoint.X, Ext.MaxPoint.Y, Ext.MaxPoint.Z);
        }

        /// <summary>
        /// Replaces the entity's extended data with the pairs DataType[i], Data[i], after registering
        /// appName; the data should start with 1001 and appName. A Point (codes 1010...) is stored as
        /// a 3D point.
        /// </summary>
        public void SetXData(int[] DataType, object[] Data, string appName)
        {
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (RegAppTable acRegAppTbl = (RegAppTable)Tx.GetObject(objCAD.Database.RegAppTableId, OpenMode.ForWrite))
                {
                    if (!acRegAppTbl.Has(appName))
                    {
                        using (RegAppTableRecord acRegAppTblRec = new RegAppTableRecord())
                        {
                            acRegAppTblRec.Name = appName;
                            acRegAppTbl.Add(acRegAppTblRec);
                            Tx.AddNewlyCreatedDBObject(acRegAppTblRec, true);
                        }
                    }
                }

                using (ResultBuffer Rb = new ResultBuffer())
                {
                    for (int i = 0; i < DataType.Length; i++)
                    {
                        Point Pt = Data[i] as Point;
                        Rb.Add(new TypedValue(DataType[i], Pt != null ? new Point3d(Pt.x, Pt.y, Pt.z) : Data[i]));
                    }
                    using (Teigha.DatabaseServices.Entity ent = (Teigha.DatabaseServices.Entity)Tx.GetObject(m_ObjectId, OpenMode.ForWrite))
                    {
                        ent.XData = Rb;
                    }
                }
                Tx.Commit();
            }
        }

        /// <summary>
        /// Opens the entity for read in a transaction of its own and returns what Get reads.
        /// </summary>
        protected T Read<T>(Func<Teigha.DatabaseServices.Entity, T> Get)
        {
            T Value;
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (Teigha.DatabaseServices.Entity ent = (Teigha.DatabaseServices.Entity)Tx.GetObject(m_ObjectId, OpenMode.ForRead))
                {
                    Value = Get(ent);
                }
                Tx.Abort();
            }
            return Value;
        }

        /// <summary>
        /// Opens the entity for write in a transaction of its own, lets Change edit it and commits.
        /// </summary>
        protected void Write(Action<Teigha.DatabaseServices.Entity> Change)
        {
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (Teigha.DatabaseServices.Entity ent = (Teigha.DatabaseServices.Entity)Tx.GetObject(m_ObjectId, OpenMode.ForWrite))
                {
                    Change(ent);
                }
                Tx.Commit();
            }
        }
    }
}
