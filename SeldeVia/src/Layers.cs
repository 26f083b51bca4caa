/*
 * Wraps the layer table of the shared drawing database held by the odaOBJ singleton. Each member
 * opens its own short transaction, reads or writes the layer table, and commits, so nothing is
 * cached between calls. Layer wrappers are built from a name or an index, and Add uses their
 * IsValid result to decide whether a new table record is needed.
 */
using System.Collections.Generic;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class Layers
    {
        /// <summary>
        /// Every Layers instance uses the one process-wide odaOBJ, so its Database has to be
        /// assigned before any member here runs.
        /// </summary>
        private odaOBJ objCAD = odaOBJ.Instance;

        public int Count
        {
            get
            {
                // Counts by walking the table's enumerator, one ObjectId per layer record; the
                // table is only read, so the commit just ends the transaction.
                int Cnt = 0;
                using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
                {
                    using (LayerTable acTable = (LayerTable)AcTransaction.GetObject(objCAD.Database.LayerTableId, OpenMode.ForRead, false))
                    {
                        foreach (ObjectId acObjId in acTable)
                        {
                            Cnt = Cnt + 1;
                        }
                    }
                    AcTransaction.Commit();
                }
                return Cnt;
            }
        }

        public Layer Item(string layerName)
        {
            return new Layer(layerName);
        }

        public Layer Item(int layerIndex)
        {
            return new Layer(layerIndex);
        }

        public Layer Add(string Name)
        {
            // Add does nothing to the table when a layer of that name already reports valid; the
            // existing wrapper is returned, so calling Add twice with one name creates one layer.
            Layer Lay = new Layer(Name);

            if(!Lay.IsValid())
            {
                using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
                {
                    using (LayerTable acLyrTbl = (LayerTable)AcTransaction.GetObject(objCAD.Database.LayerTableId, OpenMode.ForWrite, false))
                    {
                        using (LayerTableRecord acLyrTblRec = new LayerTableRecord())
                        {
                            acLyrTblRec.Name = Name;
                            acLyrTbl.Add(acLyrTblRec);
                        }
                    }
                    AcTransaction.Commit();
                }

                // The wrapper is rebuilt after the commit so that IsValid and the other Layer
                // members see the record that now exists.
                Lay = new Layer(Name);
            }

            return Lay;
        }

        public List<string> GetList()
        {
            List<string> list = new List<string>();

            using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (LayerTable acTable = (LayerTable)AcTransaction.GetObject(objCAD.Database.LayerTableId, OpenMode.ForRead, false))
                {
                    // Names come back in the table's enumeration order, one entry per record.
                    foreach (ObjectId acObjId in acTable)
                    {
                        using (LayerTableRecord acLyrTblRec=(LayerTableRecord)AcTransaction.GetObject(acObjId, OpenMode.ForRead))
                        {
                            list.Add(acLyrTblRec.Name);
                        }
                    }
                }
                AcTransaction.Commit();
            }

            return list;
        }



    }
}
