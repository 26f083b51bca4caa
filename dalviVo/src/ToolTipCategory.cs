/*
 * Groups tooltip lines under a category. The category name is written only onto the first line
 * added, so only the first row of the group carries the heading. ToolTipLine holds the text
 * columns of one row.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class ToolTipCategory
    {
        public ToolTipCategory(string cat)
        {
            Category = cat;
        }
        private List<ToolTipLine> lines = new List<ToolTipLine>();

        public string Category { get; set; }
        public void Add(ToolTipLine line)
        {
            // This overwrites any Category the incoming line already had. Later lines keep their
            // own Category, which may be non-empty.
            if (lines.Count == 0)
            {
                line.Category = Category;
            }
            lines.Add(line);
        }
        public void Add(string desc, string val, string unit)
        {
            ToolTipLine line = new ToolTipLine("", desc, val, unit);
            if (lines.Count == 0)
            {
                line.Category = Category;
            }
            lines.Add(line);
        }
        public List<ToolTipLine> GetList()
        {
            // Returns the internal list itself, so changes made by callers affect this category.
            return lines;
        }
    }
    public class ToolTipLine
    {
        public string Category { get; set; }
        public string Description { get; set; }
        public string Value { get; set; }
        public string Value2 { get; set; }
        public string Value3 { get; set; }
        public string UPS { get; set; }
        public string Unit { get; set; }

        public ToolTipLine(string cat, string desc, string val, string unit)
        {
            Category = cat;
            Description = desc;
            Value = val;
            Unit = unit;
        }
        /// <summary>
        /// Leaves Category null; ToString still works because string concatenation treats null as
        /// empty.
        /// </summary>
        public ToolTipLine(string desc, string val, string unit)
        {
            Description = desc;
            Value = val;
            Unit = unit;
        }
        public override string ToString()
        {
            return Category + " " + Description + " " + Value + " " + Unit;
        }
    }
}
