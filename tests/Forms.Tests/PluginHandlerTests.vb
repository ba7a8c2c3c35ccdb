Imports System.CodeDom.Compiler
Imports System.IO
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' A handler plug-in in Plugins/Handlers beside the format, made here at run time, is found by
' the handler's AddDataHandlers: its BeforeAddDataHandlers handler runs ahead of the handler's sample
' code generation and its AfterAddDataHandlers one after it; under the edge_customsamplecode schema
' its GetCustomSysSampleCode gives the sample code.
Public Class PluginHandlerTests

    Private Const Plugin As String = "using System.Data; using SyreRa.EDP;
namespace Site.Plugin.Handler {
  public class Codes {
    static void Log(EddFormatDefinition efd, string step, DataColumnChangeEventArgs e) {
      if (e.Column.ColumnName == ""sample_type_code"") efd.ExtendedProperties[""plugin""] += step + ""="" + e.Row[""sys_sample_code""] + "" "";
    }
    public void BeforeAddDataHandlers(EddFormatDefinition efd) { efd.Tables[""FieldSample_v1""].ColumnChanged += (s, e) => Log(efd, ""before"", e); }
    public void AfterAddDataHandlers(EddFormatDefinition efd) { efd.Tables[""FieldSample_v1""].ColumnChanged += (s, e) => Log(efd, ""after"", e); }
    public bool GetCustomSysSampleCode(DataRow row, string column, ref string code) {
      if (row.IsNull(""sys_loc_code"") || row.IsNull(""sample_type_code"")) return false;
      code = row[""sys_loc_code""] + ""-"" + row[""sample_type_code""];
      return true;
    }
  }
}"

    <Fact>
    Public Sub PluginHandlersRunAroundTheHandlersAndGiveTheSampleCode()
        Dim folder As String = DeviceImportTests.FormatCopy("plugin", "edge_customsamplecode")
        Dim dll As String = Path.Combine(folder, "Plugins", "Handlers", "Site.dll")
        Directory.CreateDirectory(Path.GetDirectoryName(dll))
        Dim refs() As String = {"System.dll", "System.Data.dll", "System.Xml.dll", GetType(SyreRa.EDP.EddFormatDefinition).Assembly.Location}
        Assert.False(CodeDomProvider.CreateProvider("CSharp").CompileAssemblyFromSource(New CompilerParameters(refs, dll), Plugin).Errors.HasErrors)
        Assert.Equal("before= after=MW-1-N|MW-1-N|MW-1-N-4", EdgeDomain.Run(AddressOf TypeSample, folder))
    End Sub

    Private Shared Function TypeSample(folder As String) As String
        Dim main As New Main()
        main.OpenFormat(folder)
        Dim samples As DataTable = main.Edd.Tables("FieldSample_v1")
        Dim row As DataRow = samples.NewRow()
        samples.Rows.Add(row)
        row("sys_loc_code") = "MW-1"
        row("sample_type_code") = "N"
        Dim log As String = main.Edd.ExtendedProperties("plugin").ToString().Trim()
        ' a third sample of the same location and type is a duplicate and gets a suffix
        Dim dup As DataRow = Nothing
        For i As Integer = 1 To 2
            dup = samples.NewRow()
            samples.Rows.Add(dup)
            dup("sys_loc_code") = "MW-1"
            dup("sample_type_code") = "N"
        Next
        Return log & "|" & row("sys_sample_code").ToString() & "|" & dup("sys_sample_code").ToString()
    End Function

End Class
