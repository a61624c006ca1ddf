// Example: the host's part for the iutility library. The CAD program loads iutility into its own
// process; here the stand-in application plays the host, which starts with a new drawing, and a few
// DLLWrapper members are called. The library reads IxdeRoBRAND.in and IxdeRoBRANDLine.config
// beside iutility.dll. Run with MONO_IOMAP=all (the library's paths use '\').
using System;
using System.IO;
using System.Linq;
using iutility;

class Program
{
    static void Main()
    {
        var app = new IntelliCAD.ApplicationClass();

        DLLWrapper.SetVar(0);
        DLLWrapper.RunCommand("(princ \"Hello\") ");
        DLLWrapper.LoadIxdeRoBRAND2_acadlsp();
        Console.WriteLine("Text styles: " + string.Join(", ", DLLWrapper.GetTextStyleList()));
        Console.WriteLine("Colour 255,128,0 is ACI " + DLLWrapper.RGBtoACI("255,128,0"));
        Console.WriteLine("Host key: " + DLLWrapper.GetRegisterkey());
        DLLWrapper.SetEnvironment("ExampleSetting", "42");
        Console.WriteLine("ExampleSetting = " + DLLWrapper.GetEnvironment("ExampleSetting"));
        Console.WriteLine("Line widths: " + string.Join(" ", DLLWrapper.GetPlineWList().Select(w => w.ValueMember)));
        Console.WriteLine("Text heights: " + string.Join("; ", DLLWrapper.GetTexHeightList().GetKeys().Cast<string>()));

        string drawing = Path.Combine(Path.GetTempPath(), "iutility-example.dwg");
        app.ActiveDocument.SaveAs(drawing, IntelliCAD.FileVersions.vicVersionR2007);
        Console.WriteLine("Saved drawing " + drawing + ":");
        Console.Write(File.ReadAllText(drawing));
        app.Quit();
    }
}
