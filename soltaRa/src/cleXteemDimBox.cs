/*
 * Inserts the ATT_DIM_BOX block from the blocchi folder under the given base path into model
 * space. It then fills the block's HEIGHT, WIDTH and DEPTH attributes with the passed strings. The
 * block path goes through clUtility.Conver_BlocchiToCAD before insertion.
 */
using System;
using System.Windows.Forms;

using SeldeVia;

namespace soltaRa
{
    public class cleXteemDimBox
    {
        private String m_exeFolder = "";

        private SeldeVia.Application appObj;

        public cleXteemDimBox(SeldeVia.Application cadapp, String basePath)
        {
            appObj = cadapp;
            m_exeFolder = basePath;
        }

        public void insertAttDimBox(Point pt, String height, String width, String depth)
        {
            Document acadDoc = appObj.ActiveDocument;
            Double X0, Y0;
            BlockInsert blockObj;

            clUtility myClass = new clUtility();

            String blockName = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_DIM_BOX.dwg");

            // A null point places the box at the fixed default position 292, 432.
            if (pt == null)
            {
                X0 = 292;
                Y0 = 432;
            }
            else
            {
                X0 = pt.x;
                Y0 = pt.y;
            }

            Point pInsert = appObj.Library.CreatePoint(X0, Y0);

            blockObj = acadDoc.ModelSpace.InsertBlock(pInsert, blockName, 1, 1, 1, 0);
            myClass.setAttributeInBlock(blockObj, "HEIGHT", height);
            myClass.setAttributeInBlock(blockObj, "WIDTH", width);
            myClass.setAttributeInBlock(blockObj, "DEPTH", depth);
        }

    }
}
