/*
 * Collects model-space entities into an in-memory list by window geometry and by simple DXF-style
 * filter codes. Select walks the model-space record, skips vertex and attribute objects,
 * classifies each entity against the window with GetRelationType, which compares bounding boxes,
 * and keeps it when filterOk accepts every filter. Results pile up in m_ObjectsList across Select
 * calls until Clear is called, and are read back one-based through Item and Count. Entities are
 * stored as ObjectId wrappers, so their data is read again from the database when used.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public enum SelectionSetType
    {
        vicSelectionSetAll=0,
        vicSelectionSetInsideWindow=1,
        vicSelectionSetCrossingWindow =2
    }


    public class SelectionSet
    {
        /// <summary>
        /// Classifies a point or a bounding box against the selection window.
        /// </summary>
        private enum RelationType
        {
            IsInside=0,
            IsCrossing=1,
            IsOutside=2
        }

        /// <summary>
        /// These codes follow DXF group codes: 0 for entity type, 8 for layer name and 66 for the
        /// attributes-follow flag.
        /// </summary>
        private const int DxfNameFilterCode = 0;
        private const int LayerFilterCode = 8;
        private const int AttributesFollowFilterCode = 66;

        private odaOBJ objCAD = odaOBJ.Instance;
        /// <summary>
        /// Select appends without clearing or checking for duplicates, so running it twice on the
        /// same window lists each match twice.
        /// </summary>
        List<Entity> m_ObjectsList=new List<Entity> ();


        /// <summary>
        /// Comparisons are strict and ignore Z, and a point never yields IsCrossing. With the
        /// window (0,0)-(10,10), (5,5) is IsInside, while (12,5) matches the outside test and
        /// (10,5), lying on the edge, passes neither test and keeps the initial IsOutside.
        /// </summary>
        private  RelationType GetRelationWithPoint(Point minPoint, Point maxPoint, Point pt)
        {
            RelationType result = RelationType.IsOutside;

            if( maxPoint.x > pt.x && minPoint.x < pt.x && maxPoint.y > pt.y && minPoint.y < pt.y)
            {
                result = RelationType.IsInside;
            }
            else if (pt.x > maxPoint.x || pt.x < minPoint.x || pt.y > maxPoint.y || pt.y < minPoint.y)
            {
                result = RelationType.IsOutside;
            }
            return result;
        }

        /// <summary>
        /// The two corners are sorted into a min/max window, so callers may pass them in any order.
        /// The entity's bounding box is then judged by its two corners: both inside gives IsInside,
        /// both outside gives IsOutside, and any mix stays IsCrossing. For example, window
        /// (0,0)-(10,10) with box (2,2)-(12,8) has its min corner inside and its max corner
        /// outside, so it is IsCrossing.
        /// </summary>
        private RelationType GetRelationType(Entity ent, Point pt1, Point pt2)
        {
            RelationType result = RelationType.IsCrossing;
            Point minPoint = new Point();
            Point maxPoint = new Point();
            Point minPointSel = new Point();
            Point maxPointSel = new Point();

            if (pt1.x > pt2.x)
            {
                maxPointSel.x = pt1.x;
                minPointSel.x = pt2.x;
            }
            else
            {
                maxPointSel.x = pt2.x;
                minPointSel.x = pt1.x;
            }
            if (pt1.y > pt2.y)
            {
                maxPointSel.y = pt1.y;
                minPointSel.y = pt2.y;
            }
            else
            {
                maxPointSel.y = pt2.y;
                minPointSel.y = pt1.y;
            }

            // Entity.GetBoundingBox fills the two corner objects passed by ref.
            ent.GetBoundingBox(ref minPoint, ref maxPoint);
            if (GetRelationWithPoint(minPointSel, maxPointSel, minPoint) == RelationType.IsInside && GetRelationWithPoint(minPointSel, maxPointSel, maxPoint) == RelationType.IsInside)
            {
                result = RelationType.IsInside;
            }
            else if (GetRelationWithPoint(minPointSel, maxPointSel, minPoint) == RelationType.IsOutside && GetRelationWithPoint(minPointSel, maxPointSel, maxPoint) == RelationType.IsOutside)
            {
                result = RelationType.IsOutside;
            }
            return result;
        }

        /// <summary>
        /// Passing null filters makes filterOk accept every entity.
        /// </summary>
        public void Select(SelectionSetType tp, Point Point1, Point Point2)
        {
            Select(tp, Point1, Point2, null, null);
        }

        /// <summary>
        /// FilterType and FilterData are parallel arrays, FilterData[i] being the value for code
        /// FilterType[i]. Each pair sets its own match flag, and the entity passes only if every
        /// flag is true, so filters combine with AND. A null FilterType accepts everything, and an
        /// unknown code throws before it is checked.
        /// </summary>
        private Boolean filterOk(Entity ent, int[] FilterType, object[] FilterData)
        {
            Boolean Retval = false;
            object dt;
            int IntData = 0;
            string StrData = "";
            Type SybType;
            int i;
            int[] FilterTypes = new int[] { DxfNameFilterCode, LayerFilterCode, AttributesFollowFilterCode };


            ObjectId entObjID = ent.ObjectId;
            string DxfName;

            List<Boolean> FilterFoundValues = new List<bool>();

            if (FilterType != null)
            {
                i = 0;
                foreach (int tp in FilterType)
                {
                    FilterFoundValues.Add(false);

                    if (!FilterTypes.Contains(tp))
                        throw new System.Exception("filterOk : Unsupported Filter Type!");

                    // Values are normalised by runtime type: an int or double becomes IntData, a
                    // double being rounded by Convert.ToInt32 (1.6 gives 2), a string becomes
                    // StrData, and any other type leaves both at their reset values.
                    dt = FilterData[i];
                    SybType = dt.GetType();
                    IntData = 0;
                    StrData = "";
                    if (SybType.Equals(typeof(Int32)))
                        IntData = Convert.ToInt32(dt);
                    else if (SybType.Equals(typeof(Double)))
                    {
                        IntData = Convert.ToInt32(Convert.ToDouble(dt));
                    }
                    else if (SybType.Equals(typeof(string)))
                        StrData = dt.ToString();

                    // Code 0 accepts only the value INSERT, matched against the runtime class name
                    // of block references; any other string throws, and so does a non-string
                    // value, because StrData stays empty.
                    if (tp == DxfNameFilterCode)
                    {
                        using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
                        {
                            using (Teigha.DatabaseServices.Entity obj = (Teigha.DatabaseServices.Entity)Tx.GetObject(entObjID, OpenMode.ForRead))
                            {
                                DxfName = obj.GetRXClass().Name;

                                if (StrData == "INSERT" && DxfName == "AcDbBlockReference")
                                    FilterFoundValues[i] = true;
                                else if (StrData != "INSERT")
                                    throw new System.Exception("filterOk : Filter 0 : Unsupported Filter Data!");
                            }

                            Tx.Abort();
                        }

                    }
                    else if (tp == LayerFilterCode)
                    {
                        // Layer matching is an exact, case-sensitive comparison with Entity.Layer.
                        if (ent.Layer == StrData)
                            FilterFoundValues[i] = true;

                    }
                    else if (tp == AttributesFollowFilterCode)
                    {
                        // Code 66 needs the entity's class name, read in its own short
                        // transaction, and only block references can match.
                        using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
                        {
                            using (Teigha.DatabaseServices.Entity obj = (Teigha.DatabaseServices.Entity)Tx.GetObject(entObjID, OpenMode.ForRead))
                            {
                                DxfName = obj.GetRXClass().Name;
                            }

                            Tx.Abort();
                        }
                        if (DxfName == "AcDbBlockReference")
                        {
                            BlockInsert BlkIns = new BlockInsert(ent);
                            // A value of 1 asks for inserts with attributes and 0 for inserts
                            // without; other integers never match, and a string value counts as 0.
                            if ((BlkIns.HasAttributes == true && IntData == 1) || (BlkIns.HasAttributes == false && IntData == 0))
                                FilterFoundValues[i] = true;
                        }
                    }
                    else
                        throw new System.Exception("filterOk : Unsupported Filter Type!");

                    i++;
                }

                // Starts true and is cleared by the first false flag.
                Retval = true;

                foreach(Boolean cKey in FilterFoundValues)
                {
                    if(cKey==false)
                    {
                        Retval = false;
                        break;
                    }
                }

            }
            else
                Retval = true;


            return Retval;
        }

        /// <summary>
        /// Appends matches to the existing list. Point1 and Point2 are not used in
        /// vicSelectionSetAll mode, and in the window modes their order does not matter. Everything
        /// runs inside one read transaction that is aborted at the end.
        /// </summary>
        public void Select(SelectionSetType tp, Point Point1, Point Point2, int[] FilterType, object[] FilterData)
        {
            RelationType GeomRelationType;

            using (Transaction Tx = objCAD.Database.TransactionManager.StartTransaction())
            {
                using (BlockTable bt = (BlockTable)Tx.GetObject(objCAD.Database.BlockTableId, OpenMode.ForRead))
                {
                    ObjectId btrMS = bt[BlockTableRecord.ModelSpace];
                    using (BlockTableRecord btr = (BlockTableRecord)btrMS.GetObject(OpenMode.ForRead))
                    {
                        foreach (Teigha.DatabaseServices.ObjectId entID in btr)
                        {
                            // Vertex and attribute objects are never selected, whatever the mode.
                            if (entID.ObjectClass.DxfName != "VERTEX" && entID.ObjectClass.DxfName != "ATTRIBUTE")
                            {
                                if (tp == SelectionSetType.vicSelectionSetAll)
                                {
                                    if (filterOk(new Entity(entID), FilterType, FilterData) == true)
                                        m_ObjectsList.Add(new Entity(entID));

                                }
                                else if (tp == SelectionSetType.vicSelectionSetCrossingWindow)
                                {
                                    // Crossing mode keeps entities whose bounding box lies inside
                                    // or straddles the window; inside mode below keeps only boxes
                                    // lying strictly inside it.
                                    GeomRelationType = GetRelationType(new Entity(entID), Point1, Point2);
                                    if ((GeomRelationType == RelationType.IsCrossing || GeomRelationType == RelationType.IsInside) && filterOk(new Entity(entID), FilterType, FilterData) == true)
                                        m_ObjectsList.Add(new Entity(entID));
                                }
                                else if (tp == SelectionSetType.vicSelectionSetInsideWindow)
                                {
                                    GeomRelationType = GetRelationType(new Entity(entID), Point1, Point2);
                                    if (GeomRelationType == RelationType.IsInside && filterOk(new Entity(entID), FilterType, FilterData) == true)
                                        m_ObjectsList.Add(new Entity(entID));

                                }
                                else
                                {
                                    // Reached only with a SelectionSetType value outside the three
                                    // declared members, such as a cast integer.
                                    throw new SystemException("SelectionSet Type Not supported!");
                                }
                            }

                        }
                    }
                }
                Tx.Abort();
            }
        }

        public int Count
        {
            get
            {
                return m_ObjectsList.Count;
            }
        }

        public void Clear()
        {
            m_ObjectsList.Clear();
        }

        /// <summary>
        /// The key is one-based: Item(1) is the first entity added, and 0 or a key past Count makes
        /// the list indexer throw.
        /// </summary>
        public Entity Item(int key)
        {
            key = key - 1;
            return m_ObjectsList[key];
        }


    }
}
