// Stand-in for the IntelliCAD host program's drawing object (a host that is not rebuilt).
// A drawing is saved as a small text file, one item a line, and read back by Open:
//   var NAME=VALUE | layer NAME|FROZEN | layout NAME | insert BLOCK|TAG=VALUE... |
//   xref NAME|PATH|UNLOADED | style NAME|FONT|HEIGHT | linetype NAME |
//   plotconfig NAME|settings | xrecord DICT|RECORD|VALUE... | command TEXT
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace IntelliCAD
{
    public interface Document
    {
        string Name { get; }
        bool Active { get; }
        PMSpace ActiveSpace { get; set; }
        bool MSpace { get; set; }
        Layout ActiveLayout { get; set; }
        ModelSpace ModelSpace { get; }
        PaperSpace PaperSpace { get; }
        Layers Layers { get; }
        Layouts Layouts { get; }
        Blocks Blocks { get; }
        PlotConfigurations PlotConfigurations { get; }
        Dictionaries Dictionaries { get; }
        TextStyles TextStyles { get; }
        Linetypes Linetypes { get; }
        void Activate();
        void Save();
        void SaveAs(string FileName, FileVersions Version);
        void Close(bool SaveChanges = true, string FileName = "");
        void SetVariable(string Name, object Value);
        object GetVariable(string Name);
        void SendCommand(string Command);
    }

    public class DocumentClass : Document
    {
        static int unnamed;
        readonly ApplicationClass app;
        string path;
        internal readonly Dictionary<string, object> variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal readonly List<string> commands = new List<string>();
        internal readonly Layout model = new Layout("Model");

        internal DocumentClass(ApplicationClass app, string path, string template = null)
        {
            this.app = app;
            this.path = path;
            Name = path == null ? "Drawing" + ++unnamed + ".dwg" : System.IO.Path.GetFileName(path);
            ModelSpace = new ModelSpace(this);
            PaperSpace = new PaperSpace(this);
            Layers = new Layers();
            Layouts = new Layouts(this);
            Blocks = new Blocks();
            PlotConfigurations = new PlotConfigurations();
            Dictionaries = new Dictionaries();
            TextStyles = new TextStyles();
            Linetypes = new Linetypes();
            if ((path ?? template) != null) Load(path ?? template);
            if (Layers.Count == 0) Layers.items.Add(new Layer("0"));
            if (Layouts.paper.Count == 0) Layouts.paper.Add(new Layout("Layout1"));
            if (TextStyles.Count == 0) TextStyles.Add("Standard");
            if (Linetypes.Count == 0) foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" }) Linetypes.items.Add(new Linetype(n));
            Proxy = (Document)new DocumentProxy(this).GetTransparentProxy();
        }

        internal Document Proxy { get; private set; }
        public string Name { get; private set; }
        public bool Active { get { return app.active == this; } }
        public PMSpace ActiveSpace { get; set; } = PMSpace.vicModelSpace;
        public bool MSpace { get; set; }
        Layout activeLayout;
        public Layout ActiveLayout { get { return activeLayout ?? Layouts.paper[0]; } set { activeLayout = value; } }
        public ModelSpace ModelSpace { get; }
        public PaperSpace PaperSpace { get; }
        public Layers Layers { get; }
        public Layouts Layouts { get; }
        public Blocks Blocks { get; }
        public PlotConfigurations PlotConfigurations { get; }
        public Dictionaries Dictionaries { get; }
        public TextStyles TextStyles { get; }
        public Linetypes Linetypes { get; }

        public void Activate() { app.active = this; }
        public void SetVariable(string Name, object Value) { variables[Name] = Value; }

        public object GetVariable(string Name)
        {
            if (Name.Equals("PLOTTERPATH", StringComparison.OrdinalIgnoreCase) && !variables.ContainsKey(Name))
                return app.Preferences.Files.PrinterConfigPath;
            // A system variable that SetVariable has not set gives null here, except PLOTTERPATH,
            // which falls back to the plotter search path; the host instead reports its own
            // current value for each system variable it defines.
            return variables.TryGetValue(Name, out var v) ? v : null;
        }

        /// <summary>The command is recorded, and saved with the drawing; no LISP is run.</summary>
        public void SendCommand(string Command) { commands.Add(Command); }

        public void Save()
        {
            if (path == null) throw new InvalidOperationException(Name + " has not been saved yet; use SaveAs");
            File.WriteAllLines(path, Lines().ToArray());
        }

        /// <summary>
        /// The Version argument is ignored: the drawing is always written as this stub's text
        /// lines, whereas the host writes it as a drawing file in the file version asked for.
        /// </summary>
        public void SaveAs(string FileName, FileVersions Version)
        {
            path = System.IO.Path.GetFullPath(FileName);
            Name = System.IO.Path.GetFileName(path);
            Save();
        }

        public void Close(bool SaveChanges = true, string FileName = "")
        {
            if (SaveChanges && !string.IsNullOrEmpty(FileName)) SaveAs(FileName, FileVersions.vicVersionR2007);
            else if (SaveChanges && path != null) Save();
            app.documents.Remove(this);
            if (app.active == this) app.active = app.documents.LastOrDefault();
        }

        internal IEnumerable<Layout> AllLayouts() { return new[] { model }.Concat(Layouts.paper); }

        IEnumerable<string> Lines()
        {
            yield return "IntelliCAD stand-in drawing";
            foreach (var v in variables) yield return "var " + v.Key + "=" + Convert.ToString(v.Value, CultureInfo.InvariantCulture);
            foreach (var l in Layers.items) yield return "layer " + l.Name + "|" + (l.Freeze ? 1 : 0);
            foreach (var l in Layouts.paper) yield return "layout " + l.Name;
            foreach (var b in PaperSpace.items) yield return "insert " + string.Join("|", new[] { b.Name }.Concat(b.attributes.Select(a => a.TagString + "=" + a.TextString)));
            foreach (var x in Blocks.items) yield return "xref " + x.Name + "|" + x.Path + "|" + (x.Unloaded ? 1 : 0);
            foreach (var s in TextStyles.items) yield return "style " + s.Name + "|" + s.FontFile + "|" + s.Height.ToString(CultureInfo.InvariantCulture);
            foreach (var l in Linetypes.items) yield return "linetype " + l.Name;
            foreach (var p in PlotConfigurations.items) yield return "plotconfig " + p.Name + "|" + p.Describe();
            foreach (var d in Dictionaries.items) foreach (var r in d.items)
                    yield return "xrecord " + string.Join("|", new[] { d.Name, r.Name }.Concat(r.Data.Select(o => Convert.ToString(o, CultureInfo.InvariantCulture))));
            foreach (var c in commands) yield return "command " + c;
        }

        /// <summary>A layer line is "NAME|FROZEN"; a reference's layer NAME holds a "|" too.</summary>
        internal static string LayerName(string line) { int i = line.LastIndexOf('|'); return i < 0 ? line : line.Substring(0, i); }

        /// <summary>Reads a drawing saved by this stand-in; lines it does not know are skipped.</summary>
        internal void Load(string file)
        {
            foreach (var line in File.ReadAllLines(file))
            {
                int sp = line.IndexOf(' ');
                if (sp < 0) continue;
                string rest = line.Substring(sp + 1);
                var f = rest.Split('|');
                switch (line.Substring(0, sp))
                {
                    case "var": variables[rest.Split('=')[0]] = rest.Substring(rest.IndexOf('=') + 1); break;
                    case "layer": Layers.items.Add(new Layer(LayerName(rest)) { Freeze = rest.EndsWith("|1") }); break;
                    case "layout": Layouts.paper.Add(new Layout(rest)); break;
                    case "insert": PaperSpace.items.Add(new BlockInsert(f[0], f.Skip(1).Select(a => new Attribute(a.Split('=')[0], a.Substring(a.IndexOf('=') + 1))))); break;
                    case "xref": Blocks.items.Add(new Block(f[0], f[1]) { Unloaded = f.Length > 2 && f[2] == "1" }); break;
                    case "style": TextStyles.items.Add(new TextStyle(f[0]) { FontFile = f[1], Height = double.Parse(f[2], CultureInfo.InvariantCulture) }); break;
                    case "linetype": Linetypes.items.Add(new Linetype(rest)); break;
                    case "plotconfig": PlotConfigurations.items.Add(PlotConfiguration.Parse(f)); break;
                    case "xrecord": Dictionaries.Add(f[0]).AddXRecord(f[1]).SetXRecordData(null, f.Skip(2).ToArray<object>()); break;
                    case "command": commands.Add(rest); break;
                }
            }
        }
    }
}
