/*
 * Types a model-space entity as a Line, reusing the wrapped entity's ObjectId rather than creating
 * geometry.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class Line : Entity
    {
        public Line(Entity ent):base(ent.ObjectId)
        {
               
        }
        public Line()
        {
        }
    }
}
