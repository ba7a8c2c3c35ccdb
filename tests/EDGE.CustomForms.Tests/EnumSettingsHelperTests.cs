/*
 * Checks that EnumSettingsHelper reads the COC groups and members, in order, from the EDGE.xsd
 * format.
 */
using System.IO;
using EDGE.CustomForms.Helpers;
using SyreRa.EDP;
using Xunit;

public class EnumSettingsHelperTests
{
    /// <summary>
    /// Walks from the working directory up to the root and returns the first
    /// 003_Forms/format/EDGE.xsd found; if there is none, it throws FileNotFoundException.
    /// </summary>
    internal static string FormatFile()
    {
        for (var d = new DirectoryInfo(Directory.GetCurrentDirectory()); d != null; d = d.Parent)
        {
            string f = Path.Combine(d.FullName, "003_Forms", "format", "EDGE.xsd");
            if (File.Exists(f)) return f;
        }
        throw new FileNotFoundException("003_Forms/format/EDGE.xsd");
    }

    [Fact]
    public void ReadsCocGroupsAndMembersFromTheFormatEnumerations()
    {
        var efd = new EddFormatDefinition(FormatFile());
        Assert.Equal(new[] { "METALS", "VOC" }, EnumSettingsHelper.GetCOCGroups(efd));
        Assert.Equal(new[] { "Lead", "Benzene" }, EnumSettingsHelper.GetCOCMembers(efd));
    }
}
