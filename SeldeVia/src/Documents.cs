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
    /// The open documents of one Application; the last one opened is the active one, and its
    /// database is the shared odaOBJ.Instance.Database that the other SeldeVia classes work on.
    /// Like a running CAD program, the Application always has a drawing active: an empty one when
    /// it starts and when its documents are closed.
    /// </summary>
    public class Documents
    {
        private odaOBJ objCAD = odaOBJ.Instance;
        private List<Document> m_Documents = new List<Document>();
        private Document m_ActiveDocument;

        public Documents()
        {
            Activate(Empty());
        }

        internal Document ActiveDocument
        {
            get { return m_ActiveDocument; }
        }

        public Document Open(string FileName)
        {
            Database db = new Database(false, true);
            db.ReadDwgFile(FileName, FileOpenMode.OpenForReadAndAllShare, false, "", false);

            Document Doc = new Document(this, db, FileName);
            m_Documents.Add(Doc);
            Activate(Doc);
            return Doc;
        }

        public void CloseAll(bool SaveChanges = false)
        {
            foreach (Document Doc in m_Documents.ToList())
            {
                Doc.Close(SaveChanges);
            }
        }

        /// <summary>
        /// Called by Document.Close; the document opened before the closed one becomes active.
        /// </summary>
        internal void Remove(Document Doc)
        {
            m_Documents.Remove(Doc);
            if (m_ActiveDocument == Doc)
            {
                Activate(m_Documents.LastOrDefault() ?? Empty());
            }
        }

        private Document Empty()
        {
            return new Document(this, new Database(true, true), "");
        }

        private void Activate(Document Doc)
        {
            m_ActiveDocument = Doc;
            objCAD.Database = Doc.Database;
        }
    }
}
