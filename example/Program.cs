// The start: creates the host window and opens it on the format folder (the first argument, else
// 003_Forms/format found upward from the working folder), in the host's "EDGE" AppDomain, with the configuration tool in its Tools menu.
using System;
using System.IO;
using System.Windows.Forms;
using SyreRa.EDGE.Forms;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        string folder = args.Length > 0 ? args[0] : FindFormat(Directory.GetCurrentDirectory());
        SyreRa.EDGE.EdgeDomain.Run(Start, folder);
    }

    static string Start(string folder)
    {
        var main = new SyreRa.EDGE.Forms.Main();
        main.RegisterTabForms(typeof(EDGE.CustomForms.Forms.ActivityForm).Assembly);
        main.AddTool(typeof(EDGE_Configuration.Forms.ConfigurationForm));
        main.Shown += (s, e) => main.OpenFormat(folder);
        Application.Run(main);
        return null;
    }

    static string FindFormat(string dir)
    {
        for (var d = new DirectoryInfo(dir); d != null; d = d.Parent)
        {
            string f = Path.Combine(d.FullName, "003_Forms", "format");
            if (Directory.Exists(f)) return f;
        }
        return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "format");
    }
}
