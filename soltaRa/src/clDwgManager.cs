/*
 * Merges each queued main drawing with its numbered sub-drawings into one union drawing. addDwg
 * queues main file paths. For each queued file that exists, createDwgsUnion collects name_001.dwg,
 * name_002.dwg and so on. If any are found, it opens the union template, places the main drawing
 * and every sub-drawing side by side, marks the document as EluU and saves it under the main name
 * plus a resource postfix. m_icadApp is set by createDwgsUnion and read by the private helpers it
 * calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using SeldeVia;

#pragma warning disable 0168
#pragma warning disable 0219
#pragma warning disable 649



namespace soltaRa
{
    public class clDwgManager
	{
		private SeldeVia.Application m_icadApp;

		private List<string> m_listMainDwgs = new List<string>();

		private List<string> m_listDwgs = new List<string>();

		/// <summary>
		/// The search loop stops below this bound, so at most 99 sub-drawings (_001 to _099) are
		/// collected.
		/// </summary>
		private int m_maxSubELU = 100;

		public int maxSubELU
		{
			get
			{
				return m_maxSubELU;
			}
		}

		public clDwgManager()
		{
		}

		public void createDwgsUnion(SeldeVia.Application icadApp, string blockFolder)
		{
			m_icadApp = icadApp;
			clUtility utility = new clUtility();
			string resourceString = utility.GetResourceString("UnionPostfix");
            foreach (var item in m_listMainDwgs)
			{
                string fileName = item;
                if (System.IO.File.Exists(fileName))
				{
                    CreateDwgsList(fileName);
					// A main drawing without a _001 sub-drawing gets no union file.
					if (m_listDwgs.Count > 0)
					{
						CreateNewDwg(clUtility.Conver_BlocchiToCAD(blockFolder + "\\UnionTemplate.dwg"));
                        insertDwgs(fileName);
                        utility.saveDocumentType(m_icadApp, SheetManagerType.EluU);
                        saveCurrentDwg(Path.GetDirectoryName(fileName) + "\\" + Path.GetFileNameWithoutExtension(fileName) + resourceString + ".dwg");
					}
				}
			}
		}

		public void addDwg(string fileName)
		{
			m_listMainDwgs.Add(fileName);
		}

		private void CreateDwgsList(string fileName)
		{
			m_listDwgs.Clear();
			string path = Path.GetDirectoryName(fileName) + "\\" + Path.GetFileNameWithoutExtension(fileName);
			// Numbering must be contiguous, because the first missing number ends the search.
			for (int i = 1; i < m_maxSubELU; i++)
			{
				string subDwgName = path + "_" + i.ToString("000") + ".dwg";
				if (!System.IO.File.Exists(subDwgName))
				{
					break;
				}
				m_listDwgs.Add(subDwgName);
			}
		}

		private void CreateNewDwg(string template)
		{
			m_icadApp.Documents.CloseAll(false);
			m_icadApp.Documents.Open(template);
		}

		private string FixDwgFileNameForBlock(string filedwgname)
		{
			return filedwgname.Replace('°', '_').Replace('<', '_').Replace('>', '_').Replace('"', '_').Replace(':', '_').Replace(';', '_').Replace('*', '_').Replace('|', '_')
				.Replace(',', '_')
				.Replace('=', '_')
				.Replace('\'', '_');
		}

		private void insertDwgs(string blkBase)
		{
			// Drawings are laid out left to right, each at Y 1960: the main drawing at X 11, the
			// first sub-drawing at 2261 and the second at 4511.
			int startX = 11;
			int startY = 1960;
			int offsetX = 2250;
			Point insertPoint = m_icadApp.Library.CreatePoint(startX, startY);
            Document activeDocument = m_icadApp.ActiveDocument;
            string blockFile = Path.GetDirectoryName(blkBase) + "\\" + FixDwgFileNameForBlock(Path.GetFileNameWithoutExtension(blkBase) + "__block.dwg");
			// Each drawing is inserted through a temporary copy whose name has the characters
			// listed in FixDwgFileNameForBlock replaced. A leftover copy is deleted first because
			// File.Copy without overwrite fails on an existing target.
			if (System.IO.File.Exists(blockFile))
			{
				System.IO.File.Delete(blockFile);
			}
			System.IO.File.Copy(blkBase, blockFile);
			BlockInsert baseBlock = activeDocument.ModelSpace.InsertBlock(insertPoint, blockFile, 1.0, 1.0, 1.0, 0.0);
			baseBlock.Explode();
			((Entity)baseBlock).Delete();
			System.IO.File.Delete(blockFile);
			insertPoint.x += offsetX;
			foreach (string subDwg in m_listDwgs)
			{
                string fileName = subDwg;
                blockFile = Path.GetDirectoryName(fileName) + "\\" + FixDwgFileNameForBlock(Path.GetFileNameWithoutExtension(fileName) + "__block.dwg");
				if (System.IO.File.Exists(blockFile))
				{
					System.IO.File.Delete(blockFile);
				}
				System.IO.File.Copy(fileName, blockFile);
				BlockInsert subBlock = activeDocument.ModelSpace.InsertBlock(insertPoint, blockFile, 1.0, 1.0, 1.0, 0.0);
				subBlock.Explode();
				((Entity)subBlock).Delete();
				System.IO.File.Delete(blockFile);
				insertPoint.x += offsetX;
			}
		}

		private void saveCurrentDwg(string filename)
		{
			// The view is zoomed to extents before saving so that the saved view shows the whole
			// layout.
			m_icadApp.ActiveDocument.ActiveViewport.ZoomExtents();
			m_icadApp.ActiveDocument.SaveAs(filename);
		}
	}
}
