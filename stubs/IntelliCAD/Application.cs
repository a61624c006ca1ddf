// Stand-in for the IntelliCAD host program's automation objects (a host that is not rebuilt).
// It keeps drawings in memory, saves them as small text files (see DocumentClass) and plots to
// a file through the "IxdeRo PDF Writer" device (see PlotManager). Only the members that the
// product's code calls are here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace IntelliCAD
{
    public interface Application
    {
        Application Application { get; }
        Preferences Preferences { get; }
        Documents Documents { get; }
        PlotManager PlotManager { get; }
        int ProcessID { get; }
        Document ActiveDocument { get; }
        void Quit();
    }

    [ComVisible(true), ProgId("ICAD.Application")]
    public class ApplicationClass : Application
    {
        internal readonly List<DocumentClass> documents = new List<DocumentClass>();
        internal DocumentClass active;

        public ApplicationClass()
        {
            Preferences = new Preferences();
            Documents = new Documents(this);
            PlotManager = new PlotManager(this);
            IntellicadDotNetLoader.RunObjectsTable.Register(this);
            Documents.Add(); // the program starts with a new drawing open
        }

        Application Application.Application { get { return this; } }
        public Preferences Preferences { get; private set; }
        public Documents Documents { get; private set; }
        public PlotManager PlotManager { get; private set; }
        public int ProcessID { get { return System.Diagnostics.Process.GetCurrentProcess().Id; } }
        public Document ActiveDocument { get { return active == null ? null : active.Proxy; } }

        public void Quit()
        {
            foreach (var d in documents.ToArray()) d.Close(false);
            IntellicadDotNetLoader.RunObjectsTable.Unregister(this);
        }
    }

    public class Preferences
    {
        public PreferencesFiles Files { get; } = new PreferencesFiles();
    }

    /// <summary>Search paths. The plotter and plot style folders default to the folders shipped
    /// beside this assembly; the environment variables ICAD_PLOTTERS and ICAD_PLOTSTYLES point
    /// them elsewhere.</summary>
    public class PreferencesFiles
    {
        static readonly string Here = AppDomain.CurrentDomain.BaseDirectory;
        public string PrinterConfigPath { get; set; } = Environment.GetEnvironmentVariable("ICAD_PLOTTERS") ?? Path.Combine(Here, "Plotters");
        public string PrintStylePath { get; set; } = Environment.GetEnvironmentVariable("ICAD_PLOTSTYLES") ?? Path.Combine(Here, "Plot Styles");
        public string PrintOutputPath { get; set; } = Path.GetTempPath();
        public string BlockFilePath { get; set; } = Here;
        public string ColorBookPath { get; set; } = Here;
        public string DrawingFilePath { get; set; } = Here;
        public string FontFilePath { get; set; } = Here;
        public string HelpFilePath { get; set; } = Here;
        public string LogFilePath { get; set; } = Here;
    }

    public class Documents : IEnumerable
    {
        readonly ApplicationClass app;
        internal Documents(ApplicationClass app) { this.app = app; }

        public int Count { get { return app.documents.Count; } }

        /// <summary>Opens a drawing file; the file must exist.</summary>
        public Document Open(string FileName, bool ReadOnly = false)
        {
            if (!File.Exists(FileName)) throw new FileNotFoundException("Drawing not found", FileName);
            return Opened(new DocumentClass(app, FileName));
        }

        /// <summary>A new unnamed drawing, with the content of the template drawing when given.</summary>
        public Document Add(object Template = null)
        {
            string t = Template as string;
            if (!string.IsNullOrEmpty(t) && !File.Exists(t)) throw new FileNotFoundException("Template not found", t);
            return Opened(new DocumentClass(app, null, string.IsNullOrEmpty(t) ? null : t));
        }

        Document Opened(DocumentClass doc)
        {
            app.documents.Add(doc);
            app.active = doc;
            return doc.Proxy;
        }

        // A copy, so a document may be closed while the list is walked.
        public IEnumerator GetEnumerator() { return app.documents.Select(d => d.Proxy).ToList().GetEnumerator(); }
    }

    /// <summary>The "IxdeRo PDF Writer" device: writes the file named in the registry value
    /// HKCU\SOFTWARE\IxdeRo PDF Writer\OutputFile with one line describing each layout plotted.</summary>
    public class PlotManager
    {
        readonly ApplicationClass app;
        string[] layouts = new string[0];
        internal PlotManager(ApplicationClass app) { this.app = app; }

        public int NumberOfCopies { get; set; } = 1;
        public void SetLayoutsToPlot(string[] Layouts) { layouts = Layouts; }

        public void PrintToDevice()
        {
            var doc = app.active ?? throw new InvalidOperationException("No drawing is open");
            string output;
            using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\IxdeRo PDF Writer"))
                output = key == null ? null : key.GetValue("OutputFile") as string;
            if (string.IsNullOrEmpty(output)) throw new InvalidOperationException("The PDF writer has no output file");
            var lines = layouts.Select(name => doc.AllLayouts().First(l => l.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
                .Select(l => "plot " + doc.Name + "|" + l.Describe());
            File.WriteAllLines(output, Enumerable.Repeat("%PDF stand-in", 1).Concat(lines).ToArray());
        }
    }

    /// <summary>Documents are handed out through this proxy: it accepts a cast to any interface
    /// (as a COM object does, such as the program's own IIcadDocument) and calls the document's
    /// member of the same name.</summary>
    class DocumentProxy : RealProxy, IRemotingTypeInfo
    {
        readonly DocumentClass target;
        public DocumentProxy(DocumentClass target) : base(typeof(Document)) { this.target = target; }
        public string TypeName { get; set; }
        public bool CanCastTo(Type fromType, object o) { return true; }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var args = call.Args;
            var method = typeof(DocumentClass).GetMethods().FirstOrDefault(m => m.Name == call.MethodName && m.GetParameters().Length == args.Length);
            if (method == null) return new ReturnMessage(new MissingMethodException("Document", call.MethodName), call);
            try
            {
                return new ReturnMessage(method.Invoke(target, args), args, args.Length, call.LogicalCallContext, call);
            }
            catch (TargetInvocationException e)
            {
                return new ReturnMessage(e.InnerException, call);
            }
        }
    }
}

namespace IntellicadDotNetLoader
{
    /// <summary>Stand-in for the host's running object table: the stand-in applications of this
    /// process register here when created and leave when they quit.</summary>
    public static class RunObjectsTable
    {
        static readonly List<object> running = new List<object>();

        internal static void Register(object app) { lock (running) running.Add(app); }
        internal static void Unregister(object app) { lock (running) running.Remove(app); }

        /// <summary>The running objects whose display name contains the given text, ignoring case,
        /// keyed by display name.</summary>
        public static Dictionary<string, List<object>> GetActiveObjectsList(string name)
        {
            lock (running)
                return running.GroupBy(o => "!" + o.GetType().FullName)
                    .Where(g => g.Key.IndexOf(name, StringComparison.OrdinalIgnoreCase) >= 0)
                    .ToDictionary(g => g.Key, g => g.ToList());
        }
    }
}
