/*
 * Brings an older installation's files into the format through the configuration tool's
 * importButton, configReplace and migrateAll. File and folder paths reach the tool's dialogs
 * through host.Typed, and message boxes get the Host's default answers. Each test then checks the
 * exact message sequence and the files left in the copied folder. The full migration runs in a
 * second application domain: MigrateOnceOpened prepares the files and starts a timer, then
 * example.exe runs there and the timer acts once its window has a format open.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using SyreRa.EDGE.Forms;
using Xunit;
using R = EDGE_Configuration.My.Resources;

/// <summary>Files of an older installation brought into the format.</summary>
public class MigrationTests
{
    /// <summary>
    /// The old enumeration file defines two simple types with two enumeration values each.
    /// </summary>
    const string OldEnum = @"<?xml version=""1.0"" encoding=""utf-8""?>
<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"">
  <xs:simpleType name=""coc_groups"">
    <xs:restriction base=""xs:string"">
      <xs:maxLength value=""20"" />
      <xs:enumeration value=""PCB"" />
      <xs:enumeration value=""METALS"" />
    </xs:restriction>
  </xs:simpleType>
  <xs:simpleType name=""well_types"">
    <xs:restriction base=""xs:string"">
      <xs:maxLength value=""10"" />
      <xs:enumeration value=""A"" />
      <xs:enumeration value=""B"" />
    </xs:restriction>
  </xs:simpleType>
</xs:schema>";

    static string[] Values(XmlDocument doc, string type)
    {
        var ns = new XmlNamespaceManager(doc.NameTable);
        ns.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema");
        // The XPath uses the XML Schema prefix registered above and returns the enumeration values
        // of one named simpleType in document order.
        return doc.SelectNodes("//xs:simpleType[@name='" + type + "']//xs:enumeration/@value", ns).Cast<XmlNode>().Select(n => n.Value).ToArray();
    }

    /// <summary>
    /// Each run queues the old file's path for the open dialog. After both runs, the old types hold
    /// their values, coc_members keeps the format's own, and a .old copy exists.
    /// </summary>
    [Fact]
    public void AnOldEnumerationFileIsMergedAndTheFormatReopened()   // twice: the second merge reads the first one's file
    {
        using (var host = new Host())
        {
            string old = host.Old("EDGE-enum.xml", OldEnum);
            for (int merge = 1; merge <= 2; merge++)
            {
                host.Typed.Enqueue(old);
                Assert.True(host.Run(tool => Host.Click(tool, "importButton")));
            }
            // Each merge shows the overwrite warning and then the success message, giving four
            // messages for two merges.
            Assert.Equal(new[] { R.msg_CurrentEnumWillBeOverwritten, R.msg_EnumMergeSuccess, R.msg_CurrentEnumWillBeOverwritten, R.msg_EnumMergeSuccess }, host.Messages);
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE-enum.xml"));
            Assert.Equal(new[] { "PCB", "METALS" }, Values(doc, "coc_groups"));
            Assert.Equal(new[] { "A", "B" }, Values(doc, "well_types"));
            Assert.Equal(new[] { "Lead", "Benzene" }, Values(doc, "coc_members"));
            Assert.True(File.Exists(host.File("EDGE-enum.xml.old")));
        }
    }

    [Fact]
    public void AnOldConfigReplacesTheConfigAndIsUpgraded()
    {
        using (var host = new Host())
        {
            // The old config names its tab "Field Samples", with caption Samples.
            host.Typed.Enqueue(host.Old("EDGE_Config.xml", "<Config><ITab><name>Field Samples</name><caption>Samples</caption><visible>false</visible></ITab></Config>"));
            Assert.True(host.Run(tool => Host.Click(tool, "configReplace")));
            Assert.Equal(new[] { R.msg_ConfigFileOverwritten, R.msg_ConfigMergeSuccess }, host.Messages);
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE_Config.xml"));
            Assert.Equal("6.6", doc.DocumentElement.GetAttribute("version"));
            var names = doc.SelectNodes("//ITab/name").Cast<XmlNode>().Select(n => n.InnerText).ToList();
            Assert.Contains("TabFieldSamples", names);
            // The upgrade renames the tab to TabFieldSamples and keeps its caption, and the host's
            // reopened format reads that caption.
            Assert.DoesNotContain("Field Samples", names);
            Assert.Equal("Samples", host.Main.GetFormat().Config.GetTabCaption("TabFieldSamples"));
        }
    }

    /// <summary>The migration writes settings.xml beside the program: the tool runs in the host window that the
    /// start (example.exe) opens on a format copy, in an "EDGE" domain whose entry program it is.</summary>
    [Fact]
    public void AnOlderInstallationIsMigrated()
    {
        // settings.xml is written next to example.exe, so it is read from that folder and deleted
        // there in finally.
        string start = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.exe"), home = Path.GetDirectoryName(start);
        AppDomainSetup setup = AppDomain.CurrentDomain.SetupInformation;
        setup.ShadowCopyFiles = "false"; // the program where it is, as the start runs it (the test runner copies the tests elsewhere)
        // The new domain is named "EDGE" and reuses the current setup with shadow copying off.
        AppDomain domain = AppDomain.CreateDomain("EDGE", null, setup);
        var settings = new XmlDocument();
        try
        {
            // DoCallBack runs the static MigrateOnceOpened inside the new domain and returns once
            // its timer starts. ExecuteAssembly then runs example.exe there, with the copied
            // folder as its argument, until the program ends.
            domain.DoCallBack(MigrateOnceOpened);
            domain.ExecuteAssembly(start, new[] { (string)domain.GetData("folder") });
            // A failure comes back as the exception's text, stored with SetData in the other
            // domain; null means every check passed.
            Assert.Null(domain.GetData("failed"));
            settings.Load(Path.Combine(home, "settings.xml"));
        }
        finally { AppDomain.Unload(domain); File.Delete(Path.Combine(home, "settings.xml")); File.Delete(Path.Combine(home, "settings.xml.old")); }
        Assert.Equal("6.5", settings.DocumentElement.GetAttribute("version"));
        Assert.Null(settings.SelectSingleNode("//Node[@id='EDGEFormatFile']"));
        // The migration drops EDGEFormatFile, renames keys to the EDGE prefix and the "Field
        // Samples" tab to TabFieldSamples.
        Assert.Equal("TabFieldSamples|Location_v1", settings.SelectSingleNode("//Node[@id='EDGE|FormatTabOrder']/@value").Value);
        Assert.Equal("SyreRa.EDGE.BaseForms.ActivityForm", settings.SelectSingleNode("//Node[@id='EDGE|Form']/@value").Value);
    }

    /// <summary>In the "EDGE" domain: a format copy and an old installation; once the start's window has
    /// the format open, Tools' configuration tool migrates it, then the window closes.</summary>
    static void MigrateOnceOpened()
    {
        // open is false because example.exe opens this folder itself.
        var host = new Host(open: false);
        // The old settings file uses OLD-prefixed keys and the old tab and form names that the
        // outer test expects to see converted.
        string old = Path.GetDirectoryName(host.Old("settings.xml", "<Settings><SyreRa.EDGE.Format><Node id=\"OLD|MRURVF\" value=\"OLD.rvf\"/></SyreRa.EDGE.Format>"
            + "<SyreRa.EDGE.Forms.Main><Node id=\"EDGEFormatFile\" value=\"OLD.xsd\"/><Node id=\"OLD|FormatTabOrder\" value=\"Field Samples|Location_v1\"/>"
            + "<Node id=\"OLD|Form\" value=\"EDGE.CustomForms.ActivityForm\"/></SyreRa.EDGE.Forms.Main></Settings>"));
        host.Old("Formats/EDGE/EDGE-enum.xml", OldEnum);
        host.Old("Formats/EDGE/EDGE_Config.xml", "<Config><ITab><name>Field Samples</name><caption>Samples</caption></ITab></Config>");
        // The format's rvf file is copied into the old installation; the migration is then
        // expected to leave an EDGE.rvf.bak in the format folder.
        File.Copy(host.File("EDGE.rvf"), Path.Combine(old, "Formats/EDGE/EDGE.rvf"));
        // The old folder path answers the folder dialog that migrateAll opens.
        host.Typed.Enqueue(old);
        // The folder is handed to the outer domain, which passes it to example.exe.
        AppDomain.CurrentDomain.SetData("folder", host.Folder);
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            // The timer waits for the started window to have a format open, and disposing it makes
            // the migration run once.
            var main = Application.OpenForms.OfType<Main>().FirstOrDefault(m => m.GetFormat() != null);
            if (main == null) return;
            timer.Dispose();
            try
            {
                Assert.True(host.Run(tool => Host.Click(tool, "migrateAll")));
                // The exact order is settings success, two confirmations, then the enumeration and
                // config merges.
                Assert.Equal(new[] { R.msg_SettingsMigrateSuccess, R.msg_ConfirmMigrate, R.msg_ConfirmMigrateSameDirectory, R.msg_EnumMergeSuccess, R.msg_ConfigMergeSuccess }, host.Messages);
                var doc = new XmlDocument();
                doc.Load(host.File("EDGE-enum.xml"));
                Assert.Equal(new[] { "A", "B" }, Values(doc, "well_types"));
                Assert.Equal("Samples", main.GetFormat().Config.GetTabCaption("TabFieldSamples"));
                Assert.True(File.Exists(host.File("EDGE.rvf.bak")));
            }
            catch (Exception ex) { AppDomain.CurrentDomain.SetData("failed", ex.ToString()); }
            finally { main.Close(); host.Dispose(); }
        };
        // The timer ticks inside example.exe's message loop, which starts only after DoCallBack
        // returns.
        timer.Start();
    }
}
