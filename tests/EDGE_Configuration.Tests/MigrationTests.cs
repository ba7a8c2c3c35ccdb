using System.IO;
using System.Linq;
using System.Xml;
using Xunit;
using R = EDGE_Configuration.My.Resources;

/// <summary>C11-C12: files of an older installation brought into the format.</summary>
public class MigrationTests
{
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
        return doc.SelectNodes("//xs:simpleType[@name='" + type + "']//xs:enumeration/@value", ns).Cast<XmlNode>().Select(n => n.Value).ToArray();
    }

    [Fact]
    public void AnOldEnumerationFileIsMergedAndTheFormatReopened()   // C11
    {
        using (var host = new Host())
        {
            host.Typed.Enqueue(host.Old("EDGE-enum.xml", OldEnum));
            Assert.True(host.Run(tool => Host.Click(tool, "importButton")));
            Assert.Equal(new[] { R.msg_CurrentEnumWillBeOverwritten, R.msg_EnumMergeSuccess }, host.Messages);
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE-enum.xml"));
            Assert.Equal(new[] { "PCB", "METALS" }, Values(doc, "coc_groups"));
            Assert.Equal(new[] { "A", "B" }, Values(doc, "well_types"));
            Assert.Equal(new[] { "Lead", "Benzene" }, Values(doc, "coc_members"));
            Assert.True(File.Exists(host.File("EDGE-enum.xml.old")));
        }
    }

    [Fact]
    public void AnOldConfigReplacesTheConfigAndIsUpgraded()   // C12
    {
        using (var host = new Host())
        {
            host.Typed.Enqueue(host.Old("EDGE_Config.xml", "<Config><ITab><name>Field Samples</name><caption>Samples</caption><visible>false</visible></ITab></Config>"));
            Assert.True(host.Run(tool => Host.Click(tool, "configReplace")));
            Assert.Equal(new[] { R.msg_ConfigFileOverwritten, R.msg_ConfigMergeSuccess }, host.Messages);
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE_Config.xml"));
            Assert.Equal("6.6", doc.DocumentElement.GetAttribute("version"));
            var names = doc.SelectNodes("//ITab/name").Cast<XmlNode>().Select(n => n.InnerText).ToList();
            Assert.Contains("TabFieldSamples", names);
            Assert.DoesNotContain("Field Samples", names);
            Assert.Equal("Samples", host.Main.GetFormat().Config.GetTabCaption("TabFieldSamples"));
        }
    }
}

