// Stand-in for the IntelliCAD host program's drawing contents and plot settings (a host that is
// not rebuilt): the tables, entities and plot configurations that the product's code reaches.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace IntelliCAD
{
    public enum PMSpace { vicPaperSpace, vicModelSpace }
    public enum IcPlotType { vicExtents, vicLayout, vicWindow }
    public enum IcPlotRotation { vic0degrees, vic90degrees }
    public enum FileVersions { vicVersionR2007 }
    public enum IcPlotScale { vicToFit, vic1_1, vic1_2, vic1_4, vic1_8, vic1_10, vic1_16, vic1_20, vic1_30, vic1_40, vic1_50, vic1_100, vic2_1, vic4_1, vic8_1, vic10_1, vic100_1 }

    public class Point
    {
        public double x, y, z;
        public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "{0},{1}", x, y); }
    }

    public interface INamed { string Name { get; } }

    /// <summary>A table of the drawing; Item takes an index or a name and throws when absent.</summary>
    public class Table<T> : IEnumerable where T : INamed
    {
        internal readonly List<T> items = new List<T>();
        public int Count { get { return items.Count; } }

        public T Item(object Index)
        {
            if (!(Index is string name)) return items[Convert.ToInt32(Index)];
            return items.FirstOrDefault(i => i.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                ?? throw new ArgumentException("Key not found: " + name);
        }

        public IEnumerator GetEnumerator() { return items.ToList().GetEnumerator(); }
    }

    public class Entity
    {
        public virtual string ObjectName { get { return "AcDbEntity"; } }
    }

    public class Attribute
    {
        internal Attribute(string tag, string text) { TagString = tag; TextString = text; }
        public string TagString { get; private set; }
        public string TextString { get; set; }
    }

    public class BlockInsert : Entity, INamed
    {
        internal readonly List<Attribute> attributes;
        internal BlockInsert(string name, IEnumerable<Attribute> attributes) { Name = name; this.attributes = attributes.ToList(); }
        public override string ObjectName { get { return "AcDbBlockReference"; } }
        public string Name { get; private set; }
        public bool HasAttributes { get { return attributes.Count > 0; } }
        public object GetAttributes() { return attributes.ToArray(); }
    }

    public class ExternalReference : BlockInsert
    {
        internal ExternalReference(string name) : base(name, new Attribute[0]) { }
    }

    public class ModelSpace
    {
        readonly DocumentClass doc;
        internal ModelSpace(DocumentClass doc) { this.doc = doc; }
        public Layout Layout { get { return doc.model; } }

        /// <summary>Attaches a drawing file as a reference; its layers join this drawing as
        /// "name|layer" (layer 0 stays the host's own).</summary>
        public ExternalReference AttachExternalReference(string PathName, string Name, Point InsertionPoint, double XScale, double YScale, double ZScale, double Rotation, bool Overlay)
        {
            // Reads the referenced file as text lines and takes its layers from lines starting
            // "layer ", and ignores InsertionPoint, the scales, Rotation and Overlay; the host
            // attaches a real drawing and places the reference by those arguments.
            if (!File.Exists(PathName)) throw new FileNotFoundException("Reference drawing not found", PathName);
            doc.Blocks.items.Add(new Block(Name, PathName));
            foreach (var line in File.ReadAllLines(PathName).Where(l => l.StartsWith("layer ")))
            {
                var layer = DocumentClass.LayerName(line.Substring(6));
                if (layer != "0") doc.Layers.items.Add(new Layer(Name + "|" + layer));
            }
            return new ExternalReference(Name);
        }
    }

    public class PaperSpace : IEnumerable
    {
        readonly DocumentClass doc;
        internal readonly List<BlockInsert> items = new List<BlockInsert>();
        internal PaperSpace(DocumentClass doc) { this.doc = doc; }
        public Layout Layout { get { return doc.ActiveLayout; } }
        public IEnumerator GetEnumerator() { return items.ToList().GetEnumerator(); }
    }

    public class Block : INamed
    {
        internal Block(string name, string path) { Name = name; Path = path; }
        public string Name { get; private set; }
        internal string Path;
        internal bool Unloaded;
        public void Unload() { Unloaded = true; }
    }

    public class Blocks : Table<Block> { }

    public class Layer : INamed
    {
        internal Layer(string name) { Name = name; }
        public string Name { get; private set; }
        public bool Freeze { get; set; }
    }

    public class Layers : Table<Layer> { }

    public class Layouts : IEnumerable
    {
        readonly DocumentClass doc;
        internal readonly List<Layout> paper = new List<Layout>();
        internal Layouts(DocumentClass doc) { this.doc = doc; }
        public IEnumerator GetEnumerator() { return doc.AllLayouts().ToList().GetEnumerator(); }
    }

    /// <summary>Plot settings. The device's media are the ISO sheets and A1x2x2, named
    /// "UserDefinedMetric (W x HMM)"; RefreshPlotDeviceInfo reads them for the device set.</summary>
    public class PlotConfiguration : INamed
    {
        static readonly string[][] Media = {
            new[] { "A4", "297.00", "210.00" }, new[] { "A3", "420.00", "297.00" }, new[] { "A2", "594.00", "420.00" },
            new[] { "A1", "841.00", "594.00" }, new[] { "A0", "1189.00", "841.00" }, new[] { "A1x2x2", "1682.00", "1188.00" } };
        string[] mediaNames = new string[0];
        Point window1, window2;
        double numerator = 1, denominator = 1;

        internal PlotConfiguration(string name) { Name = name; }
        public string Name { get; set; }
        public string ConfigName { get; set; }
        public string CanonicalMediaName { get; set; }
        public IcPlotRotation PlotRotation { get; set; }
        public IcPlotType PlotType { get; set; } = IcPlotType.vicLayout;
        public Point PlotOrigin { get; set; } = new Point();
        public bool CenterPlot { get; set; }
        public bool UseStandardScale { get; set; } = true;
        public IcPlotScale StandardScale { get; set; } = IcPlotScale.vic1_1;
        public bool PlotWithPlotStyles { get; set; }
        public string StyleSheet { get; set; }

        public void RefreshPlotDeviceInfo()
        {
            // Gives the same six fixed media for any non-empty device name, while the host lists
            // the media of the configured plot device.
            mediaNames = string.IsNullOrEmpty(ConfigName) ? new string[0]
                : Media.Select(m => "UserDefinedMetric (" + m[1] + " x " + m[2] + "MM)").ToArray();
        }

        public string[] GetCanonicalMediaNames() { return mediaNames; }

        public string GetLocaleMediaName(string CanonicalName)
        {
            var m = Media.FirstOrDefault(x => CanonicalName == "UserDefinedMetric (" + x[1] + " x " + x[2] + "MM)");
            return m == null ? CanonicalName : m[0];
        }

        /// <summary>Width and height in mm, read from the media name.</summary>
        public void GetPaperSize(ref double Width, ref double Height)
        {
            var name = CanonicalMediaName ?? "";
            var parts = name.Substring(name.IndexOf('(') + 1).Split('x', 'M').Take(2).ToArray();
            if (parts.Length < 2) { Width = 0; Height = 0; return; }
            Width = double.Parse(parts[0], CultureInfo.InvariantCulture);
            Height = double.Parse(parts[1], CultureInfo.InvariantCulture);
        }

        public void SetWindowToPlot(Point LowerLeft, Point UpperRight) { window1 = LowerLeft; window2 = UpperRight; }
        public void SetCustomScale(double Numerator, double Denominator) { numerator = Numerator; denominator = Denominator; }

        internal string Describe()
        {
            return string.Join(";", new[] {
                "device=" + ConfigName, "media=" + CanonicalMediaName, "rotation=" + PlotRotation, "area=" + PlotType,
                "window=" + (window1 == null ? "" : window1 + " " + window2), "center=" + CenterPlot, "origin=" + PlotOrigin,
                "scale=" + (UseStandardScale ? StandardScale.ToString() : numerator.ToString(CultureInfo.InvariantCulture) + ":" + denominator.ToString(CultureInfo.InvariantCulture)),
                "style=" + StyleSheet });
        }

        internal static PlotConfiguration Parse(string[] f)
        {
            var p = new PlotConfiguration(f[0]);
            var s = f[1].Split(';').Where(x => x.Contains("=")).ToDictionary(x => x.Split('=')[0], x => x.Substring(x.IndexOf('=') + 1));
            p.ConfigName = s["device"];
            p.CanonicalMediaName = s["media"];
            p.PlotRotation = (IcPlotRotation)Enum.Parse(typeof(IcPlotRotation), s["rotation"]);
            p.PlotType = (IcPlotType)Enum.Parse(typeof(IcPlotType), s["area"]);
            p.CenterPlot = bool.Parse(s["center"]);
            p.StyleSheet = s["style"];
            p.UseStandardScale = Enum.TryParse(s["scale"], out IcPlotScale scale);
            p.StandardScale = scale;
            return p;
        }
    }

    public class Layout : PlotConfiguration
    {
        internal Layout(string name) : base(name) { }
    }

    public class PlotConfigurations : Table<PlotConfiguration>
    {
        public PlotConfiguration Add(string Name)
        {
            var p = new PlotConfiguration(Name);
            items.Add(p);
            return p;
        }
    }

    public class XRecord : INamed
    {
        internal XRecord(string name) { Name = name; }
        public string Name { get; private set; }
        internal object[] Data = new object[0];
        /// <summary>
        /// DataType is ignored and only the values are kept, while the host stores each value with
        /// its type code.
        /// </summary>
        public void SetXRecordData(short[] DataType, object[] Data) { this.Data = Data; }
    }

    public class Dictionary : Table<XRecord>, INamed
    {
        internal Dictionary(string name) { Name = name; }
        public string Name { get; private set; }
        public new object Item(object Name) { return base.Item(Name); }

        public XRecord AddXRecord(string Keyword)
        {
            var r = new XRecord(Keyword);
            items.RemoveAll(x => x.Name == Keyword);
            items.Add(r);
            return r;
        }
    }

    public class Dictionaries : Table<Dictionary>
    {
        public Dictionary Add(string Name)
        {
            var d = items.FirstOrDefault(x => x.Name == Name);
            if (d == null) items.Add(d = new Dictionary(Name));
            return d;
        }
    }

    public class TextStyle : INamed
    {
        internal TextStyle(string name) { Name = name; }
        public string Name { get; private set; }
        public string FontFile { get; set; } = "";
        public double Height { get; set; }
    }

    public class TextStyles : Table<TextStyle>
    {
        public TextStyle Add(string Name)
        {
            var t = new TextStyle(Name);
            items.Add(t);
            return t;
        }
    }

    public class Linetype : INamed
    {
        internal Linetype(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public class Linetypes : Table<Linetype> { }
}
