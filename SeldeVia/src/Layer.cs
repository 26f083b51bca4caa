using System;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// A layer of the shared drawing database, bound to its record when made; a name or index
    /// that finds no layer leaves it unbound, which IsValid tells.
    /// </summary>
    public class Layer
    {
        private odaOBJ objCAD = odaOBJ.Instance;
        private ObjectId m_ObjectId;
        private string m_Name;

        public Layer(string layerName)
        {
            m_Name = layerName;
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (LayerTable acLyrTbl = (LayerTable)Tx.GetObject(objCAD.Database.LayerTableId, OpenMode.ForRead))
                {
                    if (acLyrTbl.Has(layerName))
                        m_ObjectId = acLyrTbl[layerName];
                }
                Tx.Abort();
            }
        }

        /// <summary>
        /// One-based, in the table's iteration order, the order of Layers.GetList.
        /// </summary>
        public Layer(int layerIndex)
        {
            int i = 0;
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (LayerTable acLyrTbl = (LayerTable)Tx.GetObject(objCAD.Database.LayerTableId, OpenMode.ForRead))
                {
                    foreach (ObjectId Id in acLyrTbl)
                    {
                        i = i + 1;
                        if (i == layerIndex)
                        {
                            m_ObjectId = Id;
                            using (LayerTableRecord acLyrTblRec = (LayerTableRecord)Tx.GetObject(Id, OpenMode.ForRead))
                            {
                                m_Name = acLyrTblRec.Name;
                            }
                        }
                    }
                }
                Tx.Abort();
            }
        }

        internal ObjectId ObjectId
        {
            get { return m_ObjectId; }
        }

        public bool IsValid()
        {
            return m_ObjectId.IsValid && !m_ObjectId.IsErased;
        }

        public string Name
        {
            get { return m_Name; }
        }

        public bool Freeze
        {
            get { return Read(acLyrTblRec => acLyrTblRec.IsFrozen); }
            set { Write(acLyrTblRec => acLyrTblRec.IsFrozen = value); }
        }

        public bool LayerOn
        {
            set { Write(acLyrTblRec => acLyrTblRec.IsOff = !value); }
        }

        /// <summary>
        /// Opens the layer's record for read in a transaction of its own and returns what Get reads.
        /// </summary>
        private T Read<T>(Func<LayerTableRecord, T> Get)
        {
            T Value;
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (LayerTableRecord acLyrTblRec = (LayerTableRecord)Tx.GetObject(m_ObjectId, OpenMode.ForRead))
                {
                    Value = Get(acLyrTblRec);
                }
                Tx.Abort();
            }
            return Value;
        }

        /// <summary>
        /// Opens the layer's record for write in a transaction of its own, lets Change edit it and commits.
        /// </summary>
        private void Write(Action<LayerTableRecord> Change)
        {
            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (LayerTableRecord acLyrTblRec = (LayerTableRecord)Tx.GetObject(m_ObjectId, OpenMode.ForWrite))
                {
                    Change(acLyrTblRec);
                }
                Tx.Commit();
            }
        }
    }
}
