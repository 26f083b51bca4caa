// Stand-in for the Teigha drawing SDK (see Database.cs): database objects and the entities
// SeldeVia uses (lines, texts, attribute definitions and references, block references).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Teigha.Geometry;
using Teigha.Runtime;

namespace Teigha.DatabaseServices
{
    public enum OpenMode
    {
        ForRead = 0,
        ForWrite = 1
    }

    public struct ObjectId : IEquatable<ObjectId>
    {
        internal readonly DBObject Target;

        internal ObjectId(DBObject target) { Target = target; }

        public static ObjectId Null => default(ObjectId);
        public bool IsValid => Target != null;
        public bool IsErased => Target != null && Target.IsErased;
        public RXClass ObjectClass => Target?.GetRXClass();

        /// <summary>
        /// The mode is ignored, so an object opened ForRead can still be changed; in the SDK,
        /// changing an object opened only for read throws, and opening for write is what allows it.
        /// </summary>
        public DBObject GetObject(OpenMode mode) => Open(false);

        internal DBObject Open(bool openErased)
        {
            if (Target == null)
                throw new Runtime.Exception(ErrorStatus.NullObjectId);
            if (Target.IsErased && !openErased)
                throw new Runtime.Exception(ErrorStatus.WasErased);
            return Target;
        }

        public bool Equals(ObjectId other) => ReferenceEquals(Target, other.Target);
        public override bool Equals(object obj) => obj is ObjectId id && Equals(id);
        public override int GetHashCode() => Target == null ? 0 : Target.GetHashCode();
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
    }

    public class ObjectIdCollection : List<ObjectId>
    {
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
    }

    public class ResultBuffer : RXObject, IEnumerable<TypedValue>
    {
        private readonly List<TypedValue> m_Values = new List<TypedValue>();

        public ResultBuffer(params TypedValue[] values) { m_Values.AddRange(values); }
        public void Add(TypedValue value) => m_Values.Add(value);
        public TypedValue[] AsArray() => m_Values.ToArray();
        public IEnumerator<TypedValue> GetEnumerator() => m_Values.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class DBObject : RXObject
    {
        private static readonly RXClass ObjectClass = new RXClass("AcDbObject", "OBJECT");

        public Database Database { get; internal set; }
        internal DBObject Owner;
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(this);
        public ObjectId OwnerId => Owner == null ? ObjectId.Null : Owner.ObjectId;
        public bool IsErased { get; private set; }

        /// <summary>Extended data: groups that each start with a 1001 registered application name.</summary>
        public ResultBuffer XData { get; set; }

        internal virtual RXClass Class => ObjectClass;
        public RXClass GetRXClass() => Class;

        /// <summary>An erased object leaves its owner at once; ids that hold it see IsErased.</summary>
        public void Erase()
        {
            if (IsErased)
                return;
            IsErased = true;
            Owner?.RemoveOwned(this);
        }

        internal virtual void RemoveOwned(DBObject child)
        {
        }

        /// <summary>Joins the object (and what it owns) to a database under an owner.</summary>
        internal virtual void Attach(Database db, DBObject owner)
        {
            Database = db;
            Owner = owner;
        }

        /// <summary>A detached copy: no database, no owner, the same data.</summary>
        internal virtual DBObject CopyDetached()
        {
            DBObject copy = (DBObject)MemberwiseClone();
            copy.Database = null;
            copy.Owner = null;
            copy.IsErased = false;
            if (XData != null)
                copy.XData = new ResultBuffer(XData.AsArray());
            return copy;
        }
    }

    public abstract class Entity : DBObject
    {
        private string m_Layer;

        /// <summary>An entity in a database can only go on a layer the layer table holds.</summary>
        public string Layer
        {
            get => m_Layer ?? "0";
            set
            {
                if (Database != null && !Database.Layers.Has(value))
                    throw new Runtime.Exception(ErrorStatus.KeyNotFound, "No layer " + value);
                m_Layer = value;
            }
        }

        internal bool HasLayer => m_Layer != null;

        public void SetDatabaseDefaults(Database db)
        {
            // Only the layer is taken from the database here; the SDK's SetDatabaseDefaults also
            // sets the color, linetype, linetype scale, lineweight and other properties from the
            // database's current settings.
            m_Layer = db.ClayerName;
        }

        public abstract Extents3d GeometricExtents { get; }

        public abstract void TransformBy(Matrix3d transform);

        public Entity GetTransformedCopy(Matrix3d transform)
        {
            Entity copy = (Entity)CopyDetached();
            copy.TransformBy(transform);
            return copy;
        }
    }

    public class Line : Entity
    {
        private static readonly RXClass LineClass = new RXClass("AcDbLine", "LINE");

        public Line()
        {
        }

        public Line(Point3d start, Point3d end) { StartPoint = start; EndPoint = end; }

        public Point3d StartPoint { get; set; }
        public Point3d EndPoint { get; set; }
        internal override RXClass Class => LineClass;

        public override Extents3d GeometricExtents
        {
            get
            {
                Extents3d ext = new Extents3d(StartPoint, StartPoint);
                ext.AddPoint(EndPoint);
                return ext;
            }
        }

        public override void TransformBy(Matrix3d transform)
        {
            StartPoint = StartPoint.TransformBy(transform);
            EndPoint = EndPoint.TransformBy(transform);
        }
    }

    public class DBText : Entity
    {
        private static readonly RXClass TextClass = new RXClass("AcDbText", "TEXT");

        public Point3d Position { get; set; }
        public double Height { get; set; } = 2.5;
        public string TextString { get; set; } = "";
        internal override RXClass Class => TextClass;

        /// <summary>The stand-in has no fonts: a character is taken as 0.6 of the height wide.</summary>
        public override Extents3d GeometricExtents =>
            new Extents3d(Position, Position + new Vector3d(0.6 * Height * Math.Max(TextString.Length, 1), Height, 0));

        public override void TransformBy(Matrix3d transform)
        {
            // Only the insertion point moves here; in the SDK a scaling or rotating transform also
            // changes the text's height, rotation and normal.
            Position = Position.TransformBy(transform);
        }
    }

    public class AttributeDefinition : DBText
    {
        private static readonly RXClass AttDefClass = new RXClass("AcDbAttributeDefinition", "ATTDEF");

        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        public bool Invisible { get; set; }
        public bool Constant { get; set; }
        internal override RXClass Class => AttDefClass;
    }

    public class AttributeReference : DBText
    {
        private static readonly RXClass AttribClass = new RXClass("AcDbAttribute", "ATTRIBUTE");

        public string Tag { get; set; } = "";
        public bool Invisible { get; set; }
        internal override RXClass Class => AttribClass;

        /// <summary>
        /// Only the tag, visibility, height, layer, text and position are copied, and only the
        /// position goes through the block transform, so a scaled or rotated insert keeps the
        /// definition's height and angle; the SDK carries the definition's other text properties
        /// too and applies the whole transform to the attribute.
        /// </summary>
        public void SetAttributeFromBlock(AttributeDefinition definition, Matrix3d blockTransform)
        {
            Tag = definition.Tag;
            Invisible = definition.Invisible;
            Height = definition.Height;
            Layer = definition.Layer;
            TextString = definition.TextString;
            Position = definition.Position.TransformBy(blockTransform);
        }
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        private readonly BlockReference m_Owner;
        internal readonly List<AttributeReference> Items = new List<AttributeReference>();

        internal AttributeCollection(BlockReference owner) { m_Owner = owner; }

        public int Count => Items.Count;

        public ObjectId AppendAttribute(AttributeReference attribute)
        {
            Items.Add(attribute);
            attribute.Attach(m_Owner.Database, m_Owner);
            return attribute.ObjectId;
        }

        public IEnumerator<ObjectId> GetEnumerator() => Items.Select(a => a.ObjectId).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        private static readonly RXClass InsertClass = new RXClass("AcDbBlockReference", "INSERT");

        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            Position = position;
            BlockTableRecord = blockTableRecord;
            AttributeCollection = new AttributeCollection(this);
        }

        public Point3d Position { get; set; }
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1, 1, 1);
        public double Rotation { get; set; }
        public ObjectId BlockTableRecord { get; set; }
        public AttributeCollection AttributeCollection { get; private set; }
        internal override RXClass Class => InsertClass;

        internal BlockTableRecord Definition => (BlockTableRecord)BlockTableRecord.Open(true);
        public string Name => Definition.Name;

        /// <summary>
        /// Carries the block's own coordinates (around its origin), scaled and rotated, to the
        /// insertion point.
        /// </summary>
        public Matrix3d BlockTransform => Matrix3d.Displacement(Position - Point3d.Origin)
            * Matrix3d.ScalingAndRotation(ScaleFactors, Rotation) * Matrix3d.Displacement(Point3d.Origin - Definition.Origin);

        public override Extents3d GeometricExtents
        {
            get
            {
                // A reference is measured by what it draws, its block's geometry and its visible
                // attributes; a block with neither by its insertion point.
                Matrix3d transform = BlockTransform;
                List<Point3d> points = new List<Point3d>();
                // Every attribute definition is skipped here, constant ones included, although in
                // the SDK a constant attribute definition is drawn as part of the block's geometry
                // and so counts toward a reference's extents.
                foreach (Entity e in Definition.Entities.Where(e => !(e is AttributeDefinition)))
                {
                    Extents3d inner = e.GeometricExtents;
                    foreach (Point3d corner in new[] { inner.MinPoint, inner.MaxPoint,
                        new Point3d(inner.MinPoint.X, inner.MaxPoint.Y, inner.MinPoint.Z), new Point3d(inner.MaxPoint.X, inner.MinPoint.Y, inner.MaxPoint.Z) })
                        points.Add(corner.TransformBy(transform));
                }
                foreach (Extents3d shown in AttributeCollection.Items.Where(a => !a.Invisible).Select(a => a.GeometricExtents))
                    points.AddRange(new[] { shown.MinPoint, shown.MaxPoint });
                Extents3d ext = points.Count == 0 ? new Extents3d(Position, Position) : new Extents3d(points[0], points[0]);
                foreach (Point3d p in points)
                    ext.AddPoint(p);
                return ext;
            }
        }

        /// <summary>Attribute references go along with their block.</summary>
        public override void TransformBy(Matrix3d transform)
        {
            // Only the insertion point and the attributes move; ScaleFactors and Rotation stay as
            // they are, whereas in the SDK a scaling or rotating transform also updates the
            // reference's scale factors and rotation.
            Position = Position.TransformBy(transform);
            foreach (AttributeReference a in AttributeCollection.Items)
                a.TransformBy(transform);
        }

        /// <summary>A copy holds no attribute references: the copier appends its own.</summary>
        internal override DBObject CopyDetached()
        {
            BlockReference copy = (BlockReference)base.CopyDetached();
            copy.AttributeCollection = new AttributeCollection(copy);
            return copy;
        }

        internal override void Attach(Database db, DBObject owner)
        {
            base.Attach(db, owner);
            foreach (AttributeReference a in AttributeCollection.Items)
                a.Attach(db, this);
        }

        internal override void RemoveOwned(DBObject child) => AttributeCollection.Items.Remove(child as AttributeReference);

        /// <summary>
        /// Appends copies of the block's entities, placed where the reference shows them, to the
        /// space that owns the reference; block references among them keep their attributes. The
        /// reference itself stays.
        /// </summary>
        public void ExplodeToOwnerSpace()
        {
            BlockTableRecord space = (BlockTableRecord)Owner;
            Matrix3d transform = BlockTransform;
            foreach (Entity e in Definition.Entities.ToList())
                space.AppendEntity(CopyWithAttributes(e, transform));
        }

        internal static Entity CopyWithAttributes(Entity e, Matrix3d transform)
        {
            Entity copy = e.GetTransformedCopy(transform);
            if (e is BlockReference source)
                foreach (AttributeReference a in source.AttributeCollection.Items)
                    ((BlockReference)copy).AttributeCollection.AppendAttribute((AttributeReference)a.GetTransformedCopy(transform));
            return copy;
        }
    }
}
