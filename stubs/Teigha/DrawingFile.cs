// Stand-in for the Teigha drawing SDK (see Database.cs): its drawing file format. DWG can be
// neither read nor written here, so drawings (whatever their name, .dwg included) are kept as
// plain text, one record a line, easy to write by hand:
//
//   DRAWING AC1032                          first line; the version (DwgVersion name) it was saved as
//   VAR USERI5 3                            a system variable: integer, real (with a point) or "text"
//   LAYER CARTIGLIO FROZEN OFF CURRENT COLOR 1   a layer; the flags after the name are optional
//   BLOCK ATT_TAV 0 0 0                     a block definition, base point optional; the entity
//   ...                                     lines up to END belong to it
//   END
//   LINE layer x1 y1 z1 x2 y2 z2
//   TEXT layer x y z height text
//   ATTDEF layer x y z height tag prompt default [INVISIBLE] [CONSTANT]
//   INSERT layer block x y z [sx sy sz rotation]   a block reference; scale 1 and rotation 0
//                                           (radians) unless given
//   ATTRIB layer x y z height tag text [INVISIBLE]   an attribute of the INSERT line above it
//   XDATA 1001 app 1071 7 1010 x y z ...    extended data of the entity line above it: code and
//                                           value pairs; codes 1010-1039 take a point (x y z),
//                                           1040-1059 a real, 1060-1071 an integer, others text
//
// Entity lines outside BLOCK ... END are in model space. Tokens are separated by blanks; a token
// with blanks or quotes (or an empty one) is written in double quotes, with "" for a quote inside.
// Blank lines and lines starting with # are skipped. A layer or block named before it is defined
// is made on first use.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Teigha.Colors;
using Teigha.Geometry;
using Teigha.Runtime;

namespace Teigha.DatabaseServices
{
    internal static class DrawingFile
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal static void Read(Database db, string fileName)
        {
            string[] lines = File.ReadAllLines(fileName, Encoding.UTF8);
            BlockTableRecord space = db.ModelSpace;
            BlockReference insert = null;
            Entity last = null;
            for (int n = 0; n < lines.Length; n++)
            {
                List<string> t = Tokens(lines[n]);
                if (t.Count == 0 || t[0].StartsWith("#", StringComparison.Ordinal))
                    continue;
                try
                {
                    string kind = t[0].ToUpperInvariant();
                    if (n == 0 || kind == "DRAWING")
                    {
                        if (n != 0 || kind != "DRAWING")
                            throw new FormatException("DRAWING must be the first line only");
                        db.OriginalFileVersion = (DwgVersion)Enum.Parse(typeof(DwgVersion), t[1], true);
                        continue;
                    }
                    switch (kind)
                    {
                        case "VAR":
                            db.SetSystemVariable(t[1], Value(t[2]));
                            break;
                        case "LAYER":
                            LayerTableRecord layer = Layer(db, t[1]);
                            List<string> flags = t.Skip(2).Select(f => f.ToUpperInvariant()).ToList();
                            layer.IsFrozen = flags.Contains("FROZEN");
                            layer.IsOff = flags.Contains("OFF");
                            if (flags.Contains("CURRENT"))
                                db.Clayer = layer.ObjectId;
                            if (flags.Contains("COLOR"))
                                layer.Color = Color.FromColorIndex(short.Parse(t[2 + flags.IndexOf("COLOR") + 1], Inv));
                            break;
                        case "BLOCK":
                            space = Block(db, t[1]);
                            space.Origin = t.Count > 2 ? Point(t, 2) : Point3d.Origin;
                            break;
                        case "END":
                            space = db.ModelSpace;
                            break;
                        case "LINE":
                            last = Append(db, space, t[1], new Line(Point(t, 2), Point(t, 5)));
                            break;
                        case "TEXT":
                            last = Append(db, space, t[1], new DBText { Position = Point(t, 2), Height = Number(t[5]), TextString = t[6] });
                            break;
                        case "ATTDEF":
                            last = Append(db, space, t[1], new AttributeDefinition
                            {
                                Position = Point(t, 2), Height = Number(t[5]), Tag = t[6], Prompt = t[7], TextString = t[8],
                                Invisible = Flag(t, 9, "INVISIBLE"), Constant = Flag(t, 9, "CONSTANT")
                            });
                            break;
                        case "INSERT":
                            last = insert = (BlockReference)Append(db, space, t[1], new BlockReference(Point(t, 3), Block(db, t[2]).ObjectId));
                            if (t.Count > 9)
                            {
                                insert.ScaleFactors = new Scale3d(Number(t[6]), Number(t[7]), Number(t[8]));
                                insert.Rotation = Number(t[9]);
                            }
                            break;
                        case "ATTRIB":
                            AttributeReference attribute = new AttributeReference
                            {
                                Position = Point(t, 2), Height = Number(t[5]), Tag = t[6], TextString = t[7], Invisible = Flag(t, 8, "INVISIBLE")
                            };
                            Layer(db, t[1]);
                            attribute.Layer = t[1];
                            (insert ?? throw new FormatException("ATTRIB without an INSERT above it")).AttributeCollection.AppendAttribute(attribute);
                            last = attribute;
                            break;
                        case "XDATA":
                            (last ?? throw new FormatException("XDATA without an entity above it")).XData = XData(db, t);
                            break;
                        default:
                            throw new FormatException("unknown record " + t[0]);
                    }
                }
                catch (System.Exception ex) when (ex is FormatException || ex is ArgumentException || ex is InvalidCastException || ex is OverflowException)
                {
                    throw new Runtime.Exception(ErrorStatus.BadDwgFile, fileName + ":" + (n + 1) + ": " + ex.Message);
                }
            }
        }

        /// <summary>
        /// The SDK writes real DWG laid out for the version asked for; here the version is only
        /// written as a name on the first line, and the records after it are the same whatever
        /// version is given.
        /// </summary>
        internal static void Write(Database db, string fileName, DwgVersion version)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DRAWING ").Append(version).Append('\n');
            foreach (string name in db.VariableNames)
            {
                object value = db.GetSystemVariable(name);
                sb.Append("VAR ").Append(Quote(name)).Append(' ').Append(value is double d ? Real(d) : value is string s ? Quote(s) : Convert.ToString(value, Inv)).Append('\n');
            }
            foreach (LayerTableRecord layer in db.Layers.Records.Cast<LayerTableRecord>())
            {
                sb.Append("LAYER ").Append(Quote(layer.Name));
                if (layer.IsFrozen) sb.Append(" FROZEN");
                if (layer.IsOff) sb.Append(" OFF");
                if (db.Clayer.Target == layer) sb.Append(" CURRENT");
                if (layer.Color.ColorIndex != 7) sb.Append(" COLOR ").Append(layer.Color.ColorIndex);
                sb.Append('\n');
            }
            foreach (BlockTableRecord block in db.Blocks.Records.Cast<BlockTableRecord>().Where(b => !b.IsLayout))
            {
                sb.Append("BLOCK ").Append(Quote(block.Name)).Append(' ').Append(Point(block.Origin)).Append('\n');
                foreach (Entity e in block.Entities)
                    WriteEntity(sb, e, "  ");
                sb.Append("END\n");
            }
            foreach (Entity e in db.ModelSpace.Entities)
                WriteEntity(sb, e, "");
            File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(false));
        }

        private static void WriteEntity(StringBuilder sb, Entity e, string indent)
        {
            sb.Append(indent);
            string layer = Quote(e.Layer);
            switch (e)
            {
                case Line l:
                    sb.Append("LINE ").Append(layer).Append(' ').Append(Point(l.StartPoint)).Append(' ').Append(Point(l.EndPoint));
                    break;
                case AttributeDefinition a:
                    sb.Append("ATTDEF ").Append(layer).Append(' ').Append(Point(a.Position)).Append(' ').Append(a.Height.ToString("R", Inv))
                        .Append(' ').Append(Quote(a.Tag)).Append(' ').Append(Quote(a.Prompt)).Append(' ').Append(Quote(a.TextString))
                        .Append(a.Invisible ? " INVISIBLE" : "").Append(a.Constant ? " CONSTANT" : "");
                    break;
                case AttributeReference a:
                    sb.Append("ATTRIB ").Append(layer).Append(' ').Append(Point(a.Position)).Append(' ').Append(a.Height.ToString("R", Inv))
                        .Append(' ').Append(Quote(a.Tag)).Append(' ').Append(Quote(a.TextString)).Append(a.Invisible ? " INVISIBLE" : "");
                    break;
                case DBText t:
                    sb.Append("TEXT ").Append(layer).Append(' ').Append(Point(t.Position)).Append(' ').Append(t.Height.ToString("R", Inv)).Append(' ').Append(Quote(t.TextString));
                    break;
                case BlockReference r:
                    sb.Append("INSERT ").Append(layer).Append(' ').Append(Quote(r.Name)).Append(' ').Append(Point(r.Position));
                    if (!r.ScaleFactors.Equals(new Scale3d(1, 1, 1)) || r.Rotation != 0)
                        sb.Append(' ').Append(Point(new Point3d(r.ScaleFactors.X, r.ScaleFactors.Y, r.ScaleFactors.Z))).Append(' ').Append(r.Rotation.ToString("R", Inv));
                    break;
            }
            sb.Append('\n');
            if (e.XData != null)
            {
                sb.Append(indent).Append("XDATA");
                foreach (TypedValue v in e.XData)
                    sb.Append(' ').Append(v.TypeCode).Append(' ').Append(XValue(v));
                sb.Append('\n');
            }
            if (e is BlockReference reference)
                foreach (AttributeReference a in reference.AttributeCollection.Items)
                    WriteEntity(sb, a, indent + "  ");
        }

        private static string XValue(TypedValue v)
        {
            if (v.TypeCode >= 1010 && v.TypeCode <= 1039)
                return Point((Point3d)v.Value);
            if (v.TypeCode >= 1040 && v.TypeCode <= 1059)
                return Convert.ToDouble(v.Value, Inv).ToString("R", Inv);
            if (v.TypeCode >= 1060 && v.TypeCode <= 1071)
                return Convert.ToInt64(v.Value, Inv).ToString(Inv);
            return Quote(Convert.ToString(v.Value, Inv));
        }

        private static ResultBuffer XData(Database db, List<string> t)
        {
            ResultBuffer rb = new ResultBuffer();
            for (int i = 1; i < t.Count; i += 2)
            {
                int code = int.Parse(t[i], Inv);
                if (code >= 1010 && code <= 1039)
                {
                    rb.Add(new TypedValue(code, Point(t, i + 1)));
                    i += 2;
                }
                else if (code >= 1040 && code <= 1059)
                    rb.Add(new TypedValue(code, Number(t[i + 1])));
                else if (code >= 1060 && code <= 1070)
                    rb.Add(new TypedValue(code, short.Parse(t[i + 1], Inv)));
                else if (code == 1071)
                    rb.Add(new TypedValue(code, int.Parse(t[i + 1], Inv)));
                else
                {
                    rb.Add(new TypedValue(code, t[i + 1]));
                    if (code == 1001 && !db.RegApps.Has(t[i + 1]))
                        db.RegApps.Add(new RegAppTableRecord { Name = t[i + 1] });
                }
            }
            return rb;
        }

        private static Entity Append(Database db, BlockTableRecord space, string layer, Entity e)
        {
            Layer(db, layer);
            e.Layer = layer;
            space.AppendEntity(e);
            return e;
        }

        private static LayerTableRecord Layer(Database db, string name) =>
            (LayerTableRecord)db.Layers.Find(name) ?? (LayerTableRecord)db.Layers.Add(new LayerTableRecord { Name = name }).Target;

        private static BlockTableRecord Block(Database db, string name) =>
            (BlockTableRecord)db.Blocks.Find(name) ?? (BlockTableRecord)db.Blocks.Add(new BlockTableRecord { Name = name }).Target;

        private static bool Flag(List<string> t, int from, string flag) =>
            t.Skip(from).Any(f => string.Equals(f, flag, StringComparison.OrdinalIgnoreCase));

        private static double Number(string s) => double.Parse(s, NumberStyles.Float, Inv);

        private static Point3d Point(List<string> t, int i) => new Point3d(Number(t[i]), Number(t[i + 1]), Number(t[i + 2]));

        private static object Value(string s) =>
            int.TryParse(s, NumberStyles.Integer, Inv, out int i) ? i
            : double.TryParse(s, NumberStyles.Float, Inv, out double d) ? d
            : (object)s;

        /// <summary>A real keeps a point, so that it reads back as a real.</summary>
        private static string Real(double d)
        {
            string s = d.ToString("R", Inv);
            return s.IndexOfAny(new[] { '.', 'E' }) < 0 ? s + ".0" : s;
        }

        private static string Point(Point3d p) => string.Join(" ", new[] { p.X, p.Y, p.Z }.Select(d => d.ToString("R", Inv)));

        private static string Quote(string s) =>
            s.Length > 0 && !s.Any(c => char.IsWhiteSpace(c) || c == '"') && s[0] != '#' ? s : "\"" + s.Replace("\"", "\"\"") + "\"";

        private static List<string> Tokens(string line)
        {
            List<string> tokens = new List<string>();
            int i = 0;
            while (i < line.Length)
            {
                if (char.IsWhiteSpace(line[i]))
                {
                    i++;
                    continue;
                }
                StringBuilder token = new StringBuilder();
                if (line[i] == '"')
                {
                    for (i++; i < line.Length; i++)
                    {
                        if (line[i] == '"' && (i + 1 >= line.Length || line[i + 1] != '"'))
                            break;
                        if (line[i] == '"')
                            i++;
                        token.Append(line[i]);
                    }
                    i++;
                }
                else
                    while (i < line.Length && !char.IsWhiteSpace(line[i]))
                        token.Append(line[i++]);
                tokens.Add(token.ToString());
            }
            return tokens;
        }
    }
}
