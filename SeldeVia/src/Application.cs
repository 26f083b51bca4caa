using System;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// Entry point of the object model: its documents and point factory. The drawing SDK is
    /// started by the first use of odaOBJ.Instance and shut down by Dispose.
    /// </summary>
    public class Application : IDisposable
    {
        private odaOBJ objCAD = odaOBJ.Instance;
        private Documents m_Documents = new Documents();
        private Library m_Library = new Library();

        public Document ActiveDocument
        {
            get { return m_Documents.ActiveDocument; }
        }

        public Documents Documents
        {
            get { return m_Documents; }
        }

        public Library Library
        {
            get { return m_Library; }
        }

        /// <summary>
        /// Version of the drawing SDK's assembly, e.g. "1.0.0.0".
        /// </summary>
        public string Version
        {
            get { return typeof(Database).Assembly.GetName().Version.ToString(); }
        }

        public string DeveloperName { get; set; }

        public string DeveloperCode { get; set; }

        /// <summary>
        /// Closes every open document without saving.
        /// </summary>
        public void Quit()
        {
            m_Documents.CloseAll(false);
        }

        public void Dispose()
        {
            Quit();
            objCAD.Dispose();
        }
    }
}
