using System.Collections.Generic;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// The attribute references of one block reference, numbered from 1 like the other SeldeVia
    /// collections.
    /// </summary>
    public class Attributes
    {
        private List<ObjectId> m_AttributeIds;

        internal Attributes(List<ObjectId> AttributeIds)
        {
            m_AttributeIds = AttributeIds;
        }

        public int Count
        {
            get { return m_AttributeIds.Count; }
        }

        public Attribute Items(int index)
        {
            return new Attribute(m_AttributeIds[index - 1]);
        }

        /// <summary>
        /// The default member, so late-bound Visual Basic reaches it as GetAttributes(i).
        /// </summary>
        public Attribute this[int index]
        {
            get { return Items(index); }
        }
    }

    /// <summary>
    /// An attribute reference; its text is stored as soon as it is set.
    /// </summary>
    public class Attribute : Entity
    {
        public Attribute(ObjectId Id) : base(Id)
        {
        }

        public string TagString
        {
            get { return Read(ent => ((AttributeReference)ent).Tag); }
        }

        public string TextString
        {
            get { return Read(ent => ((AttributeReference)ent).TextString); }
            set { Write(ent => ((AttributeReference)ent).TextString = value); }
        }

        /// <summary>
        /// The setters write to the drawing at once, so nothing is left to update.
        /// </summary>
        public void Update()
        {
        }
    }
}
