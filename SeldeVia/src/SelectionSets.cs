/*
 * Hands out selection sets without storing them: Item and Add ignore the name, and each call
 * returns a new, empty SelectionSet.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class SelectionSets
    {
        public SelectionSet Item(string name)
        {
            return Add(name);
        }

        public SelectionSet Add(string name)
        {
            return new SelectionSet();
        }
    }
}
