// Stand-in for the CAD system's .NET API (Autodesk.AutoCAD.DatabaseServices): an in-memory drawing
// database read from and saved to the stand-in's text drawing format (see DrawingFile.cs).
// Objects are shared and changed in place: a transaction only hands them out, and Dispose without
// Commit does not roll changes back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using AcRx = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1 }
    public enum DxfCode : short { Text = 1 }
    public enum XrefStatus { NotAnXref = 0, Resolved = 1 }
    public enum DwgVersion { Current = 0 }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
    }

    public struct ObjectId : IEquatable<ObjectId>
    {
        internal readonly DBObject Obj;
        internal ObjectId(DBObject obj) { Obj = obj; }
        public static readonly ObjectId Null = default(ObjectId);
        public bool IsNull => Obj == null;
        public Database Database => Obj?.Database;
        public bool Equals(ObjectId other) => ReferenceEquals(Obj, other.Obj);
        public override bool Equals(object o) => o is ObjectId id && Equals(id);
        public override int GetHashCode() => Obj == null ? 0 : Obj.GetHashCode();
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        /// <summary>
        /// Shows the object's handle in hex, whereas AutoCAD's ObjectId.ToString shows the id's
        /// internal number.
        /// </summary>
        public override string ToString() => "(" + (Obj == null ? "0" : Obj.Handle.ToString()) + ")";
    }

    public abstract class DBObject
    {
        internal Database Db;
        public Database Database => Db;
        public Handle Handle { get; internal set; }
        public ObjectId ObjectId => Db == null ? ObjectId.Null : new ObjectId(this);
        /// <summary>New objects are writable; GetObject sets the state from the open mode.</summary>
        public bool IsWriteEnabled { get; internal set; } = true;
        public void UpgradeOpen() { IsWriteEnabled = true; }
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }
        /// <summary>Lets VB loops read dictionary entries as System.Collections.DictionaryEntry.</summary>
        public static implicit operator DictionaryEntry(DBDictionaryEntry e) => new DictionaryEntry(e.Key, e.Value);
    }

    /// <summary>Ordered dictionary of named objects; keys compare without case.</summary>
    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        readonly List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();
        int IndexOf(string key) => entries.FindIndex(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        public bool Contains(string key) => IndexOf(key) >= 0;
        public ObjectId GetAt(string key)
        {
            int i = IndexOf(key);
            if (i < 0) throw new AcRx.Exception(AcRx.ErrorStatus.KeyNotFound, "Key not found: " + key);
            return entries[i].Value;
        }
        public ObjectId SetAt(string key, DBObject value)
        {
            ObjectId id = Db.Add(value);
            int i = IndexOf(key);
            if (i >= 0) entries[i] = new DBDictionaryEntry(key, id); else entries.Add(new DBDictionaryEntry(key, id));
            return id;
        }
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => entries.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Xrecord : DBObject
    {
        public ResultBuffer Data { get; set; } = new ResultBuffer();
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
    }

    public class ResultBuffer : IEnumerable<TypedValue>
    {
        readonly List<TypedValue> values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { this.values.AddRange(values); }
        public void Add(TypedValue value) { values.Add(value); }
        public TypedValue[] AsArray() => values.ToArray();
        public IEnumerator<TypedValue> GetEnumerator() => values.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Records of a symbol table, in insertion order; names compare without case.</summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<ObjectId> Records = new List<ObjectId>();
        public bool Has(string name) => Find(name) != ObjectId.Null;
        public ObjectId this[string name]
        {
            get
            {
                ObjectId id = Find(name);
                if (id.IsNull) throw new AcRx.Exception(AcRx.ErrorStatus.KeyNotFound, "Not found: " + name);
                return id;
            }
        }
        ObjectId Find(string name) => Records.FirstOrDefault(r => string.Equals(((SymbolTableRecord)r.Obj).Name, name, StringComparison.OrdinalIgnoreCase));
        /// <summary>
        /// This is internal here and does not check that the table is open for write; in AutoCAD,
        /// SymbolTable.Add is public and needs the table open for write.
        /// </summary>
        internal ObjectId Add(SymbolTableRecord rec) { ObjectId id = Db.Add(rec); Records.Add(id); return id; }
        public IEnumerator<ObjectId> GetEnumerator() => Records.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class LayerTableRecord : SymbolTableRecord { }

    /// <summary>A block definition, or the space of a layout; enumerates the ids of its entities.</summary>
    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        internal readonly List<ObjectId> Entities = new List<ObjectId>();
        public ObjectId LayoutId { get; internal set; }
        public bool IsLayout => !LayoutId.IsNull;
        public bool IsAnonymous => !IsLayout && Name.StartsWith("*");
        public string PathName { get; internal set; } = "";
        public bool IsFromExternalReference => PathName != "";
        /// <summary>
        /// Any external reference reports Resolved, whatever the state of its file; AutoCAD reports
        /// the actual state, such as unresolved or file not found.
        /// </summary>
        public XrefStatus XrefStatus => IsFromExternalReference ? XrefStatus.Resolved : XrefStatus.NotAnXref;
        /// <summary>
        /// This is internal here and does not check that the block is open for write; AutoCAD's
        /// AppendEntity is public and throws when the block is not open for write.
        /// </summary>
        internal ObjectId AppendEntity(Entity e) { ObjectId id = Db.Add(e); Entities.Add(id); return id; }
        public IEnumerator<ObjectId> GetEnumerator() => Entities.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
    }

    public class AttributeDefinition : Entity
    {
        public string Tag { get; set; } = "";
    }

    public class AttributeReference : Entity
    {
        public string Tag { get; set; } = "";
        public string TextString { get; set; } = "";
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        internal readonly List<ObjectId> Ids = new List<ObjectId>();
        public IEnumerator<ObjectId> GetEnumerator() => Ids.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        internal Extents3d Extents;
        public ObjectId BlockTableRecord { get; internal set; }
        /// <summary>
        /// This is always the referenced block itself; in AutoCAD, a reference to a dynamic block
        /// gives the dynamic definition here rather than the anonymous block it inserts.
        /// </summary>
        public ObjectId DynamicBlockTableRecord => BlockTableRecord;
        public string Name => (BlockTableRecord.Obj as BlockTableRecord)?.Name ?? "";
        /// <summary>
        /// The position is taken from the lower-left corner of the extents; in AutoCAD the
        /// insertion point is a separate property that need not match the extents.
        /// </summary>
        public Point3d Position => Extents.MinPoint;
        public AttributeCollection AttributeCollection { get; } = new AttributeCollection();
        public Extents3d GeometricExtents => Extents;
    }

    public class ViewTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
    }

    public sealed class Transaction : IDisposable
    {
        readonly Database db;
        internal Transaction(Database db) { this.db = db; }
        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            if (id.IsNull || id.Database != db) throw new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, "Invalid object id " + id);
            id.Obj.IsWriteEnabled = mode == OpenMode.ForWrite;
            return id.Obj;
        }
        public void Commit() { }
        public void Dispose() { }
    }

    public sealed class TransactionManager
    {
        readonly Database db;
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction() => new Transaction(db);
    }

    public sealed class Database : IDisposable
    {
        readonly Dictionary<long, DBObject> byHandle = new Dictionary<long, DBObject>();
        internal readonly HashSet<long> Reserved = new HashSet<long>();
        long nextHandle = 0x20, lowHandle = 1;   // objects made by the constructor get handles below 20
        bool building = true;
        internal string CurrentLayoutName = "Model";

        /// <summary>A new database holds the tables, dictionaries and the Model layout.</summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            var nod = new DBDictionary();
            NamedObjectsDictionaryId = Add(nod);
            LayoutDictionaryId = nod.SetAt("ACAD_LAYOUT", new DBDictionary());
            PlotSettingsDictionaryId = nod.SetAt("ACAD_PLOTSETTINGS", new DBDictionary());
            BlockTableId = Add(new BlockTable());
            LayerTableId = Add(new LayerTable());
            ((LayerTable)LayerTableId.Obj).Add(new LayerTableRecord { Name = "0" });
            AddLayout("Model", 0);
            building = false;
        }

        public TransactionManager TransactionManager { get; }
        public string Filename { get; internal set; } = "";
        public ObjectId NamedObjectsDictionaryId { get; }
        public ObjectId LayoutDictionaryId { get; }
        public ObjectId PlotSettingsDictionaryId { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        /// <summary>True when the drawing uses colour-dependent plot styles (.ctb).</summary>
        public bool PlotStyleMode { get; set; } = true;

        /// <summary>
        /// The share mode, code-page conversion flag and password are ignored.
        /// </summary>
        public void ReadDwgFile(string fileName, FileShare shareMode, bool allowCPConversion, string password)
        {
            string path = DrawingFile.ResolvePath(fileName);
            if (!File.Exists(path)) throw new AcRx.Exception(AcRx.ErrorStatus.FileNotFound, "File not found: " + fileName);
            DrawingFile.Read(this, path);
            Filename = Path.GetFullPath(path);
        }

        /// <summary>
        /// The version is ignored, and the text format is always written.
        /// </summary>
        public void SaveAs(string fileName, DwgVersion version)
        {
            DrawingFile.Write(this, fileName);
            Filename = Path.GetFullPath(fileName);
        }

        /// <summary>
        /// Both createIfNotFound and identifier are ignored, so an unknown handle always throws.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (byHandle.TryGetValue(objHandle.Value, out DBObject o)) return o.ObjectId;
            throw new AcRx.Exception(AcRx.ErrorStatus.KeyNotFound, "Unknown handle " + objHandle);
        }

        /// <summary>
        /// This does nothing; AutoCAD's Database.Dispose releases the native database.
        /// </summary>
        public void Dispose() { }

        internal ObjectId Add(DBObject o, long handle = 0)
        {
            if (o.Db == this) return o.ObjectId;
            if (handle == 0 && building) handle = lowHandle++;
            if (handle == 0) { while (byHandle.ContainsKey(nextHandle) || Reserved.Contains(nextHandle)) nextHandle++; handle = nextHandle; }
            if (byHandle.ContainsKey(handle)) throw new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, "Duplicate handle " + handle.ToString("X"));
            o.Db = this; o.Handle = new Handle(handle);
            byHandle[handle] = o;
            return o.ObjectId;
        }

        internal BlockTable Blocks => (BlockTable)BlockTableId.Obj;
        internal DBDictionary LayoutDict => (DBDictionary)LayoutDictionaryId.Obj;
        internal IEnumerable<Layout> Layouts => LayoutDict.Select(e => (Layout)e.Value.Obj);
        internal Layout FindLayout(string name) => LayoutDict.Contains(name) ? (Layout)LayoutDict.GetAt(name).Obj : null;

        internal Layout AddLayout(string name, int tabOrder, long handle = 0)
        {
            bool model = string.Equals(name, "Model", StringComparison.OrdinalIgnoreCase);
            var layout = new Layout(model) { LayoutName = name, TabOrder = tabOrder };
            ObjectId id = Add(layout, handle);
            var space = new BlockTableRecord { Name = model ? "*Model_Space" : "*Paper_Space" + (Layouts.Count(l => !l.ModelType) == 0 ? "" : (Layouts.Count(l => !l.ModelType) - 1).ToString()) };
            Blocks.Add(space);
            space.LayoutId = id;
            layout.BlockTableRecordId = space.ObjectId;
            var entries = LayoutDict;
            entries.SetAt(name, layout);
            return layout;
        }
    }

    /// <summary>
    /// WorkingDatabase has no setter here and always follows the active document; in AutoCAD it can
    /// be set to another database.
    /// </summary>
    public static class HostApplicationServices
    {
        /// <summary>The active document's database.</summary>
        public static Database WorkingDatabase => ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
    }

    /// <summary>Current layout (tab) of the working database.</summary>
    public sealed class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();
        static Database Db => HostApplicationServices.WorkingDatabase ?? throw new AcRx.Exception(AcRx.ErrorStatus.NoDocument, "No working database.");
        public string CurrentLayout
        {
            get => Db.CurrentLayoutName;
            set
            {
                Layout l = Db.FindLayout(value) ?? throw new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, "No layout " + value);
                Db.CurrentLayoutName = l.LayoutName;
            }
        }
        public ObjectId GetLayoutId(string name) => Db.FindLayout(name)?.ObjectId ?? ObjectId.Null;
    }
}
