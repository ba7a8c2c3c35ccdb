/*
 * Runs the tab-form host window for the custom-form tests. The constructor stores user options,
 * registers the tab forms of the assembly that holds ActivityForm, shows the window and opens the
 * folder of the format file. Tests then add rows straight into the EDD tables, select a tab and
 * location with Show, and press toolbar items or buttons with Click. OnDialog answers modal
 * dialogs from a timer. Each UI step is followed by DoEvents and RaiseIdle so pending messages and
 * idle handlers finish before results are read.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE;
using SyreRa.EDGE.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>The host window as example/Program.cs starts it, on the format folder, with the 002 tab forms.</summary>
public sealed class Host : IDisposable
{
    public readonly Main Main = new Main();

    public Host(params string[] options)
    {
        // Options come in key/value pairs, so a trailing key with no value is skipped by the i + 1
        // bound.
        for (int i = 0; i + 1 < options.Length; i += 2)
        {
            // A key is "form|setting", for example "FieldSampleForm|SAMPLE". The count of 2 keeps
            // any further '|' in the setting part. A key with no '|' has no key[1] and throws.
            var key = options[i].Split(new[] { '|' }, 2);
            // For that example, the value is stored for the current user under
            // "FieldSampleForm|EDGE|SAMPLE".
            new UserOptions(key[0], SyreRa.Common.CurrentUser.GetCurrentUser()).SetValue(key[0] + "|EDGE|" + key[1], options[i + 1]);
        }
        Main.RegisterTabForms(typeof(EDGE.CustomForms.Forms.ActivityForm).Assembly);
        Main.Show();
        // OpenFormat takes a directory, so the folder of the format file is passed rather than the
        // file itself.
        Main.OpenFormat(Path.GetDirectoryName(EnumSettingsHelperTests.FormatFile()));
    }

    public DataTable Table(string name) { return Main.Edd.Tables[name]; }

    public DataRow Add(string table, params object[] pairs)
    {
        var row = Table(table).NewRow();
        // Arguments alternate column name and value. Columns that are not named keep the defaults
        // NewRow gives them, and the row joins the table only once every value is set.
        for (int i = 0; i < pairs.Length; i += 2) row[(string)pairs[i]] = pairs[i + 1];
        Table(table).Rows.Add(row);
        return row;
    }

    /// <summary>Shows the tab form of that Name, with the location of that code selected.</summary>
    public T Show<T>(string name, string location = null) where T : Form
    {
        Main.Tabs.SelectedTab = Main.Tabs.TabPages[name];
        if (location != null)
        {
            Main.LocationChooser.ClearSelected();
            // The chooser index is taken as the row's position in Location_v1. Select(...)[0]
            // throws when no row has that code.
            Main.LocationChooser.SelectedIndex = Main.Edd.Tables["Location_v1"].Rows.IndexOf(Main.Edd.Tables["Location_v1"].Select("sys_loc_code = '" + location + "'")[0]);
        }
        Application.DoEvents(); Application.RaiseIdle(EventArgs.Empty);
        // First throws when no registered tab form has that Name, and the cast throws when the
        // form is not a T.
        return (T)Main.TabForms.First(t => t.Name == name).Form;
    }

    /// <summary>Clicks the nth toolbar button or menu item of that caption, else the button of that text.</summary>
    public static void Click(Control form, string caption, int nth = 0)
    {
        Application.DoEvents(); Application.RaiseIdle(EventArgs.Empty);
        // Items are searched depth-first over every ToolStrip, including nested drop-down items.
        // nth counts from 0 among items with the same caption.
        var item = All<ToolStrip>(form).SelectMany(s => Items(s.Items)).Where(i => i.Text == caption).ElementAtOrDefault(nth);
        // With no such item, the first visible Button with that text is pressed. First throws if
        // there is none.
        if (item != null) item.PerformClick(); else All<Button>(form).First(b => b.Text == caption && b.Visible).PerformClick();
        Application.DoEvents(); Application.RaiseIdle(EventArgs.Empty);
    }

    private static System.Collections.Generic.IEnumerable<ToolStripItem> Items(ToolStripItemCollection items)
    {
        foreach (ToolStripItem i in items)
        {
            yield return i;
            if (i is ToolStripDropDownItem) foreach (var d in Items(((ToolStripDropDownItem)i).DropDownItems)) yield return d;
        }
    }

    /// <summary>Answers the next dialog of type T as a user would: act on it, then close it with the result.</summary>
    public static void OnDialog<T>(Action<T> act, DialogResult result, string title = null) where T : Form
    {
        // A modal dialog blocks its caller, so OnDialog must be called before the action that
        // opens the dialog. The forms timer ticks on the UI thread inside the modal loop, checking
        // every 50 ms.
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            var dialog = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && f.Modal && (title == null || f.Text == title));
            if (dialog == null) return;
            // The timer is disposed at the first match, so each call answers one dialog only.
            timer.Dispose();
            // Setting DialogResult closes the modal form; doing it in finally closes the dialog
            // even when act throws.
            try { act(dialog); } finally { dialog.DialogResult = result; }
        };
        timer.Start();
    }

    public static System.Collections.Generic.IEnumerable<T> All<T>(Control parent) where T : Control
    {
        foreach (Control c in parent.Controls)
        {
            if (c is T) yield return (T)c;
            // The search continues inside a matching control too, so nested matches are also
            // returned.
            foreach (var d in All<T>(c)) yield return d;
        }
    }

    public void Dispose() { Main.Dispose(); }
}
