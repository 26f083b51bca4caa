/*
 * Lays a drawing's model space out as a set of fixed-size sheet slots, then edits, renumbers and
 * exports those slots. The constructor records the document type, snapshots every INSERT and TEXT
 * entity into m_AllEntities, and runs a layout builder chosen by type. The builder appends clSheet
 * rectangles to m_Sheets from hard-coded origins, stepping 450 units right per column and 330 down
 * per row. Some builders flag slots whose probe rectangle holds no entity; others add only slots
 * that hold entities. The public steps then act on the IsEmpty flags: checkDeletedSheets,
 * checkDeletedSheetsForDirectPDF, eraseEmptySheets, compactSheets, numberingSheets and
 * plotSheets_Callback each see the flags left by the steps run before them.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace soltaRa
{
    /// <summary>
    /// One instance serves the active document of the application passed to the constructor. All
    /// coordinates are model-space units. Every method after the constructor works from the
    /// m_Sheets and m_AllEntities state built there, so a new drawing needs a new instance.
    /// </summary>
    public class clSheetsManager
    {
        /// <summary>
        /// Horizontal step between neighbouring sheet slots. Builders add it to every x corner to
        /// reach the next column, so a slot whose p1_x is 16 is followed by slots at 466, 916, 1366
        /// and 1816.
        /// </summary>
        private double m_sheet_x_distance = 450;
        /// <summary>
        /// Vertical step between rows of slots. Builders subtract it, so rows run downward; for
        /// example, p1_y 1738 becomes 1408 on the next row and 1078 on the one after.
        /// </summary>
        private double m_sheet_y_distance = 330;
        private SeldeVia.Application m_IcadApp;
        private SeldeVia.SelectionSet m_AllBlockRefs;
        /// <summary>
        /// Taken from IsSubDrawing. When true, eraseEmptySheets also flags and clears indices 0, 1
        /// and 2, whatever their current flag.
        /// </summary>
        private bool m_eraseHeaderSheets;
        /// <summary>
        /// Decides m_insert_enclosure for the ELU-family types before their builder runs. In
        /// numberingSheets it also makes the last non-empty sheet get "--" as its next-sheet value.
        /// </summary>
        private bool m_isLastDrawing;
        private SheetManagerType m_documentType;
        /// <summary>
        /// Sheets in layout order. The list index is the slot order compactSheets fills and the
        /// order numberingSheets counts through. It is also the suffix of the "Sheet-i" layers
        /// created in plotSheets_Callback.
        /// </summary>
        private List<clSheet> m_Sheets = new List<clSheet>();
        /// <summary>
        /// Snapshot filled by fillBlocksXY during construction. existEntitiesInArea,
        /// eraseEntitiesInArea, moveEntitiesInArea, getEntitiesInArea and setSheetNumberInArea read
        /// this list rather than the live drawing. Entities drawn after construction are therefore
        /// not seen by them.
        /// </summary>
        private List<clEntityRef> m_AllEntities = new List<clEntityRef>();
        /// <summary>
        /// Read only by the ELU builder's final row: while true, those five sheets are never
        /// flagged empty. The constructor overwrites it for Elu, EluN, Soc and EluU before
        /// building.
        /// </summary>
        private bool m_insert_enclosure = true;
        /// <summary>
        /// First number used by numberingSheets. Each call to that method replaces it with its
        /// firstSheetNum argument.
        /// </summary>
        private int m_start_sheet_number = 1;
        /// <summary>
        /// Number given to the last non-empty sheet by the latest numberingSheets call. It stays 1
        /// until that method runs.
        /// </summary>
        private int m_last_sheet_number = 1;
        /// <summary>
        /// Scans from index 0 and returns the first sheet flagged empty, or -1 when none is flagged
        /// or the list is empty. compactSheets uses the result as the target slot for a move.
        /// </summary>
        private int getIdForFirstEmptySheet()
        {
            int id = -1;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                if (m_Sheets[i].IsEmpty)
                {
                    id = i;
                    break;
                }
            }
            return id;
        }
        /// <summary>
        /// Reports whether any snapshot entity lies inside the rectangle, stopping at the first
        /// hit. The arguments are the lower-left and upper-right corners. The inside test is
        /// clEntityRef.isInArea. With an empty m_AllEntities the result is false.
        /// </summary>
        private bool existEntitiesInArea(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            bool found = false;
            for (int i = 0; i < m_AllEntities.Count; i++)
            {
                if (m_AllEntities[i].isInArea(leftBottomX, leftBottomY, rightTopX, rightTopY))
                {
                    found = true;
                    break;
                }
            }

            SeldeVia.SelectionSet ss = m_IcadApp.ActiveDocument.SelectionSets.Add("clSheetsManager");
            dynamic p1 = new SeldeVia.Point();
            p1.x = 0;
            p1.y = 670.5;

            dynamic p2 = new SeldeVia.Point();
            p2.x = 865;
            p2.y = -23.5;

            ss.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, p1, p2);

            return found;
        }
        /// <summary>
        /// Asks the drawing itself through a crossing-window selection instead of the snapshot. It
        /// therefore sees entities of any type and ones drawn after construction. An entity that
        /// only crosses the window border also counts as found.
        /// </summary>
        private bool existEntitiesInAreaFromSS(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            bool found = false;
            SeldeVia.SelectionSet ss;
            dynamic p1 = new SeldeVia.Point();
            p1.x = leftBottomX;
            p1.y = leftBottomY;

            dynamic p2 = new SeldeVia.Point();
            p2.x = rightTopX;
            p2.y = rightTopY;

            try
            {
                // When Add throws, the set already stored under the same name is fetched with
                // Item. Repeated calls therefore keep working on one named set, and Select runs on
                // it with this call's window.
                ss = m_IcadApp.ActiveDocument.SelectionSets.Add("clSheetsManager");
            }
            catch
            {
                ss = m_IcadApp.ActiveDocument.SelectionSets.Item("clSheetsManager");
            }
            ss.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, p1, p2);
            // Any selected entity makes the area count as occupied; a count of zero leaves found
            // false.
            if (ss.Count > 0)
            {
                found = true;
            }
            return found;
        }
        /// <summary>
        /// Calls erase on each snapshot entity inside the rectangle. The entries themselves stay in
        /// m_AllEntities afterwards.
        /// </summary>
        private void eraseEntitiesInArea(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            for (int i = 0; i < m_AllEntities.Count; i++)
            {
                if (m_AllEntities[i].isInArea(leftBottomX, leftBottomY, rightTopX, rightTopY))
                {
                    m_AllEntities[i].erase();
                }
            }
        }
        /// <summary>
        /// Passes the same from/to pair to every snapshot entity inside the rectangle.
        /// compactSheets supplies the source and target sheet corners, so all content of one sheet
        /// shifts by one offset. For example, from x 916 to x 466 is a shift of -450.
        /// </summary>
        private void moveEntitiesInArea(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY, double fromX, double fromY, double toX, double toY)
        {
            // Both points are created once and reused for every matching entity; only their
            // coordinates are reassigned inside the loop.
            SeldeVia.Point from = m_IcadApp.Library.CreatePoint();
            SeldeVia.Point to = m_IcadApp.Library.CreatePoint();
            for (int i = 0; i < m_AllEntities.Count; i++)
            {
                if (m_AllEntities[i].isInArea(leftBottomX, leftBottomY, rightTopX, rightTopY))
                {
                    from.x = fromX;
                    from.y = fromY;
                    to.x = toX;
                    to.y = toY;
                    m_AllEntities[i].move(from, to);
                }
            }
        }
        /// <summary>
        /// Returns only INSERT entries that lie in the rectangle; TEXT entries are never returned.
        /// The list holds the same snapshot entries, and inserMissingPotAttiva hands it to
        /// clPotAttiva one sheet at a time.
        /// </summary>
        private List<clEntityRef> getEntitiesInArea(double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            clUtility objUtility = new clUtility();
            List<clEntityRef> entities = new List<clEntityRef>();
            clEntityRef entityR;
            for (int i = 0; i < m_AllEntities.Count; i++)
            {
                entityR = m_AllEntities[i];
                if (entityR.EntityName.ToUpper() == "INSERT")
                {
                    SeldeVia.BlockInsert blkInsert = new SeldeVia.BlockInsert(entityR.Entity);
                    
                    if (entityR.isInArea(leftBottomX, leftBottomY, rightTopX, rightTopY))
                    {
                        entities.Add(entityR);
                    }
                }
            }
            return entities;
        }
        /// <summary>
        /// Writes page numbers into title blocks. Every INSERT in the rectangle whose block name
        /// matches one of the seven listed names gets NUMFOG set to currentSheet and NUMFOGSEG set
        /// to nextSheet. Other blocks and all TEXT entries are left as they are.
        /// </summary>
        private void setSheetNumberInArea(string currentSheet, string nextSheet, double leftBottomX, double leftBottomY, double rightTopX, double rightTopY)
        {
            SeldeVia.BlockInsert blkInsert = null;
            clUtility objUtility = new clUtility();
            clEntityRef entityR;
            for (int i = 0; i < m_AllEntities.Count; i++)
            {
                entityR = m_AllEntities[i];
                if (entityR.EntityName.ToUpper() == "INSERT")
                {
                    blkInsert = new SeldeVia.BlockInsert(entityR.Entity);
                    if (entityR.isInArea(leftBottomX, leftBottomY, rightTopX, rightTopY))
                    {
                        // Names are compared after ToUpper, so a block named in any letter case
                        // matches. A block that is not on this list keeps its attributes even if
                        // it lies inside the sheet.
                        if (blkInsert.Name.ToUpper() == "ATT_PROG_MT" || blkInsert.Name.ToUpper() == "ATT_TAV"
                             || blkInsert.Name.ToUpper() == "ATT_TAV_MTDATI" || blkInsert.Name.ToUpper() == "ATT_TAV_MTDATI1"
                             || blkInsert.Name.ToUpper() == "ATT_TAV_SB_BT" || blkInsert.Name.ToUpper() == "ATT_TAV_SB_MT"
                             || blkInsert.Name.ToUpper() == "ATT_TAVB")
                        {
                            objUtility.setAttributeInBlock(blkInsert, "NUMFOG", currentSheet);
                            objUtility.setAttributeInBlock(blkInsert, "NUMFOGSEG", nextSheet);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Walks model space and appends every INSERT and TEXT entity to m_AllEntities, keyed by
        /// its insertion point. Other entity types are not recorded. The list is not cleared first,
        /// so each call adds to what is already there; each builder calls it once.
        /// </summary>
        private void fillBlocksXY()
        {
            int j;
            SeldeVia.Document doc = m_IcadApp.ActiveDocument;
            SeldeVia.Entity entity;
            string entity_name = "";
            try
            {
                // Model space items are indexed from 1 up to Count inclusive, hence the loop
                // starts at 1 and uses a <= bound.
                for (j = 1; j <= doc.ModelSpace.Count; j++)
                {
                    entity = doc.ModelSpace.Item(j);
                    entity_name = entity.EntityName;
                    if (entity_name.ToUpper() == "INSERT")
                    {
                        SeldeVia.BlockInsert MyMap = new SeldeVia.BlockInsert(entity);
                        // Only the insertion point is stored. Whether an entity counts as inside a
                        // sheet is judged from this single point, not from the entity's full
                        // extent.
                        m_AllEntities.Add(new clEntityRef(MyMap.InsertionPoint.x, MyMap.InsertionPoint.y, entity_name, entity));
                    }
                    else if (entity_name.ToUpper() == "TEXT")
                    {
                        SeldeVia.Text MyText = new SeldeVia.Text(entity);
                        m_AllEntities.Add(new clEntityRef(MyText.InsertionPoint.x, MyText.InsertionPoint.y, entity_name, entity));
                    }
                    else if (entity_name.ToUpper() != "ATTRIBUTE")
                    {
                        entity_name = "";
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Any exception ends the scan and is swallowed. m_AllEntities keeps only the
                // entities read before the failing item, and construction carries on with that
                // partial snapshot.
                string explanation = ex.Message;
            }
            entity_name = "";
        }
        /// <summary>
        /// Builds the KNX-style layout: a cover slot, an optional second header slot to its right,
        /// then rows of five slots below. With lastValidSheet above zero, slots are added up to
        /// that count without looking at the drawing. With zero, slots are added while they hold
        /// entities, and the first empty slot ends the layout. Knx calls it with the second slot;
        /// Hvacs calls it without.
        /// </summary>
        private void clSheetsManagerKNX(int lastValidSheet, bool useSheet2)
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_p1_x = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_rt_x = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p2_x = 0;

            int i = 0;
            int cnt = 0;
            bool EntitiesFound = false;
            int sheet_count = 1;
            bool breakMainLoop = false;
            //load all BlockRefs
            fillBlocksXY();

            //pagina 1
            p1_x = 16;
            // Every later slot in this layout is this cover rectangle set shifted by whole
            // multiples of the two distances. Changing these starting values moves the entire
            // grid.
            p1_y = 1738;
            p2_x = 426;
            p2_y = 1990;

            rt_x = -4;
            rt_y = 1686.5;
            rb_x = 446;
            rb_y = 2016.5;

            pr3_p1_x = 11;
            pr3_p1_y = 1703;
            pr3_p2_x = 431;
            pr3_p2_y = 2000;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, objUtility.GetResourceString("Cover")));

            if (useSheet2)
            {
                // The second header slot sits one x step right of the cover, so its p1 is at (466,
                // 1738), and it keeps the cover's y values.
                m_Sheets.Add(new clSheet(p1_x + m_sheet_x_distance, p1_y, p2_x + m_sheet_x_distance, p2_y, rt_x + m_sheet_x_distance, rt_y, rb_x + m_sheet_x_distance, rb_y, pr3_p1_x + m_sheet_x_distance, pr3_p1_y, pr3_p2_x + m_sheet_x_distance, pr3_p2_y, false, objUtility.GetResourceString("Legend")));
            }

            // The x values of the first column are saved so that each row can return to them. The
            // y values move down one step so the first row lies under the header row, for example
            // p1_y 1738 - 330 = 1408.
            rows_pr3_p1_x = p1_x;
            p1_y = p1_y - m_sheet_y_distance;
            rows_pr3_p2_x = p2_x;
            p2_y = p2_y - m_sheet_y_distance;

            rows_pr3_rt_x = rt_x;
            rt_y = rt_y - m_sheet_y_distance;
            rows_pr3_rb_x = rb_x;
            rb_y = rb_y - m_sheet_y_distance;

            rows_pr3_area_p1_x = pr3_p1_x;
            pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
            rows_pr3_area_p2_x = pr3_p2_x;
            pr3_p2_y = pr3_p2_y - m_sheet_y_distance;
            
            // sheet_count is the number of the next row slot. It starts at 3 whether or not the
            // second header slot was added. Trace with lastValidSheet 7: five slots are added with
            // counts 3 to 7. After the fifth, the count is 8, which exceeds 7 and ends both loops,
            // giving cover, second slot and five row sheets.
            sheet_count = 3;

            //pagina 3-100
            for (cnt = 1; cnt < 100; cnt++)
            {
                // Five slots per row. The outer loop allows up to 99 rows before it stops on its
                // own.
                for (i = 1; i < 6; i++)
                {
                    EntitiesFound = false;
                    // With a fixed count, each slot is added without probing the drawing.
                    // EntitiesFound is reset to false on every pass, so no sheet added by this
                    // method is passed as flagged.
                    if (lastValidSheet > 0 )
                    {
                        m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                    }
                    else if (existEntitiesInArea(rt_x, rt_y, rb_x, rb_y))
                    {
                        m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                    }
                    else
                    {
                        // An empty slot is not added, and it ends the whole layout even if slots
                        // further right or lower hold content.
                        breakMainLoop = true;
                    }
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                    sheet_count = sheet_count + 1;

                    // The count test runs after the x step and the increment, so the slot just
                    // added is included before the limit is compared.
                    if (lastValidSheet > 0)
                    {
                        if (sheet_count > lastValidSheet)
                        {
                            break;
                        }
                    }
                    else if (breakMainLoop)
                    {
                        break;
                    }
                }
                //nuova riga
                p1_y = p1_y - m_sheet_y_distance;
                // Moves to the next row: y goes down one step and x returns to the saved
                // first-column values for all three rectangle pairs together. Keeping them in step
                // keeps each sheet's areas describing the same slot.
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;

                // The same stop test is repeated here so that a break from the inner loop also
                // leaves the row loop.
                if (lastValidSheet > 0)
                {
                    if (sheet_count > lastValidSheet)
                    {
                        break;
                    }
                }
                else if (breakMainLoop)
                {
                    break;
                }
            }
        }
        /// <summary>
        /// Builds a grid with no header slots, starting at the same origin as the KNX cover. Each
        /// row extends right while slots hold entities, up to 49 columns. An empty slot after the
        /// first column ends that row, and an empty first column ends the layout. Hvac, Hvacb, Suta
        /// and Sct call it with zero, so rows get lengths taken from the drawing.
        /// </summary>
        private void clSheetsManagerHVACB(int lastValidSheet)
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_p1_x = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_rt_x = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p2_x = 0;

            int i = 0;
            int cnt = 0;
            bool EntitiesFound = false;
            int sheet_count = 1;
            bool breakMainLoop = false;
            // Set when the current row meets an empty slot after its first column; it is reset at
            // the start of each row.
            bool col1 = false;
            //load all BlockRefs
            fillBlocksXY();

            //pagina 1
            p1_x = 16;
            p1_y = 1738;
            p2_x = 426;
            p2_y = 1990;

            rt_x = -4;
            rt_y = 1686.5;
            rb_x = 446;
            rb_y = 2016.5;

            pr3_p1_x = 11;
            pr3_p1_y = 1703;
            pr3_p2_x = 431;
            pr3_p2_y = 2000;

            // The first-row values double as the row starts, since this layout has no header row
            // above the grid.
            rows_pr3_p1_x = p1_x;
            rows_pr3_p2_x = p2_x;

            rows_pr3_rt_x = rt_x;
            rows_pr3_rb_x = rb_x;

            rows_pr3_area_p1_x = pr3_p1_x;
            rows_pr3_area_p2_x = pr3_p2_x;

            sheet_count = 1;

            //pagina 3-100
            for (cnt = 1; cnt < 50; cnt++)
            {
                col1 = false;
                for (i = 1; i < 50; i++)
                {
                    EntitiesFound = false;
                    if (lastValidSheet > 0)
                    {
                        m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("Diagram")));
                    }
                    else if (existEntitiesInArea(rt_x, rt_y, rb_x, rb_y))
                    {
                        m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("Diagram")));
                    }
                    else
                    {
                        // Trace: row one holds content in columns 1 to 3 and column 4 is empty, so
                        // three sheets are added and col1 ends the row. If the next row's first
                        // slot, 330 units lower, is also empty, breakMainLoop stops the layout.
                        if (i == 1)
                            breakMainLoop = true;
                        else
                            col1 = true;
                    }
                    
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                    sheet_count = sheet_count + 1;
                    // The col1 break comes after the x step and count increment. The row reset
                    // below puts x back to the first column anyway.
                    if (col1)
                        break;

                    if (lastValidSheet > 0)
                    {
                        if (sheet_count > lastValidSheet)
                        {
                            break;
                        }
                    }
                    else if (breakMainLoop)
                    {
                        break;
                    }
                }
                //nuova riga
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;

                if (lastValidSheet > 0)
                {
                    if (sheet_count > lastValidSheet)
                    {
                        break;
                    }
                }
                else if (breakMainLoop)
                {
                    break;
                }
            }
        }
        /// <summary>
        /// Builds a fixed layout of 47 sheets: a cover, a legend to its right, a 5 by 5 grid of
        /// circuit sheets, then a 4 by 5 grid of functional sheets further down. Every slot is
        /// added. EntitiesFound only marks the ones whose p1/p2 rectangle holds no snapshot entity.
        /// </summary>
        private void clSheetsManagerSOC()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_p1_x = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_rt_x = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p2_x = 0;

            int cnt = 0;
            int i = 0;
            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //copertina
            p1_x = 16;
            p1_y = 1698;
            p2_x = 426;
            p2_y = 1950;

            rt_x = -4;
            rt_y = 1646.5;
            rb_x = 446;
            rb_y = 1976.5;

            pr3_p1_x = 11;
            pr3_p1_y = 1663;
            pr3_p2_x = 431;
            pr3_p2_y = 1976.5;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, "Copertina"));

            //legenda
            p1_x = 466;
            p1_y = 1698;
            p2_x = 876;
            p2_y = 1950;

            rt_x = 446;
            rt_y = 1646.5;
            rb_x = 896;
            rb_y = 1976.5;

            pr3_p1_x = 461;
            pr3_p1_y = 1663;
            pr3_p2_x = 881;
            pr3_p2_y = 1960;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, objUtility.GetResourceString("Legend")));

            //pagina 1
            rows_pr3_p1_x = p1_x = 16;
            p1_y = 1503;
            rows_pr3_p2_x = p2_x = 426;
            p2_y = 1620;

            rows_pr3_rt_x = rt_x = -4;
            rt_y = 1316.5;
            rows_pr3_rb_x = rb_x = 446;
            rb_y = 1646.5;

            rows_pr3_area_p1_x = pr3_p1_x = 11;
            pr3_p1_y = 1333;
            rows_pr3_area_p2_x = pr3_p2_x = 431;
            pr3_p2_y = 1630;

            //pagina 3-100
            for (cnt = 1; cnt < 6; cnt++)
            {
                for (i = 1; i < 6; i++)
                {
                    // EntitiesFound becomes true only when the p1/p2 probe finds nothing, so its
                    // value is the opposite of what its name says. Each grid sheet passes that
                    // value to clSheet.
                    if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                //nuova riga
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }

            //pagina 2
            rows_pr3_p1_x = p1_x = 21;
            // The second grid has its own origin. The chained assignments store each x both as the
            // current corner and as the row start used when a row ends.
            p1_y = -282;
            rows_pr3_p2_x = p2_x = 426;
            p2_y = -30;

            rows_pr3_rt_x = rt_x = -4;
            rt_y = -333.5;
            rows_pr3_rb_x = rb_x = 446;
            rb_y = -3.5;

            rows_pr3_area_p1_x = pr3_p1_x = 11;
            pr3_p1_y = -317;
            rows_pr3_area_p2_x = pr3_p2_x = 431;
            pr3_p2_y = -20;

            // Four rows of five here, against five rows in the first grid, giving 20 functional
            // slots.
            for (cnt = 1; cnt < 5; cnt++)
            {
                for (i = 1; i < 6; i++)
                {
                    if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("FunctionalScheme")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }
        }
        /// <summary>
        /// Builds the ELU layout of 48 sheets in fixed order: three header slots in one row (cover,
        /// legend, second legend), a 5 by 5 circuit grid, a 3 by 5 functional grid, and a final row
        /// of five untitled slots. The constructor also uses it for EluN and Soc. eraseEmptySheets
        /// and checkDeletedSheetsForDirectPDF depend on indices 0 to 2 being these headers.
        /// </summary>
        private void clSheetsManagerELU()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_p1_x = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_rt_x = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p2_x = 0;

            int cnt = 0;
            int i = 0;
            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //copertina
            p1_x = 16;
            p1_y = 1698;
            p2_x = 426;
            p2_y = 1950;

            rt_x = -4;
            rt_y = 1646.5;
            rb_x = 446;
            rb_y = 1976.5;

            pr3_p1_x = 11;
            pr3_p1_y = 1663;
            pr3_p2_x = 431;
            pr3_p2_y = 1960;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, "Copertina"));

            //legenda
            p1_x = 466;
            p1_y = 1698;
            p2_x = 876;
            p2_y = 1950;

            rt_x = 446;
            rt_y = 1646.5;
            rb_x = 896;
            rb_y = 1976.5;

            pr3_p1_x = 461;
            pr3_p1_y = 1663;
            pr3_p2_x = 881;
            pr3_p2_y = 1960;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, objUtility.GetResourceString("Legend")));

            //legenda2
            p1_x = 916;
            // The second legend sits two x steps right of the cover, at p1 x 916, so all three
            // header slots share one row.
            p1_y = 1698;
            p2_x = 1326;
            p2_y = 1950;

            rt_x = 896;
            rt_y = 1646.5;
            rb_x = 1345.8;
            rb_y = 1976.5;

            pr3_p1_x = 911;
            pr3_p1_y = 1663;
            pr3_p2_x = 1331;
            pr3_p2_y = 1960;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, false, objUtility.GetResourceString("Legend2")));

            //pagina 1
            rows_pr3_p1_x = p1_x = 16;
            // The circuit grid starts one step below the headers. Each of its five rows steps down
            // 330, so the fifth row's p1_y is 1503 - 4 * 330 = 183.
            p1_y = 1503;
            rows_pr3_p2_x = p2_x = 426;
            p2_y = 1620;

            rows_pr3_rt_x = rt_x = -4;
            rt_y = 1316.5;
            rows_pr3_rb_x = rb_x = 446;
            rb_y = 1646.5;

            rows_pr3_area_p1_x = pr3_p1_x = 11;
            pr3_p1_y = 1333;
            rows_pr3_area_p2_x = pr3_p2_x = 431;
            pr3_p2_y = 1630;

            //pagina 3-100
            for (cnt = 1; cnt < 6; cnt++)
            {
                for (i = 1; i < 6; i++)
                {
                    if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                //nuova riga
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }

            //pagina 2
            rows_pr3_p1_x = p1_x = 21;
            p1_y = -282;
            rows_pr3_p2_x = p2_x = 421;
            p2_y = -30;

            rows_pr3_rt_x = rt_x = -4;
            rt_y = -333.5;
            rows_pr3_rb_x = rb_x = 446;
            rb_y = -4.5;

            rows_pr3_area_p1_x = pr3_p1_x = 11;
            pr3_p1_y = -317;
            rows_pr3_area_p2_x = pr3_p2_x = 431;
            pr3_p2_y = -20;

            // Three rows of functional sheets (cnt 1 to 3), five per row.
            for (cnt = 1; cnt < 4; cnt++)
            {
                for (i = 1; i < 6; i++)
                {
                    if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("FunctionalScheme")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }

            //pagina 3
            rows_pr3_p1_x = p1_x = 16;
            p1_y = -1272;
            rows_pr3_p2_x = p2_x = 426;
            p2_y = -1020;

            rows_pr3_rt_x = rt_x = -4;
            rt_y = -1323.5;
            rows_pr3_rb_x = rb_x = 446;
            rb_y = -993.5;

            rows_pr3_area_p1_x = pr3_p1_x = 11;
            pr3_p1_y = -1307;
            rows_pr3_area_p2_x = pr3_p2_x = 431;
            pr3_p2_y = -1010;

            // The last row is a single run of five slots with no row loop, so no row starts are
            // needed beyond these.
            for (cnt = 1; cnt < 6; cnt++)
            {
                if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                {
                    EntitiesFound = false;
                }
                else if (m_insert_enclosure)
                {
                    EntitiesFound = false;
                }
                else
                {
                    EntitiesFound = true;
                }

                //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, ""));
                p1_x = p1_x + m_sheet_x_distance;
                p2_x = p2_x + m_sheet_x_distance;
                rt_x = rt_x + m_sheet_x_distance;
                rb_x = rb_x + m_sheet_x_distance;
                pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            }
        }
        /// <summary>
        /// Scans blocks of 10 rows by 5 slots, placed side by side. Only slots whose rt/rb
        /// rectangle holds entities are added, so empty slots are skipped without leaving a sheet.
        /// The scan stops when a block's top-left slot is empty. The first slot at p1 (27, 3658) is
        /// probed like any other, so no header sheet is added unconditionally.
        /// </summary>
        private void clSheetsManagerELUU()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            // Unlike the other builders, the y starts are saved as well, because each new block
            // returns to the top row.
            double rows_pr3_p1_x = 0;
            double rows_pr3_p1_y = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double rows_pr3_rt_x = 0;
            double rows_pr3_rt_y = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p1_y = 0;
            double rows_pr3_area_p2_x = 0;
            double rows_pr3_area_p2_y = 0;

            int cnt = 0;
            int rows_cnt = 0;
            int i = 0;
            bool EntitiesFound = false;
            bool breakMainLoop = false;
            
            //load all BlockRefs
            fillBlocksXY();

            //copertina
            p1_x = 27;
            p1_y = 3658;
            p2_x = 437;
            p2_y = 3910;

            rt_x = 7;
            rt_y = 3606.5;
            rb_x = 457;
            rb_y = 3936.5;

            pr3_p1_x = 22;
            pr3_p1_y = 3623;
            pr3_p2_x = 442;
            pr3_p2_y = 3920;

            rows_pr3_p1_x = p1_x;
            rows_pr3_p1_y = p1_y;
            rows_pr3_p2_x = p2_x;
            rows_pr3_p2_y = p2_y;

            rows_pr3_rt_x = rt_x;
            rows_pr3_rt_y = rt_y;
            rows_pr3_rb_x = rb_x;
            rows_pr3_rb_y = rb_y;

            rows_pr3_area_p1_x = pr3_p1_x;
            rows_pr3_area_p1_y = pr3_p1_y;
            rows_pr3_area_p2_x = pr3_p2_x;
            rows_pr3_area_p2_y = pr3_p2_y;

            //pagina 3-100
            for (rows_cnt = 1; rows_cnt < 50; rows_cnt++)
            {
                for (cnt = 1; cnt < 11; cnt++)
                {
                    for (i = 1; i < 6; i++)
                    {
                        if (existEntitiesInArea(rt_x, rt_y, rb_x, rb_y))
                        {
                            EntitiesFound = false;
                        }
                        else
                        {
                            EntitiesFound = true;
                        }
                        //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y  
                        if (cnt == 1 & i == 1 & EntitiesFound)
                        {
                            breakMainLoop = true;
                            break;
                        }
                        else if (!EntitiesFound)
                        {
                            // Sheets added here always pass EntitiesFound as false, since this
                            // branch runs only when the probe found entities.
                            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                        }
                        
                        p1_x = p1_x + m_sheet_x_distance;
                        p2_x = p2_x + m_sheet_x_distance;

                        rt_x = rt_x + m_sheet_x_distance;
                        rb_x = rb_x + m_sheet_x_distance;

                        pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                        pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                    }
                    if (breakMainLoop)
                        break;
                    //nuova riga
                    p1_y = p1_y - m_sheet_y_distance;
                    p2_y = p2_y - m_sheet_y_distance;

                    p1_x = rows_pr3_p1_x;
                    p2_x = rows_pr3_p2_x;

                    rt_y = rt_y - m_sheet_y_distance;
                    rb_y = rb_y - m_sheet_y_distance;

                    rt_x = rows_pr3_rt_x;
                    rb_x = rows_pr3_rb_x;

                    pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                    pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                    pr3_p1_x = rows_pr3_area_p1_x;
                    pr3_p2_x = rows_pr3_area_p2_x;
                }
                if (breakMainLoop)
                    break;

                // Starts the next block five x steps right, 5 * 450 = 2250, so p1_x 27 becomes
                // 2277, and y returns to the saved top row. Each chained assignment updates the
                // saved start and the current corner together.
                rows_pr3_p1_x = p1_x = rows_pr3_p1_x + m_sheet_x_distance * 5;
                p1_y = rows_pr3_p1_y;
                rows_pr3_p2_x = p2_x = rows_pr3_p2_x + m_sheet_x_distance * 5;
                p2_y = rows_pr3_p2_y;

                rows_pr3_rt_x = rt_x = rows_pr3_rt_x + m_sheet_x_distance * 5;
                rt_y = rows_pr3_rt_y;
                rows_pr3_rb_x = rb_x = rows_pr3_rb_x + m_sheet_x_distance * 5;
                rb_y = rows_pr3_rb_y;

                rows_pr3_area_p1_x = pr3_p1_x = rows_pr3_area_p1_x + m_sheet_x_distance * 5;
                pr3_p1_y = rows_pr3_area_p1_y;
                rows_pr3_area_p2_x = pr3_p2_x = rows_pr3_area_p2_x + m_sheet_x_distance * 5;
                pr3_p2_y = rows_pr3_area_p2_y;
            }
        }        
        /// <summary>
        /// Builds three slots side by side starting at p1 (126, 20), each flagged when its p1/p2
        /// rectangle holds no snapshot entity. This builder and the ELB one pass the pr3 pair
        /// before the rt pair to clSheet, the reverse of the other builders, so those values land
        /// in swapped argument positions.
        /// </summary>
        private void clSheetsManagerMTB()
        {
            double p1_x = 126;
            double p1_y = 20;
            double p2_x = 420;
            double p2_y = 290;

            double pr3_p1_x = -7.5;
            double pr3_p1_y = -32.5;
            double pr3_p2_x = 442.5;
            double pr3_p2_y = 317.5;

            double rt_x = 10;
            double rt_y = -15;
            double rb_x = 425;
            double rb_y = 300;

            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //pagina 1
            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
            // Next slot: every x corner moves one 450 step right while y stays, so p1_x goes 126,
            // 576, 1026 across the three slots.
            p1_x = p1_x + m_sheet_x_distance;
            p2_x = p2_x + m_sheet_x_distance;
            pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
            pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            rt_x = rt_x + m_sheet_x_distance;
            rb_x = rb_x + m_sheet_x_distance;

            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
            p1_x = p1_x + m_sheet_x_distance;
            p2_x = p2_x + m_sheet_x_distance;
            pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
            pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            rt_x = rt_x + m_sheet_x_distance;
            rb_x = rb_x + m_sheet_x_distance;

            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
        }
        /// <summary>
        /// Same three-slot row as the MTB builder with its own corners, starting at p1 (60, 89).
        /// The second and third slots start at x 510 and 960.
        /// </summary>
        private void clSheetsManagerELB()
        {
            double p1_x = 60;
            double p1_y = 89;
            double p2_x = 410;
            double p2_y = 261;

            double pr3_p1_x = -20;
            double pr3_p1_y = -40;
            double pr3_p2_x = 430;
            double pr3_p2_y = 286;

            double rt_x = -5;
            double rt_y = -26;
            double rb_x = 419;
            double rb_y = 271;

            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //pagina 1
            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
            p1_x = p1_x + m_sheet_x_distance;
            p2_x = p2_x + m_sheet_x_distance;
            pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
            pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            rt_x = rt_x + m_sheet_x_distance;
            rb_x = rb_x + m_sheet_x_distance;

            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
            p1_x = p1_x + m_sheet_x_distance;
            p2_x = p2_x + m_sheet_x_distance;
            pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
            pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            rt_x = rt_x + m_sheet_x_distance;
            rb_x = rb_x + m_sheet_x_distance;

            if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
            {
                EntitiesFound = false;
            }
            else
            {
                EntitiesFound = true;
            }
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, rt_x, rt_y, rb_x, rb_y, EntitiesFound, ""));
        }
        /// <summary>
        /// Builds 56 sheets: a cover, one row of five circuit slots, and a 10 by 5 grid of
        /// functional slots. The cover passes EntitiesFound while it is still false. The circuit
        /// row is probed on the snapshot. The functional grid uses existEntitiesInAreaFromSS, so
        /// any entity type in the live drawing keeps those slots unflagged.
        /// </summary>
        private void clSheetsManagerMTU()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            double rows_pr3_p1_x = 0;
            double rows_pr3_p2_x = 0;
            double rows_pr3_rt_x = 0;
            double rows_pr3_rb_x = 0;
            double rows_pr3_area_p1_x = 0;
            double rows_pr3_area_p2_x = 0;

            int cnt = 0;
            int i = 0;
            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //copertina
            p1_x = 5;
            p1_y = 682.5;
            p2_x = 410;
            p2_y = 934.5;

            rt_x = -17.5;
            rt_y = 641;
            rb_x =432.5;
            rb_y = 951;

            pr3_p1_x = 0;
            pr3_p1_y = 647.5;
            pr3_p2_x = 415;
            pr3_p2_y = 944.5;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, "Copertina"));

            //pagina 1
            rows_pr3_p1_x = p1_x = 130;
            // The circuit row's p1/p2 rectangle spans x 130 to 410 while its rt/rb rectangle spans
            // -17.5 to 432.5. The emptiness probe therefore looks at a narrower area than the
            // slot's outer frame.
            p1_y = 514.5;
            rows_pr3_p2_x = p2_x = 410;
            p2_y = 624.5;

            rows_pr3_rt_x = rt_x = -17.5;
            rt_y = 313;
            rows_pr3_rb_x = rb_x = 432.5;
            rb_y = 641;

            rows_pr3_area_p1_x = pr3_p1_x = 0;
            pr3_p1_y = 319;
            rows_pr3_area_p2_x = pr3_p2_x = 415;
            pr3_p2_y = 634.5;

            //pagina 3-100
            for (cnt = 1; cnt < 2; cnt++)
            {
                // The outer loop runs once (cnt < 2), so this is a single row of five slots.
                for (i = 1; i < 6; i++)
                {
                    if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                //nuova riga
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }

            //pagina 2
            rows_pr3_p1_x = p1_x = 5;
            p1_y = 24.5;
            rows_pr3_p2_x = p2_x = 410;
            p2_y = 296.5;

            rows_pr3_rt_x = rt_x = -17.5;
            rt_y = -15;
            rows_pr3_rb_x = rb_x = 432.5;
            rb_y = 313;

            rows_pr3_area_p1_x = pr3_p1_x = 0;
            pr3_p1_y = -10.5;
            rows_pr3_area_p2_x = pr3_p2_x = 415;
            pr3_p2_y = 306.5;

            for (cnt = 1; cnt < 11; cnt++)
            {
                for (i = 1; i < 6; i++)
                {
                    // The live-drawing probe works on one named selection set across all fifty
                    // calls of this grid.
                    if (existEntitiesInAreaFromSS(p1_x, p1_y, p2_x, p2_y))
                    {
                        EntitiesFound = false;
                    }
                    else
                    {
                        EntitiesFound = true;
                    }
                    //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                    m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("FunctionalScheme")));
                    p1_x = p1_x + m_sheet_x_distance;
                    p2_x = p2_x + m_sheet_x_distance;
                    rt_x = rt_x + m_sheet_x_distance;
                    rb_x = rb_x + m_sheet_x_distance;
                    pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                    pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
                }
                p1_y = p1_y - m_sheet_y_distance;
                p2_y = p2_y - m_sheet_y_distance;

                p1_x = rows_pr3_p1_x;
                p2_x = rows_pr3_p2_x;

                rt_y = rt_y - m_sheet_y_distance;
                rb_y = rb_y - m_sheet_y_distance;

                rt_x = rows_pr3_rt_x;
                rb_x = rows_pr3_rb_x;

                pr3_p1_y = pr3_p1_y - m_sheet_y_distance;
                pr3_p2_y = pr3_p2_y - m_sheet_y_distance;

                pr3_p1_x = rows_pr3_area_p1_x;
                pr3_p2_x = rows_pr3_area_p2_x;
            }
        }
        /// <summary>
        /// Adds one cover slot after taking the snapshot. No area is probed, and EntitiesFound is
        /// still false when passed.
        /// </summary>
        private void clSheetsManagerUPS()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //copertina
            p1_x = 5.58;
            p1_y = 25.32;
            p2_x = 415.58;
            p2_y = 277.32;

            rt_x = -19.42;
            rt_y = -29.68;
            rb_x = 440.58;
            rb_y = 307.32;

            pr3_p1_x = 0.58;
            pr3_p1_y = -9.68;
            pr3_p2_x = 420.58;
            pr3_p2_y = 287.32;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, "Copertina"));
        }
        /// <summary>
        /// Adds one sheet whose three lower-left corners all sit at (-20, -70). No area is probed.
        /// </summary>
        private void clSheetsManagerICAB()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            p1_x = -20;
            p1_y = -70;
            p2_x = 415.58;
            p2_y = 277.32;

            rt_x = -20;
            rt_y = -70;
            rb_x = 440.58;
            rb_y = 307.32;

            pr3_p1_x = -20;
            pr3_p1_y = -70;
            pr3_p2_x = 420.58;
            pr3_p2_y = 287.32;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, "Sheet"));
        }
        /// <summary>
        /// Used for Bt, Mod and Mi: a first sheet at p1 (16, 378), then one row of five circuit
        /// slots one y step lower at p1 (16, 48), since 378 - 330 = 48. Each row slot is flagged by
        /// its p1/p2 probe.
        /// </summary>
        private void clSheetsManagerBT()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            int cnt = 0;
            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //primo fg
            p1_x = 16;
            p1_y = 378;
            p2_x = 426;
            p2_y = 630;

            rt_x = -4;
            rt_y = 326.5;
            rb_x = 446;
            rb_y = 656.5;

            pr3_p1_x = 11;
            pr3_p1_y = 343;
            pr3_p2_x = 431;
            pr3_p2_y = 640;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, "PrimoFg"));

            //pagina 1
            p1_x = 16;
            p1_y = 48;
            p2_x = 426;
            p2_y = 300;

            rt_x = -4;
            rt_y = -3.5;
            rb_x = 446;
            rb_y = 310;

            pr3_p1_x = 11;
            pr3_p1_y = 13;
            pr3_p2_x = 431;
            pr3_p2_y = 310;

            for (cnt = 1; cnt < 6; cnt++)
            {
                if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                {
                    EntitiesFound = false;
                }
                else
                {
                    EntitiesFound = true;
                }
                //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                p1_x = p1_x + m_sheet_x_distance;
                p2_x = p2_x + m_sheet_x_distance;
                rt_x = rt_x + m_sheet_x_distance;
                rb_x = rb_x + m_sheet_x_distance;
                pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            }
        }
        /// <summary>
        /// Same shape as the BT layout with its own corners: a first sheet at p1 (16, 375) and a
        /// row of five at p1 (16, 45), again 330 apart.
        /// </summary>
        private void clSheetsManagerMT()
        {
            clUtility objUtility = new clUtility();
            double p1_x = 0;
            double p1_y = 0;
            double p2_x = 0;
            double p2_y = 0;

            double rt_x = 0;
            double rt_y = 0;
            double rb_x = 0;
            double rb_y = 0;

            double pr3_p1_x = 0;
            double pr3_p1_y = 0;
            double pr3_p2_x = 0;
            double pr3_p2_y = 0;

            int cnt = 0;
            bool EntitiesFound = false;

            //load all BlockRefs
            fillBlocksXY();

            //primo fg
            p1_x = 16;
            p1_y = 375;
            p2_x = 426;
            p2_y = 627;

            rt_x = -4;
            rt_y = 333.5;
            rb_x = 446;
            rb_y = 643.5;

            pr3_p1_x = 11;
            pr3_p1_y = 340;
            pr3_p2_x = 431;
            pr3_p2_y = 637;
            ////               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y)        
            m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, "PrimoFg"));

            //pagina 1
            p1_x = 16;
            p1_y = 45;
            p2_x = 426;
            p2_y = 317;

            rt_x = -4;
            rt_y = -6.5;
            rb_x = 446;
            rb_y = 333.5;

            pr3_p1_x = 11;
            pr3_p1_y = 10;
            pr3_p2_x = 431;
            pr3_p2_y = 327;

            for (cnt = 1; cnt < 6; cnt++)
            {
                if (existEntitiesInArea(p1_x, p1_y, p2_x, p2_y))
                {
                    EntitiesFound = false;
                }
                else
                {
                    EntitiesFound = true;
                }
                //               p1x p1y      p2x      p2y   rtx  rty    rbx  rby     pr3x   pr3y    tr3x  tr3y    
                m_Sheets.Add(new clSheet(p1_x, p1_y, p2_x, p2_y, rt_x, rt_y, rb_x, rb_y, pr3_p1_x, pr3_p1_y, pr3_p2_x, pr3_p2_y, EntitiesFound, objUtility.GetResourceString("CircuitDiagram")));
                p1_x = p1_x + m_sheet_x_distance;
                p2_x = p2_x + m_sheet_x_distance;
                rt_x = rt_x + m_sheet_x_distance;
                rb_x = rb_x + m_sheet_x_distance;
                pr3_p1_x = pr3_p1_x + m_sheet_x_distance;
                pr3_p2_x = pr3_p2_x + m_sheet_x_distance;
            }
        }
        
        /// <summary>
        /// Everything is built here: the type is saved to the drawing, the snapshot is taken, and
        /// m_Sheets is filled before the constructor returns. KNXlastValidSheet is only passed on
        /// for the Knx type; every other type ignores it.
        /// </summary>
        public clSheetsManager(SeldeVia.Application icadApp, SeldeVia.SelectionSet allBlockRefs, SheetManagerType typeManager, bool IsSubDrawing, bool isLastDrawing,  int KNXlastValidSheet = 0)
        {
            m_IcadApp = icadApp;
            m_AllBlockRefs = allBlockRefs;
            clUtility objUtility = new clUtility();
            clUtility.AddLogLine("clSheetsManager - init...", false);
            // A sub-drawing is one whose three leading sheets eraseEmptySheets will always clear.
            m_eraseHeaderSheets   = IsSubDrawing;
            m_isLastDrawing = isLastDrawing;
            m_documentType = typeManager;
            // A sub-drawing of an Elu document is saved as EluN through saveDocumentType.
            // m_documentType stays Elu for this instance, so numberingSheets still applies its Elu
            // rules.
            if (m_documentType == SheetManagerType.Elu && IsSubDrawing == true)
            {
                objUtility.saveDocumentType(m_IcadApp, SheetManagerType.EluN);
            }
            else
            {
                objUtility.saveDocumentType(m_IcadApp, m_documentType);
            }
            clUtility.AddLogLine("clSheetsManager - end type setting...", false);
            // Elu, EluN and Soc share the ELU layout. m_insert_enclosure is set from isLastDrawing
            // before the builder reads it.
            if (m_documentType == SheetManagerType.Elu || m_documentType == SheetManagerType.EluN || m_documentType == SheetManagerType.Soc)
            {
                if (m_isLastDrawing)
                {
                    m_insert_enclosure = true;
                }
                else
                {
                    m_insert_enclosure = false;
                }
                clSheetsManagerELU();
            }
            else if (m_documentType == SheetManagerType.EluU)
            {
                if (m_isLastDrawing)
                {
                    m_insert_enclosure = true;
                }
                else
                {
                    m_insert_enclosure = false;
                }
                clSheetsManagerELUU();
            }
            else if (m_documentType == SheetManagerType.Mtb)
            {
                clSheetsManagerMTB();
            }
            else if (m_documentType == SheetManagerType.Elb)
            {
                clSheetsManagerELB();
            }
            else if (m_documentType == SheetManagerType.Mtu)
            {
                clSheetsManagerMTU();
            }
            else if (m_documentType == SheetManagerType.Soc)
            {
                clSheetsManagerSOC();
            }
            else
            if (m_documentType == SheetManagerType.Ups)
            {
                clSheetsManagerUPS();
            }
            else
            if (m_documentType == SheetManagerType.Bt)
            {
                clSheetsManagerBT();
            }
            else
            if (m_documentType == SheetManagerType.BtAlt)
            {
            }
            else
            if (m_documentType == SheetManagerType.Mod)
            {
                // Mod, and further below Mi, reuse the BT layout.
                clSheetsManagerBT();
            }
            else
            if (m_documentType == SheetManagerType.ModAlt)
            {
            }
            else
            if (m_documentType == SheetManagerType.Mt)
            {
                clSheetsManagerMT();
            }
            else
            if (m_documentType == SheetManagerType.MtAlt)
            {
            }
            else
            if (m_documentType == SheetManagerType.Mi)
            {
                clSheetsManagerBT();
            }
            else
            if (m_documentType == SheetManagerType.MiAlt)
            {
            }
            else if (m_documentType == SheetManagerType.Knx)
            {
                // Knx gets the second header slot and the caller's fixed count. The default of
                // zero makes the count come from the drawing.
                clSheetsManagerKNX(KNXlastValidSheet, true);
            }
            else if (m_documentType == SheetManagerType.Hvac)
            {
                // Hvac, Hvacb, Suta and Sct all use the row-by-row layout with no fixed count.
                clSheetsManagerHVACB(0);
            }
            else if (m_documentType == SheetManagerType.Hvacb)
            {
                clSheetsManagerHVACB(0);
            }
            else if (m_documentType == SheetManagerType.Hvacs)
            {
                // Hvacs uses the KNX layout without the second header slot and with the count
                // taken from the drawing.
                clSheetsManagerKNX(0, false);
            }
            else if (m_documentType == SheetManagerType.iCab)
            {
                clSheetsManagerICAB();
            }
            else if (m_documentType == SheetManagerType.Suta)
            {
                clSheetsManagerHVACB(0);
            }
            else if (m_documentType == SheetManagerType.Sct)
            {
                clSheetsManagerHVACB(0);
            }            
            else
            {
                // Any type not matched above aborts construction with the UnsupportedFileFormat
                // resource string, leaving no usable instance.
                throw new System.Exception(objUtility.GetResourceString("UnsupportedFileFormat"));
            }
            clUtility.AddLogLine("clSheetsManager - init end...", false);
        }
        /// <summary>
        /// numberingSheets sets this to the number of the last non-empty sheet it wrote. Reading it
        /// after that call gives the last number used.
        /// </summary>
        public int lastSheetNumber
        {
            set
            {
                m_last_sheet_number = value;
            }
            get
            {
                return m_last_sheet_number;
            }
        }
        /// <summary>
        /// numberingSheets overwrites this with its firstSheetNum argument, so a value set here
        /// beforehand does not change the numbering.
        /// </summary>
        public int startSheetNumber
        {
            set
            {
                m_start_sheet_number = value;
            }
            get
            {
                return m_start_sheet_number;
            }
        }
        /// <summary>
        /// Only the ELU builder reads the flag, and only during construction. Setting it afterwards
        /// changes no sheet flags.
        /// </summary>
        public bool insertEnclosure
        {
            set
            {
                m_insert_enclosure = value;
            }
            get
            {
                return m_insert_enclosure;
            }
        }
        /// <summary>
        /// Recomputes IsEmpty for every sheet from the snapshot on its SheetArea rectangle. This
        /// works in both directions, so a sheet flagged empty by its builder can become non-empty
        /// again. Header sheets are treated like any other.
        /// </summary>
        public void checkDeletedSheets()
        {
            clSheet _sheet;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (existEntitiesInArea(_sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1]))
                {
                    _sheet.IsEmpty = false;
                }
                else
                {
                    _sheet.IsEmpty = true;
                }
            }
        }
        /// <summary>
        /// Flags the sheet empty before erasing, so later steps such as compactSheets,
        /// numberingSheets and plotting skip it.
        /// </summary>
        private void deleteSheetContent(clSheet currentSheet)
        {
            currentSheet.IsEmpty = true;
            eraseEntitiesInArea(currentSheet.SheetAreaP1[0], currentSheet.SheetAreaP1[1], currentSheet.SheetAreaP2[0], currentSheet.SheetAreaP2[1]);
        }
        /// <summary>
        /// Clears sheets by rules chosen from the current file's type in fList, not from
        /// m_documentType. KNX files lose the second header slot unless this is the first file of
        /// its type, and always lose the last five sheets. ELU files lose the second header slot
        /// the same way, plus any sheet from index 3 on whose WorkingArea holds no entity.
        /// </summary>
        public void checkDeletedSheetsForDirectPDF(clDataFileList fList, string currentFile )
        {
            clSheet _sheet;
            SheetManagerType typeCurrentFile = fList.getTypeByFileName(currentFile);

            int numSheets = m_Sheets.Count;
            if (typeCurrentFile == SheetManagerType.Knx)
            {
                if (!fList.IsFirstFileByType(currentFile, false) )
                {
                    _sheet = m_Sheets[1];
                    deleteSheetContent(_sheet);
                }
                // These five lookups need at least five sheets; with fewer, List indexing throws
                // ArgumentOutOfRangeException. For example, with 12 sheets, indices 7 to 11 are
                // cleared.
                _sheet = m_Sheets[numSheets - 1];
                deleteSheetContent(_sheet);
                _sheet = m_Sheets[numSheets - 2];
                deleteSheetContent(_sheet);
                _sheet = m_Sheets[numSheets - 3];
                deleteSheetContent(_sheet);
                _sheet = m_Sheets[numSheets - 4];
                deleteSheetContent(_sheet);
                _sheet = m_Sheets[numSheets - 5];
                deleteSheetContent(_sheet);

                
            }
            else
            if (typeCurrentFile == SheetManagerType.Elu || typeCurrentFile == SheetManagerType.EluU)
            {
                // IsFirstFileByType is called with true here and with false in the KNX branch;
                // what that argument selects is decided inside clDataFileList.
                if (!fList.IsFirstFileByType(currentFile, true) )
                {
                    _sheet = m_Sheets[1];
                    deleteSheetContent(_sheet);
                }

                // Starts at 3 so the three ELU header slots are not tested against a working area.
                for (int i = 3; i < numSheets; i++)
                {
                    _sheet = m_Sheets[i];
                    if (!existEntitiesInArea(_sheet.WorkingAreaP1[0], _sheet.WorkingAreaP1[1], _sheet.WorkingAreaP2[0], _sheet.WorkingAreaP2[1]))
                    {
                        deleteSheetContent(_sheet);
                    }
                }
            }
            else
            if (typeCurrentFile == SheetManagerType.EluN)
            {
                // EluN sheets are only thinned when there are more than five. Every index is then
                // tested, headers included.
                if (numSheets > 5)
                {
                    for (int i = 0; i < numSheets; i++)
                    {
                        _sheet = m_Sheets[i];
                        if (!existEntitiesInArea(_sheet.WorkingAreaP1[0], _sheet.WorkingAreaP1[1], _sheet.WorkingAreaP2[0], _sheet.WorkingAreaP2[1]))
                        {
                            deleteSheetContent(_sheet);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Erases the content of every sheet flagged empty. In a sub-drawing, indices 0, 1 and 2
        /// are also flagged and erased, for example the cover and both legends of the ELU layout.
        /// It acts only on flags, so the checks above decide what it removes.
        /// </summary>
        public void eraseEmptySheets()
        {
            clSheet _sheet;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (_sheet.IsEmpty || ( m_eraseHeaderSheets && i == 0) || (m_eraseHeaderSheets && i == 1) || (m_eraseHeaderSheets && i == 2) )
                {
                    _sheet.IsEmpty = true;
                    eraseEntitiesInArea(_sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1]);
                }
            }
        }
        /// <summary>
        /// Moves the content of later non-empty sheets into the lowest empty slot, so used sheets
        /// become contiguous from index 0. Trace with flags F E F E F: sheet 2 moves to slot 1,
        /// giving F F E E F; sheet 4 then moves to slot 2, ending F F F E E. Each move empties slot
        /// i, so a target before i always exists.
        /// </summary>
        public void compactSheets()
        {
            clSheet _sheet;
            int _sheetToCompactID;
            bool _isFirstEmptyFounded = false;
            clSheet _sheetTocompact;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (_sheet.IsEmpty)
                {
                    _isFirstEmptyFounded = true;
                }
                else if (_isFirstEmptyFounded)
                {
                    _sheetToCompactID = getIdForFirstEmptySheet();
                    if (_sheetToCompactID > -1)
                    {
                        _sheetTocompact = m_Sheets[_sheetToCompactID];
                        // The offset is the target's SheetAreaP1 minus the source's SheetAreaP1.
                        // The moved content keeps its position relative to the lower-left corner
                        // of its slot.
                        moveEntitiesInArea(_sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1],
                                            _sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheetTocompact.SheetAreaP1[0], _sheetTocompact.SheetAreaP1[1]);
                        // Swapping the flags lets the next getIdForFirstEmptySheet call return the
                        // next empty slot, and leaves this one free for a later move.
                        m_Sheets[_sheetToCompactID].IsEmpty = false;
                        m_Sheets[i].IsEmpty = true;
                    }
                }
            }
        }
        /// <summary>
        /// Exports one PDF per non-empty sheet. First, each entity crossing a sheet is put on layer
        /// "Sheet-i". Then, for each sheet, every such layer is frozen except the current one, and
        /// fx sets the plot window to the sheet's plot area before exporting, so each file shows
        /// one sheet.
        /// </summary>
        public void plotSheets_Callback(clPdf objPdf, bool isMono, CALLBACKSETWINPLOT fx)
        {

            clSheet _sheet;
            string _currentSheetLayoutName = "";

            // One SelectionSet variable is reused. Clear runs on the previous sheet's set before
            // the named PDFPlot set is added again and selected.
            SeldeVia.SelectionSet ss = new SeldeVia.SelectionSet();
            SeldeVia.Point p1;
            SeldeVia.Point p2;

            //move all sheets to proper layers
            for (int i = 0; i < m_Sheets.Count; i++)
            {

                // Empty sheets get no layer, so nothing in them is reassigned and they are not
                // exported below.
                _sheet = m_Sheets[i];
                if (!_sheet.IsEmpty)
                {
                    // The window is widened by 0.01 at the lower-left, so an entity lying exactly
                    // on that edge is inside the crossing window.
                    p1 = m_IcadApp.Library.CreatePoint(_sheet.SheetAreaP1[0] - 0.01, _sheet.SheetAreaP1[1] - 0.01);
                    p2 = m_IcadApp.Library.CreatePoint(_sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1]);

                    // The layer name comes from the list index, so the freeze loop below can
                    // rebuild every name from j and the current one from i.
                    _currentSheetLayoutName = "Sheet-" + i.ToString();
                    m_IcadApp.ActiveDocument.Layers.Add(_currentSheetLayoutName);

                    ss.Clear();
                    ss = m_IcadApp.ActiveDocument.SelectionSets.Add("PDFPlot");
                    ss.Select(SeldeVia.SelectionSetType.vicSelectionSetCrossingWindow, p1, p2);

                    if (ss.Count > 0)
                    {
                        SeldeVia.Entity entity;
                        // Selection items are indexed from 1 up to Count inclusive.
                        for (int j = 1; j <= ss.Count; j++)
                        {
                            entity = ss.Item(j);
                            // An entity already on a Sheet- layer keeps it, so one that crosses
                            // two sheets belongs to the lower-indexed sheet. It is then frozen
                            // while the later sheet is exported.
                            if (!entity.Layer.Contains("Sheet-"))
                            {
                                entity.Layer = _currentSheetLayoutName;
                            }
                        }

                    }
                }
            }

            //plot sheet 
            List<string> _availableLayers;
            // The layer list is read once, after all sheet layers were created. Only non-empty
            // sheets got a layer, so the freeze loop checks membership before each Item call.
            _availableLayers = m_IcadApp.ActiveDocument.Layers.GetList();

            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (!_sheet.IsEmpty)
                {
                    // All Sheet- layers are frozen first, then the current one is thawed. This
                    // leaves only the current sheet's layer visible among them; entities on other
                    // layers keep their state.
                    for (int j = 0; j < m_Sheets.Count; j++)
                    {
                        _currentSheetLayoutName = "Sheet-" + j.ToString();
                        if (_availableLayers.Contains(_currentSheetLayoutName))
                        {
                            m_IcadApp.ActiveDocument.Layers.Item(_currentSheetLayoutName).Freeze = true;
                        }
                    }

                    _currentSheetLayoutName = "Sheet-" + i.ToString();
                    m_IcadApp.ActiveDocument.Layers.Item(_currentSheetLayoutName).Freeze = false;

                    p1 = m_IcadApp.Library.CreatePoint(_sheet.SheetPlotAreaP1[0], _sheet.SheetPlotAreaP1[1]);
                    p2 = m_IcadApp.Library.CreatePoint(_sheet.SheetPlotAreaP2[0], _sheet.SheetPlotAreaP2[1]);
                    // The plot area corners of the current sheet are handed to fx together with
                    // the application, right before the export.
                    fx(m_IcadApp, p1, p2);

                    // Monochrome.ctb is passed as the plot style for mono output and an empty
                    // string otherwise. Each export takes a fresh name from objPdf, so files
                    // follow sheet order.
                    if (isMono)
                    {
                        m_IcadApp.ActiveDocument.ExportPDF(objPdf.getNextFilename(), "Monochrome.ctb");
                    }
                    else
                    {
                        m_IcadApp.ActiveDocument.ExportPDF(objPdf.getNextFilename(), "");
                    }
                }
            }

            // With no sheets at all, the whole document is exported once, without layer changes or
            // a call to fx.
            if (m_Sheets.Count == 0)
            {
                if (isMono)
                {
                    m_IcadApp.ActiveDocument.ExportPDF(objPdf.getNextFilename(), "Monochrome.ctb");
                }
                else
                {
                    m_IcadApp.ActiveDocument.ExportPDF(objPdf.getNextFilename(), "");
                }
            }
        }
        /// <summary>
        /// Scans the whole list and keeps the last match, so it returns the highest non-empty
        /// index. It returns -1 when every sheet is empty or the list is empty.
        /// </summary>
        private int getLastFullSheet()
        {
            int id = -1;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                if (!m_Sheets[i].IsEmpty)
                {
                    id = i;
                }
            }
            return id;
        }
        /// <summary>
        /// Numbers non-empty sheets in list order starting at firstSheetNum. Empty sheets use no
        /// number. Each current/next pair is written into the title blocks inside that sheet's
        /// area. The method always returns true.
        /// </summary>
        public bool numberingSheets(int firstSheetNum = 1)
        {
            clUtility objUtility = new clUtility();
            clSheet _sheet;

            //cerco l'ultima tavola completa
            int idLastFullSheet = getLastFullSheet();

            bool atLeastOnePageFound = false;
            string currentSheet;
            string nextSheet;

            int curpag;

            SeldeVia.Document doc = m_IcadApp.ActiveDocument;

            m_start_sheet_number = firstSheetNum;

            curpag = m_start_sheet_number;

            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (!_sheet.IsEmpty)
                {
                    // In the last drawing, the last non-empty sheet gets "--" as its next-sheet
                    // value instead of a number. In other drawings, every sheet points to curpag +
                    // 1.
                    if ( (m_isLastDrawing && i == m_Sheets.Count-1) ||  (m_isLastDrawing && i == idLastFullSheet))
                    {
                        nextSheet = "--";
                    }
                    else
                    {
                        nextSheet = (curpag + 1).ToString();
                    }
                    currentSheet = curpag.ToString();
                    
                    //sitema provvisorio per ELU
                    if (m_documentType == SheetManagerType.Elu && curpag == 2 && !atLeastOnePageFound)
                    {
                        if (curpag == 2)
                        {
                            currentSheet = "1a";
                        }
                        curpag = curpag - 1;
                        atLeastOnePageFound = true;
                    }
                    // Elu sheets always get an empty next-sheet value, which replaces both the
                    // number and "--".
                    if (m_documentType == SheetManagerType.Elu) 
                    {
                        nextSheet = "";
                    }

                    setSheetNumberInArea(currentSheet, nextSheet, _sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1]);
                    // Stored before the increment, so it holds the number just written. After the
                    // "1a" sheet it is 1.
                    m_last_sheet_number = curpag;
                    curpag = curpag + 1;
                }
            }
            return true;
        }
        /// <summary>
        /// Runs clPotAttiva once per non-empty sheet, passing the active document and that sheet's
        /// INSERT entries from the snapshot. The file name and folder go only to the clPotAttiva
        /// constructor, and what is inserted is decided inside clPotAttiva. The method always
        /// returns true.
        /// </summary>
        public bool inserMissingPotAttiva(string eluFile, string exeFolder)
        {
            clUtility objUtility = new clUtility();
            clSheet _sheet;
            SeldeVia.Document doc;
            int idLastFullSheet = getLastFullSheet();

            string currentFileName = eluFile;
            string exeFullPath = exeFolder;

            clPotAttiva objPotAttiva = new clPotAttiva(currentFileName, exeFullPath);

            doc = m_IcadApp.ActiveDocument;
            for (int i = 0; i < m_Sheets.Count; i++)
            {
                _sheet = m_Sheets[i];
                if (!_sheet.IsEmpty)
                {
                    List<clEntityRef> objEntities = this.getEntitiesInArea(_sheet.SheetAreaP1[0], _sheet.SheetAreaP1[1], _sheet.SheetAreaP2[0], _sheet.SheetAreaP2[1]);
                    objPotAttiva.execute(doc, objEntities);
                }
            }

            return true;
        }
    }
}
