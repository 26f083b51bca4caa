/*
 * Adds lines and block references to the model-space block of the shared drawing database and
 * reads entities back by position. Each member finds the model-space record through the block
 * table inside its own transaction and returns lightweight wrappers (Line, BlockInsert, Entity)
 * that hold only an ObjectId, so later calls reopen the object by id. InsertBlock first looks in
 * the block table for a definition named after the file and imports the file only when none is
 * found. Item and Count both enumerate the model-space record, so an index stays meaningful only
 * while nothing is added or erased between calls.
 */
using System;
using System.Linq;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;


namespace SeldeVia
{
    public class ModelSpace
    {
        private odaOBJ objCAD = odaOBJ.Instance;



        /// <summary>
        /// Returns a wrapper of the line stored in model space.
        /// </summary>
        public Line AddLine(Point start, Point end)
        {
            // The wrapper starts empty and gets its ObjectId only once the line is appended to
            // model space.
            Line Lne = new Line();

            using (Transaction acTrans = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockTable acBlkTbl = (BlockTable)acTrans.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    // The model-space record is looked up by its well-known name in the block
                    // table, then opened for write so entities can be appended.
                    ObjectId acBlkTblRecId = acBlkTbl[BlockTableRecord.ModelSpace];
                    using (BlockTableRecord acBlkTblRec = (BlockTableRecord)acTrans.GetObject(acBlkTblRecId, OpenMode.ForWrite))
                    {
                        // Coordinates are copied field by field from the library's Point into
                        // Teigha Point3d values.
                        Point3d strt = new Point3d(start.x, start.y, start.z);
                        Point3d ed = new Point3d(end.x, end.y, end.z);

                        Teigha.DatabaseServices.Line acLine = new Teigha.DatabaseServices.Line();
                        // Layer, color and the other common properties take the database's current
                        // defaults before the entity is appended.
                        acLine.SetDatabaseDefaults(objCAD.Database);

                        // AppendEntity returns the ObjectId the returned wrapper keeps; start and
                        // end points are assigned afterwards, before the commit.
                        Lne.ObjectId = acBlkTblRec.AppendEntity(acLine);
                        acLine.StartPoint = strt;
                        acLine.EndPoint = ed;
                        acLine.Dispose();
                    }
                }
                acTrans.Commit();
            }

            return Lne;
        }

        /// <summary>
        /// Places a reference to a block in model space at InsertionPoint, scaled per axis and
        /// rotated by Rotation in radians, the unit BlockReference uses. BlockName is a file path,
        /// while the block definition is looked up and, if needed, created under the file name
        /// without its extension.
        /// </summary>
        public BlockInsert InsertBlock(Point InsertionPoint, string BlockName, double XScale = 1.0, double YScale = 1.0, double ZScale = 1.0, double Rotation = 0.0)
        {
            ObjectId BlkId;

            string BlockLayer = "";
            Point3d InsPoint = new Point3d(InsertionPoint.x, InsertionPoint.y, InsertionPoint.z);

            BlockInsert Blk = new BlockInsert();

            // For example, parts/Valve.dwg gives the definition name Valve.
            BlockLayer = System.IO.Path.GetFileNameWithoutExtension(BlockName);


            // This first transaction only reads the block table to find an existing definition,
            // and it is aborted because nothing changes.
            using (Transaction Txs = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockTable bt1 = (BlockTable)Txs.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    BlkId = bt1[BlockLayer];
                }
                Txs.Abort();
            }


            using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
            {

                using (BlockTable acBlkTbl = (BlockTable)AcTransaction.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    ObjectId acBlkTblRecId = acBlkTbl[BlockTableRecord.ModelSpace];
                    using (BlockTableRecord acBlkTblRec = (BlockTableRecord)AcTransaction.GetObject(acBlkTblRecId, OpenMode.ForWrite))
                    {

                        // A scratch Database is created without default drawing contents; it is
                        // read only when the block has to be imported, and the using block
                        // disposes it in either case.
                        using (Database db = new Teigha.DatabaseServices.Database(false, false))
                        {

                            // An invalid BlkId is taken to mean no definition of that name exists
                            // yet.
                            if (!BlkId.IsValid)
                            {

                                // The whole file is read, and Insert copies it into the current
                                // database as a new block definition named BlockLayer, returning
                                // that definition's id.
                                db.ReadDwgFile(BlockName, FileOpenMode.OpenForReadAndAllShare, false, "", false);

                                BlkId = objCAD.Database.Insert(BlockLayer, db, true);
                            }

                            // The definition is opened to learn whether it carries attribute
                            // definitions.
                            BlockTableRecord block = (BlockTableRecord)AcTransaction.GetObject(BlkId, OpenMode.ForRead);

                            using (BlockReference acBlkRef = new BlockReference(InsPoint, BlkId))
                            {
                                // Scale and rotation are set before appending so the
                                // BlockTransform used for the attributes below already includes
                                // them.
                                acBlkRef.ScaleFactors = new Scale3d(XScale, YScale, ZScale);
                                acBlkRef.Rotation = Rotation;
                                Blk.ObjectId = acBlkTblRec.AppendEntity(acBlkRef);
                                // Registering the reference with the transaction makes the commit
                                // store it.
                                AcTransaction.AddNewlyCreatedDBObject(acBlkRef, true);

                                // Each non-constant attribute definition becomes an
                                // AttributeReference on the new insert, placed by transforming the
                                // definition's position through the reference's BlockTransform and
                                // seeded with the definition's default text. Constant attributes
                                // are skipped because their value is kept in the definition.
                                if (block.HasAttributeDefinitions == true)
                                {
                                    foreach (ObjectId id in block)
                                    {
                                        using (DBObject obj = AcTransaction.GetObject(id, OpenMode.ForRead))
                                        {
                                            AttributeDefinition AttDef = obj as AttributeDefinition;
                                            if (AttDef != null)
                                            {
                                                if (!AttDef.Constant)
                                                {
                                                    AttributeReference acAttRef = new AttributeReference();
                                                    acAttRef.SetAttributeFromBlock(AttDef, acBlkRef.BlockTransform);
                                                    acAttRef.Position = AttDef.Position.TransformBy(acBlkRef.BlockTransform);
                                                    acAttRef.TextString = AttDef.TextString;
                                                    acBlkRef.AttributeCollection.AppendAttribute(acAttRef);
                                                    AcTransaction.AddNewlyCreatedDBObject(acAttRef, true);
                                                }
                                            }
                                        }
                                    }
                                }

                                    
                            }


 
                        }
                    }
                }
                AcTransaction.Commit();
            }


            // Only the ObjectId is set on the returned wrapper.
            return Blk;

        }

        /// <summary>
        /// Counts by enumerating every ObjectId in the model-space record; since this only reads,
        /// the transaction is disposed on return without a commit, which discards it.
        /// </summary>
        public int Count
        {
            get
            {
                using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
                {
                    using (BlockTable acBlkTbl = (BlockTable)AcTransaction.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                    {
                        ObjectId acBlkTblRecId = acBlkTbl[BlockTableRecord.ModelSpace];
                        using (BlockTableRecord acBlkTblRec = (BlockTableRecord)acBlkTblRecId.GetObject(OpenMode.ForRead))
                        {
                            return (from Teigha.DatabaseServices.ObjectId objId in acBlkTblRec select objId).Count();
                        }
                    }
                }
            }
        }
       
        /// <summary>
        /// The index is one-based: Item(1) is the first entity in model-space enumeration order and
        /// Item(Count) the last, while 0 or anything past Count makes ElementAt throw.
        /// </summary>
        public Entity Item(int index)
        {
            Entity Ent = null;

            index = index - 1;

            using (Transaction AcTransaction = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockTable acBlkTbl = (BlockTable)AcTransaction.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    ObjectId acBlkTblRecId = acBlkTbl[BlockTableRecord.ModelSpace];
                    using (BlockTableRecord acBlkTblRec = (BlockTableRecord)acBlkTblRecId.GetObject(OpenMode.ForRead))
                    {

                        // The id sequence is enumerated again on every call, so looping Item(1) to
                        // Item(Count) walks the record once per item.
                        Ent = new Entity((from Teigha.DatabaseServices.ObjectId objId in acBlkTblRec select objId).ElementAt(index));
                    }

                }
                AcTransaction.Abort();
            }

            return Ent;
        }


    }
}
