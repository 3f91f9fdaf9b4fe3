// Stand-in for the CAD system's drawing files: reads and writes the stand-in's own plain text ".dwg" format.
//
// Drawing format (UTF-8 text, one record per line; blank lines and lines starting with '#' are skipped):
//   KIND|name|key=value|key=value ...        fields are separated by '|', which may not occur in values
// Records:
//   DRAWING||pstylemode=1|ctab=L1            header: pstylemode 1 = colour-dependent (.ctb), 0 = named (.stb) styles; current layout
//   LAYER|<name>                             a layer (layer "0" always exists)
//   BLOCK|<name>|tags=TAG1,TAG2|xref=<path>  block definition with attribute tags (xref= makes it an external reference)
//   PAGESETUP|<name>|model=0|handle=2B|<plot keys>   named page setup (model=1: for model space)
//   LAYOUT|<name>|tab=1|handle=2A|setup=<page setup name>|<plot keys>   layout tab; "Model" is model space (tab 0)
//   INSERT|<handle>|layout=<layout>|block=<name>|layer=0|extents=x1,y1,x2,y2|@TAG=value ...   block insert with attribute values
//   SHEETSET|<path of the .dst file>         named-object dictionary entry AcSheetSetData / ShSetFileName
// Plot keys: device=<plotter>|media=<canonical media name>|paper=<width>,<height> (mm; optional when the device has the
//   media)|style=<.ctb or .stb>|rotation=0, 90, 180 or 270|type=Layout, Extents, Display, Limits, View or Window
//   |window=x1,y1,x2,y2|scale=fit or <paper units>:<drawing units>|centered=0 or 1
// Handles are hexadecimal, 20 or more; objects without one get the next free handle. Saving writes this format.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    internal static class DrawingFile
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        sealed class Rec
        {
            public string Kind, Name; public int Line;
            public List<KeyValuePair<string, string>> Keys = new List<KeyValuePair<string, string>>();
            public string this[string key] => Keys.Where(k => k.Key.Equals(key, StringComparison.OrdinalIgnoreCase)).Select(k => k.Value).FirstOrDefault();
        }

        /// <summary>The path itself when it exists, else the same path matched without case, part by part.</summary>
        public static string ResolvePath(string path)
        {
            if (File.Exists(path) || Directory.Exists(path)) return path;
            string full = Path.GetFullPath(path.Replace('\\', Path.DirectorySeparatorChar));
            string dir = Path.GetPathRoot(full);
            foreach (string part in full.Substring(dir.Length).Split(new[] { Path.DirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries))
            {
                string next = Path.Combine(dir, part);
                if (!File.Exists(next) && !Directory.Exists(next) && Directory.Exists(dir))
                    next = Directory.EnumerateFileSystemEntries(dir).FirstOrDefault(e => string.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase)) ?? next;
                dir = next;
            }
            return dir;
        }

        public static void Read(Database db, string path)
        {
            var recs = new List<Rec>();
            string[] lines = File.ReadAllLines(path);
            for (int i = 0; i < lines.Length; i++)
            {
                string t = lines[i].Trim();
                if (t == "" || t.StartsWith("#")) continue;
                string[] f = t.Split('|');
                var r = new Rec { Kind = f[0].Trim().ToUpperInvariant(), Name = f.Length > 1 ? f[1].Trim() : "", Line = i + 1 };
                foreach (string kv in f.Skip(2))
                {
                    int eq = kv.IndexOf('=');
                    if (eq > 0) r.Keys.Add(new KeyValuePair<string, string>(kv.Substring(0, eq).Trim(), kv.Substring(eq + 1).Trim()));
                }
                recs.Add(r);
            }
            foreach (Rec r in recs)
            {
                string h = r.Kind == "INSERT" ? r.Name : r["handle"];
                if (!string.IsNullOrEmpty(h)) db.Reserved.Add(Hex(h, r));
            }
            var tables = (LayerTable)db.LayerTableId.Obj;
            var nod = (DBDictionary)db.NamedObjectsDictionaryId.Obj;
            foreach (Rec r in recs.OrderBy(x => Order(x.Kind)))
            {
                try { ReadRecord(db, r, tables, nod); }
                catch (System.Exception ex) when (!(ex is Runtime.Exception)) { throw Bad(r, ex.Message); }
            }
        }

        static int Order(string kind) => Array.IndexOf(new[] { "DRAWING", "LAYER", "BLOCK", "PAGESETUP", "LAYOUT", "INSERT", "SHEETSET" }, kind);

        static void ReadRecord(Database db, Rec r, LayerTable layers, DBDictionary nod)
        {
            switch (r.Kind)
            {
                case "DRAWING":
                    if (r["pstylemode"] != null) db.PlotStyleMode = r["pstylemode"] != "0";
                    if (r["ctab"] != null) db.CurrentLayoutName = r["ctab"];
                    break;
                case "LAYER":
                    if (!layers.Has(r.Name)) layers.Add(new LayerTableRecord { Name = r.Name });
                    break;
                case "BLOCK":
                    var btr = new BlockTableRecord { Name = r.Name, PathName = r["xref"] ?? "" };
                    db.Blocks.Add(btr);
                    foreach (string tag in (r["tags"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                        btr.AppendEntity(new AttributeDefinition { Tag = tag.Trim() });
                    break;
                case "PAGESETUP":
                    var ps = new PlotSettings(r["model"] == "1") { PlotSettingsName = r.Name };
                    ReadPlotKeys(ps, r);
                    db.Add(ps, Hex(r["handle"], r));
                    ((DBDictionary)db.PlotSettingsDictionaryId.Obj).SetAt(r.Name, ps);
                    break;
                case "LAYOUT":
                    Layout lo = db.FindLayout(r.Name) ?? db.AddLayout(r.Name, Int(r["tab"] ?? "0"), Hex(r["handle"], r));
                    if (r["tab"] != null) lo.TabOrder = Int(r["tab"]);
                    lo.PlotSettingsName = r["setup"] ?? "";
                    ReadPlotKeys(lo, r);
                    break;
                case "INSERT":
                    Layout owner = db.FindLayout(r["layout"] ?? "Model") ?? throw Bad(r, "unknown layout " + r["layout"]);
                    var def = (BlockTableRecord)db.Blocks[r["block"] ?? ""].Obj;
                    double[] e = Nums(r["extents"] ?? "0,0,0,0", 4, r);
                    var br = new BlockReference { Layer = r["layer"] ?? "0", BlockTableRecord = def.ObjectId, Extents = new Extents3d(new Point3d(e[0], e[1], 0), new Point3d(e[2], e[3], 0)) };
                    var space = (BlockTableRecord)owner.BlockTableRecordId.Obj;
                    db.Add(br, Hex(r.Name, r));
                    space.Entities.Add(br.ObjectId);
                    foreach (var kv in r.Keys.Where(k => k.Key.StartsWith("@")))
                    {
                        var att = new AttributeReference { Tag = kv.Key.Substring(1), TextString = kv.Value, Layer = br.Layer };
                        br.AttributeCollection.Ids.Add(db.Add(att));
                    }
                    break;
                case "SHEETSET":
                    var data = new DBDictionary();
                    nod.SetAt("AcSheetSetData", data);
                    data.SetAt("ShSetFileName", new Xrecord { Data = new ResultBuffer(new TypedValue((int)DxfCode.Text, r.Name)) });
                    break;
                default: throw Bad(r, "unknown record " + r.Kind);
            }
        }

        static void ReadPlotKeys(PlotSettings ps, Rec r)
        {
            string device = r["device"], media = r["media"];
            if (device != null)
            {
                ps.PlotConfigurationName = PlotDevices.Find(device)?.Name ?? device;
                ps.CanonicalMediaName = media ?? "";
                PaperMedia m = PlotDevices.Find(device)?.FindMedia(ps.CanonicalMediaName);
                if (m != null) ps.PlotPaperSize = new Point2d(m.Width, m.Height);
            }
            else if (media != null) PlotSettingsValidator.Current.SetCanonicalMediaName(ps, media);
            if (r["paper"] != null) { double[] p = Nums(r["paper"], 2, r); ps.PlotPaperSize = new Point2d(p[0], p[1]); }
            if (r["style"] != null) ps.CurrentStyleSheet = r["style"];
            if (r["rotation"] != null) ps.PlotRotation = (PlotRotation)(Int(r["rotation"]) / 90 % 4);
            if (r["type"] != null) ps.PlotType = (PlotType)Enum.Parse(typeof(PlotType), r["type"], true);
            if (r["window"] != null) { double[] w = Nums(r["window"], 4, r); ps.PlotWindowArea = new Extents2d(w[0], w[1], w[2], w[3]); }
            if (r["centered"] != null) ps.PlotCentered = r["centered"] == "1";
            string scale = r["scale"];
            if (scale != null && scale.Equals("fit", StringComparison.OrdinalIgnoreCase)) { ps.UseStandardScale = true; ps.StdScaleType = StdScaleType.ScaleToFit; }
            else if (scale != null)
            {
                double[] s = Nums(scale.Replace(':', ','), 2, r);
                ps.UseStandardScale = false; ps.CustomPrintScale = new CustomScale(s[0], s[1]); ps.StdScale = s[1] == 0 ? 1 : s[0] / s[1];
            }
        }

        /// <summary>
        /// Only what the record kinds name is written, so layer properties, other named-object
        /// dictionary entries and any entity that is not a block reference in a layout's space are
        /// lost; AutoCAD's SaveAs writes the whole database.
        /// </summary>
        public static void Write(Database db, string path)
        {
            var sb = new StringBuilder("# CadHost stand-in drawing\n");
            sb.Append("DRAWING||pstylemode=").Append(db.PlotStyleMode ? "1" : "0").Append("|ctab=").Append(db.CurrentLayoutName).Append('\n');
            foreach (ObjectId id in (LayerTable)db.LayerTableId.Obj)
                if (((LayerTableRecord)id.Obj).Name != "0") sb.Append("LAYER|").Append(((LayerTableRecord)id.Obj).Name).Append('\n');
            foreach (ObjectId id in db.Blocks)
            {
                var b = (BlockTableRecord)id.Obj;
                if (b.IsLayout) continue;
                sb.Append("BLOCK|").Append(b.Name).Append("|tags=").Append(string.Join(",", b.Entities.Select(x => x.Obj).OfType<AttributeDefinition>().Select(a => a.Tag)));
                if (b.IsFromExternalReference) sb.Append("|xref=").Append(b.PathName);
                sb.Append('\n');
            }
            foreach (DBDictionaryEntry e in (DBDictionary)db.PlotSettingsDictionaryId.Obj)
            {
                var ps = (PlotSettings)e.Value.Obj;
                sb.Append("PAGESETUP|").Append(e.Key).Append("|model=").Append(ps.ModelType ? "1" : "0").Append(H(ps));
                WritePlotKeys(sb, ps);
            }
            foreach (Layout lo in db.Layouts.OrderBy(l => l.TabOrder))
            {
                sb.Append("LAYOUT|").Append(lo.LayoutName).Append("|tab=").Append(lo.TabOrder).Append(H(lo)).Append("|setup=").Append(lo.PlotSettingsName);
                WritePlotKeys(sb, lo);
            }
            foreach (Layout lo in db.Layouts.OrderBy(l => l.TabOrder))
                foreach (BlockReference br in ((BlockTableRecord)lo.BlockTableRecordId.Obj).Entities.Select(x => x.Obj).OfType<BlockReference>())
                {
                    Extents3d x = br.GeometricExtents;
                    sb.Append("INSERT|").Append(br.Handle).Append("|layout=").Append(lo.LayoutName).Append("|block=").Append(br.Name).Append("|layer=").Append(br.Layer)
                      .Append("|extents=").Append(Fmt(x.MinPoint.X, x.MinPoint.Y, x.MaxPoint.X, x.MaxPoint.Y));
                    foreach (ObjectId a in br.AttributeCollection) sb.Append("|@").Append(((AttributeReference)a.Obj).Tag).Append('=').Append(((AttributeReference)a.Obj).TextString);
                    sb.Append('\n');
                }
            var nod = (DBDictionary)db.NamedObjectsDictionaryId.Obj;
            if (nod.Contains("AcSheetSetData") && nod.GetAt("AcSheetSetData").Obj is DBDictionary ssd && ssd.Contains("ShSetFileName")
                && ssd.GetAt("ShSetFileName").Obj is Xrecord xr)
                foreach (TypedValue tv in xr.Data.Where(v => v.TypeCode == (short)DxfCode.Text).Take(1)) sb.Append("SHEETSET|").Append(tv.Value).Append('\n');
            File.WriteAllText(path, sb.ToString());
        }

        static void WritePlotKeys(StringBuilder sb, PlotSettings ps)
        {
            sb.Append("|device=").Append(ps.PlotConfigurationName).Append("|media=").Append(ps.CanonicalMediaName)
              .Append("|paper=").Append(Fmt(ps.PlotPaperSize.X, ps.PlotPaperSize.Y)).Append("|style=").Append(ps.CurrentStyleSheet)
              .Append("|rotation=").Append((int)ps.PlotRotation * 90).Append("|type=").Append(ps.PlotType)
              .Append("|window=").Append(Fmt(ps.PlotWindowArea.MinPoint.X, ps.PlotWindowArea.MinPoint.Y, ps.PlotWindowArea.MaxPoint.X, ps.PlotWindowArea.MaxPoint.Y))
              .Append("|scale=").Append(ps.UseStandardScale && ps.StdScaleType == StdScaleType.ScaleToFit ? "fit" : Fmt(ps.CustomPrintScale.Numerator, ps.CustomPrintScale.Denominator).Replace(',', ':'))
              .Append("|centered=").Append(ps.PlotCentered ? "1" : "0").Append('\n');
        }

        static string H(DBObject o) => o.Handle.Value >= 0x20 ? "|handle=" + o.Handle : "";   // lower ones are remade on reading
        static string Fmt(params double[] v) => string.Join(",", v.Select(x => x.ToString(Inv)));
        static int Int(string s) => int.Parse(s, Inv);
        static long Hex(string s, Rec r)
        {
            if (string.IsNullOrEmpty(s)) return 0;
            long v = long.Parse(s, NumberStyles.HexNumber, Inv);
            if (v < 0x20) throw Bad(r, "handles start at 20");
            return v;
        }
        static double[] Nums(string s, int n, Rec r)
        {
            double[] v = s.Split(',').Select(x => double.Parse(x.Trim(), Inv)).ToArray();
            if (v.Length != n) throw Bad(r, "expected " + n + " numbers: " + s);
            return v;
        }
        static Runtime.Exception Bad(Rec r, string msg) => new Runtime.Exception(ErrorStatus.InvalidInput, "Drawing line " + r.Line + ": " + msg);
    }
}
