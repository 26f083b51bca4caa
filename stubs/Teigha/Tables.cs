// Stand-in for the Teigha drawing SDK (see Database.cs): symbol tables and their records, the
// layout dictionary, transactions.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Teigha.Colors;
using Teigha.Geometry;
using Teigha.Runtime;

namespace Teigha.DatabaseServices
{
    public abstract class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
    }

    public class LayerTableRecord : SymbolTableRecord
    {
        public bool IsFrozen { get; set; }
        public bool IsOff { get; set; }
        public Color Color { get; set; } = Color.FromColorIndex(7);
    }

    public class RegAppTableRecord : SymbolTableRecord
    {
    }

    public class ViewportTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; } = 297;
        public double Width { get; set; } = 420;
    }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";

        internal readonly List<Entity> Entities = new List<Entity>();

        public Point3d Origin { get; set; }
        public bool IsLayout => Name.StartsWith("*", StringComparison.Ordinal);
        public bool HasAttributeDefinitions => Entities.Any(e => e is AttributeDefinition);

        /// <summary>An entity with no layer of its own goes on the current layer.</summary>
        public ObjectId AppendEntity(Entity entity)
        {
            Entities.Add(entity);
            entity.Attach(Database, this);
            if (!entity.HasLayer)
                entity.SetDatabaseDefaults(Database);
            return entity.ObjectId;
        }

        internal override void RemoveOwned(DBObject child) => Entities.Remove(child as Entity);

        public IEnumerator<ObjectId> GetEnumerator() => Entities.Select(e => e.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Names are looked up without regard to case; a missing name gives ObjectId.Null.</summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<SymbolTableRecord> Records = new List<SymbolTableRecord>();

        internal SymbolTableRecord Find(string name) =>
            Records.FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// A missing name gives ObjectId.Null here, whereas the SDK's indexer throws for a name the
        /// table lacks.
        /// </summary>
        public ObjectId this[string name] => Find(name)?.ObjectId ?? ObjectId.Null;

        public bool Has(string name) => Find(name) != null;

        public ObjectId Add(SymbolTableRecord record)
        {
            if (Has(record.Name))
                throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, record.Name);
            Records.Add(record);
            record.Attach(Database, this);
            return record.ObjectId;
        }

        internal override void RemoveOwned(DBObject child) => Records.Remove(child as SymbolTableRecord);

        public IEnumerator<ObjectId> GetEnumerator() => Records.Select(r => r.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class LayerTable : SymbolTable
    {
    }

    public class BlockTable : SymbolTable
    {
    }

    public class RegAppTable : SymbolTable
    {
    }

    public class ViewportTable : SymbolTable
    {
    }

    public class DBDictionary : DBObject
    {
        private readonly Dictionary<string, DBObject> m_Entries = new Dictionary<string, DBObject>(StringComparer.OrdinalIgnoreCase);

        public ObjectId GetAt(string key)
        {
            if (!m_Entries.TryGetValue(key, out DBObject value))
                throw new Runtime.Exception(ErrorStatus.KeyNotFound, key);
            return value.ObjectId;
        }

        public ObjectId SetAt(string key, DBObject value)
        {
            m_Entries[key] = value;
            value.Attach(Database, this);
            return value.ObjectId;
        }
    }

    public class Transaction : RXObject
    {
        internal Transaction()
        {
        }

        /// <summary>
        /// The open mode is ignored, so an object got for read can still be changed, unlike the
        /// SDK, which throws when an object opened for read is modified.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.Open(false);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.Open(openErased);

        /// <summary>Objects are added to the database by AppendEntity, Add or AppendAttribute already.</summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
        }

        /// <summary>Changes are made in place at once, so committing has nothing left to write.</summary>
        public void Commit()
        {
        }

        /// <summary>The stand-in keeps no undo record: aborting ends the transaction and undoes nothing.</summary>
        public void Abort()
        {
        }
    }

    public class TransactionManager
    {
        internal TransactionManager()
        {
        }

        public Transaction StartTransaction() => new Transaction();
    }
}
