using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using EDGE_Configuration.Forms;
using SyreRa.EDGE.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>Runs the configuration tool as the host does, on a copy of the format folder: the host
/// window opens the format, the tool runs Execute, the steps act on its controls, and message boxes
/// and prompts are answered as they come up.</summary>
class Host : IDisposable
{
    public readonly string Folder;
    public readonly Main Main = new Main();
    /// <summary>Texts of the message boxes shown.</summary>
    public readonly List<string> Messages = new List<string>();
    /// <summary>Answers for message boxes (in order; OK/Yes when none is left).</summary>
    public readonly Queue<DialogResult> Answers = new Queue<DialogResult>();
    /// <summary>Texts typed into prompts (question dialog, file dialogs), in order.</summary>
    public readonly Queue<string> Typed = new Queue<string>();

    public Host(bool open = true)
    {
        Folder = Path.Combine(Path.GetTempPath(), "cf-" + Guid.NewGuid().ToString("N"));
        Copy(FormatFolder(), Folder);
        if (open) Main.OpenFormat(Folder);
    }

    public string File(string name) { return Path.Combine(Folder, name); }

    /// <summary>Writes a file of an older installation (under old/ in the test folder); returns its path.</summary>
    public string Old(string name, string text)
    {
        string path = Path.Combine(Folder + "-old", name);
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        System.IO.File.WriteAllText(path, text);
        return path;
    }

    public static string FormatFolder()
    {
        for (var d = new DirectoryInfo(Directory.GetCurrentDirectory()); d != null; d = d.Parent)
        {
            string f = Path.Combine(d.FullName, "003_Forms", "format");
            if (Directory.Exists(f)) return f;
        }
        throw new DirectoryNotFoundException("003_Forms/format");
    }

    static void Copy(string from, string to)
    {
        Directory.CreateDirectory(to);
        foreach (string f in Directory.GetFiles(from)) System.IO.File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
        foreach (string d in Directory.GetDirectories(from)) Copy(d, Path.Combine(to, Path.GetFileName(d)));
    }

    /// <summary>Runs the tool from the host; the steps run once it shows, then Close is pressed if it is still open.</summary>
    public bool Run(Action<ConfigurationForm> steps = null)
    {
        var tool = new ConfigurationForm();
        Exception failed = null;
        tool.Shown += (s, e) => tool.BeginInvoke((Action)(() =>
        {
            try
            {
                if (steps != null) steps(tool);
                if (tool.DialogResult == DialogResult.None) Click(tool, "_closeUltraButton");
            }
            catch (Exception ex) { failed = ex; tool.DialogResult = DialogResult.Cancel; }
        }));
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) => Answer();
        timer.Start();
        try
        {
            bool result = tool.Execute();
            if (failed != null) throw new Exception("A step failed", failed);
            return result;
        }
        finally { timer.Dispose(); }
    }

    void Answer()
    {
        foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
        {
            if (f.GetType().Name == "MessageBoxForm")
            {
                var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                Messages.Add(text == null ? f.Text : (string)text.GetValue(f));
                bool hasOk = f.Controls.OfType<Button>().Any(b => b.Text.Replace("&", "") == "OK");
                f.DialogResult = Answers.Count > 0 ? Answers.Dequeue() : hasOk ? DialogResult.OK : DialogResult.Yes;
            }
            else if (f.GetType().Name == "DialogForm" && f.Controls.OfType<Button>().Any(b => b.Text == "Open"))
            {
                f.Controls.Cast<Control>().Where(c => c.GetType() == typeof(ComboBox)).OrderBy(c => c.Top).First().Text = Typed.Dequeue();
                f.Controls.OfType<Button>().First(b => b.Text == "Open").PerformClick();
            }
            else if (f.GetType().Name == "DialogForm" && f.Controls.OfType<TreeView>().Any())
            {
                var tree = f.Controls.OfType<TreeView>().First();
                ((FolderBrowserDialog)tree.GetType().GetField("parentDialog", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tree)).SelectedPath = Typed.Dequeue();
                f.DialogResult = DialogResult.OK;
            }
            else if (f.Modal && Find<CheckedListBox>(f, "errors") != null)
            {
                var list = Find<CheckedListBox>(f, "errors");
                string text = Typed.Dequeue();
                for (int i = 0; i < list.Items.Count; i++) list.SetItemChecked(i, text.Split('|').Contains((string)list.Items[i]));
                f.AcceptButton.PerformClick();
            }
            else if (f.Modal && (Find<TextBox>(f, "answer") ?? Find<TextBox>(f, "filter")) != null)
            {
                (Find<TextBox>(f, "answer") ?? Find<TextBox>(f, "filter")).Text = Typed.Dequeue();
                f.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick();
            }
        }
    }

    public static T Find<T>(Control root, string name) where T : Control
    {
        return root.Controls.Find(name, true).OfType<T>().FirstOrDefault();
    }

    public static void Click(Control root, string name) { Find<Button>(root, name).PerformClick(); }

    /// <summary>Selects a node of the section tree (by key, or "parentKey/text").</summary>
    public static void Select(Control tool, string path)
    {
        var tree = Find<TreeView>(tool, "_categoryUltraTree");
        string[] parts = path.Split('/');
        TreeNode node = tree.Nodes[parts[0]];
        if (parts.Length > 1) node = node.Nodes.Cast<TreeNode>().First(n => n.Text == parts[1]);
        tree.SelectedNode = node;
    }

    public void Dispose()
    {
        Main.Dispose();
        try { Directory.Delete(Folder, true); if (Directory.Exists(Folder + "-old")) Directory.Delete(Folder + "-old", true); } catch (IOException) { }
    }
}
