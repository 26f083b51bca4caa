// Plain stand-in for the Teigha drawing SDK, which no package registry serves. It is not the SDK:
// it holds only the types and members that SeldeVia calls (namespaces Teigha.Runtime,
// Teigha.DatabaseServices, Teigha.Geometry, Teigha.GraphicsInterface, Teigha.Colors and
// Teigha.Export_Import) and does their work plainly:
// - an in-memory drawing database: layer, block, registered-application and viewport tables; block
//   definitions with attribute definitions; model space with lines, texts and block references
//   with attribute references; extended data; system variables; the layout dictionary;
// - transactions (changes are made in place; Abort undoes nothing);
// - drawing files in a plain, line-based text format of its own (DrawingFile.cs), read and written
//   under the names the code gives them (.dwg), since DWG can be neither read nor written here;
// - inserting another drawing as a block definition (Insert), Purge and drawing extents;
// - PDF output of a layout's plot window as one page showing its visible texts (PdfExport.cs).
// It does no licensing and draws no screen.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Teigha.Geometry;
using Teigha.Runtime;

namespace Teigha.DatabaseServices
{
    public enum FileOpenMode
    {
        OpenForReadAndAllShare
    }

    /// <summary>Drawing file versions by their file codes, oldest first.</summary>
    public enum DwgVersion
    {
        AC1002,
        AC1003,
        AC1004,
        AC1006,
        AC1009,
        AC1012,
        AC1014,
        AC1015,
        AC1800,
        AC1021,
        AC1024,
        AC1027,
        AC1032,
        Current = AC1032
    }

    public sealed class Database : RXObject
    {
        // System variables a new drawing holds; a value set later keeps the type of its default.
        private readonly Dictionary<string, object> m_Variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["USERI1"] = 0, ["USERI2"] = 0, ["USERI3"] = 0, ["USERI4"] = 0, ["USERI5"] = 0,
            ["USERR1"] = 0.0, ["USERR2"] = 0.0, ["USERR3"] = 0.0, ["USERR4"] = 0.0, ["USERR5"] = 0.0,
            ["INSUNITS"] = 4, ["ATTDIA"] = 0, ["ATTREQ"] = 1
        };

        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager();
            LayerTableId = AddRoot(new LayerTable());
            BlockTableId = AddRoot(new BlockTable());
            RegAppTableId = AddRoot(new RegAppTable());
            ViewportTableId = AddRoot(new ViewportTable());
            LayoutDictionaryId = AddRoot(new DBDictionary());
            if (buildDefaultDrawing)
                AddDefaults();
        }

        public TransactionManager TransactionManager { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId ViewportTableId { get; }
        public ObjectId LayoutDictionaryId { get; }
        public ObjectId CurrentViewportTableRecordId { get; private set; }
        public ObjectId Clayer { get; set; }
        public DwgVersion OriginalFileVersion { get; internal set; } = DwgVersion.Current;
        public Point3d Extmin { get; private set; }
        public Point3d Extmax { get; private set; }

        internal LayerTable Layers => (LayerTable)LayerTableId.Target;
        internal BlockTable Blocks => (BlockTable)BlockTableId.Target;
        internal RegAppTable RegApps => (RegAppTable)RegAppTableId.Target;
        internal BlockTableRecord ModelSpace => (BlockTableRecord)Blocks.Find(BlockTableRecord.ModelSpace);
        internal string ClayerName => Clayer.IsValid ? ((LayerTableRecord)Clayer.Target).Name : "0";
        internal IEnumerable<string> VariableNames => m_Variables.Keys;

        private ObjectId AddRoot(DBObject root)
        {
            root.Attach(this, null);
            return root.ObjectId;
        }

        /// <summary>Layer 0, model and paper space, the active viewport and the Model layout.</summary>
        private void AddDefaults()
        {
            Clayer = Layers.Add(new LayerTableRecord { Name = "0" });
            ObjectId model = Blocks.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Blocks.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            RegApps.Add(new RegAppTableRecord { Name = "ACAD" });
            CurrentViewportTableRecordId = ((ViewportTable)ViewportTableId.Target).Add(new ViewportTableRecord { Name = "*Active" });
            ((DBDictionary)LayoutDictionaryId.Target).SetAt("Model", new Layout { LayoutName = "Model", BlockTableRecordId = model });
        }

        public object GetSystemVariable(string name)
        {
            if (!m_Variables.TryGetValue(name, out object value))
                throw new Runtime.Exception(ErrorStatus.InvalidInput, "Unknown system variable " + name);
            return value;
        }

        public void SetSystemVariable(string name, object value)
        {
            m_Variables[name] = m_Variables.TryGetValue(name, out object old)
                ? Convert.ChangeType(value, old.GetType(), CultureInfo.InvariantCulture)
                : value;
        }

        /// <summary>Reads a drawing file of the stand-in's text format into this empty database.</summary>
        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password, bool partialLoad)
        {
            if (!File.Exists(fileName))
                throw new Runtime.Exception(ErrorStatus.FileNotFound, fileName);
            AddDefaults();
            DrawingFile.Read(this, fileName);
        }

        public void SaveAs(string fileName, DwgVersion version)
        {
            DrawingFile.Write(this, fileName, version);
        }

        /// <summary>
        /// Makes a new block definition named blockName from the source's model space. Layers and
        /// block definitions the source uses come along unless this database has them by name already.
        /// The source is left as it is.
        /// </summary>
        public ObjectId Insert(string blockName, Database source, bool preserveSourceDatabase)
        {
            foreach (LayerTableRecord layer in source.Layers.Records.Where(l => !Layers.Has(l.Name)).ToList())
                Layers.Add((LayerTableRecord)layer.CopyDetached());
            List<BlockTableRecord> added = new List<BlockTableRecord>();
            foreach (BlockTableRecord block in source.Blocks.Records.Cast<BlockTableRecord>().Where(b => !b.IsLayout && !Blocks.Has(b.Name)).ToList())
            {
                Blocks.Add(new BlockTableRecord { Name = block.Name, Origin = block.Origin });
                added.Add(block);
            }
            foreach (BlockTableRecord block in added)
                CopyEntities(block, (BlockTableRecord)Blocks.Find(block.Name));
            ObjectId id = Blocks.Add(new BlockTableRecord { Name = blockName });
            CopyEntities(source.ModelSpace, (BlockTableRecord)id.Target);
            return id;
        }

        private void CopyEntities(BlockTableRecord from, BlockTableRecord to)
        {
            foreach (Entity e in from.Entities)
            {
                Entity copy = BlockReference.CopyWithAttributes(e, Matrix3d.Identity);
                if (copy is BlockReference reference)
                    reference.BlockTableRecord = Blocks[((BlockReference)e).Name];
                to.AppendEntity(copy);
            }
        }

        /// <summary>
        /// Leaves in ids only the block definitions and layers that nothing uses: a block no
        /// reference names, a layer no entity is on (layer 0, the current layer, model and paper
        /// space always stay).
        /// </summary>
        public void Purge(ObjectIdCollection ids)
        {
            List<Entity> entities = Blocks.Records.Cast<BlockTableRecord>().SelectMany(b => b.Entities).ToList();
            List<BlockReference> references = entities.OfType<BlockReference>().ToList();
            HashSet<DBObject> used = new HashSet<DBObject>(references.Select(r => r.Definition));
            used.UnionWith(entities.Concat(references.SelectMany(r => r.AttributeCollection.Items))
                .Select(e => (DBObject)Layers.Find(e.Layer)).Where(l => l != null));
            used.Add(Clayer.Target);
            used.Add(Layers.Find("0"));
            ids.RemoveAll(id => !(id.Target is LayerTableRecord || id.Target is BlockTableRecord b && !b.IsLayout) || used.Contains(id.Target));
        }

        /// <summary>Sets Extmin and Extmax to the extents of model space (unchanged when it is empty).</summary>
        public void UpdateExt(bool bestFit)
        {
            Extents3d? ext = ModelExtents();
            if (ext.HasValue)
            {
                Extmin = ext.Value.MinPoint;
                Extmax = ext.Value.MaxPoint;
            }
        }

        internal Extents3d? ModelExtents()
        {
            Extents3d? result = null;
            foreach (Entity e in ModelSpace.Entities)
            {
                Extents3d ext = e.GeometricExtents;
                if (result.HasValue)
                    ext.AddExtents(result.Value);
                result = ext;
            }
            return result;
        }
    }
}
