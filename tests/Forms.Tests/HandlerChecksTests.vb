Imports System.IO
Imports System.Xml.Linq
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP
Imports Xunit

' The EDD as the host joins it, for the handler-job tests: a copy of the format folder with some
' -enum settings set, a new EDD of it made by the host window (the format's handler attached,
' its error statuses set) and rows typed column by column. Run in the host's "EDGE" AppDomain.
Friend Module HandlerEdd

    ' A copy of 003_Forms/format whose settings are given as "name=value" ("a|b" for several values;
    ' a setting the format lacks is added).
    Function Format(name As String, ParamArray settings() As String) As String
        Dim source As String = Nothing
        Dim d As New DirectoryInfo(Directory.GetCurrentDirectory())
        While source Is Nothing AndAlso d IsNot Nothing
            If Directory.Exists(Path.Combine(d.FullName, "003_Forms", "format")) Then source = Path.Combine(d.FullName, "003_Forms", "format")
            d = d.Parent
        End While
        Dim folder As String = Path.Combine(Path.GetTempPath(), "hjobs-" & name)
        Directory.CreateDirectory(folder)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)), True)
        Next
        Dim enumFile As String = Path.Combine(folder, "EDGE-enum.xml")
        Dim doc As XDocument = XDocument.Load(enumFile)
        Dim xs As XNamespace = "http://www.w3.org/2001/XMLSchema"
        For Each s As String In settings
            Dim setting As String = s.Split("="c)(0)
            doc.Root.Elements().Where(Function(t) t.Attribute("name").Value = setting).Remove()
            doc.Root.Add(New XElement(xs + "simpleType", New XAttribute("name", setting), New XElement(xs + "restriction", New XAttribute("base", "xs:string"),
                s.Substring(setting.Length + 1).Split("|"c).Select(Function(v) New XElement(xs + "enumeration", New XAttribute("value", v))))))
        Next
        doc.Save(enumFile)
        Return folder
    End Function

    ' The host window on the folder with a new EDD.
    Function Opened(folder As String) As Main
        Dim main As New Main()
        main.OpenFormat(folder)
        main.NewEdd()
        Return main
    End Function

    ' A new row of the table, its cells typed in the order given: as "column=value" ("" = empty), or
    ' as column, value, column, value ... when the first holds no "=".
    Function Typed(table As DataTable, ParamArray values() As Object) As DataRow
        Dim row As DataRow = table.NewRow()
        For Each key As DataColumn In table.PrimaryKey.Where(Function(k) k.DataType Is GetType(String)) ' a keyed row enters with its text key set (empty until typed)
            row(key) = ""
        Next
        table.Rows.Add(row)
        If values.Length > 0 AndAlso CStr(values(0)).Contains("=") Then
            For Each c As String In values
                Dim value As String = c.Substring(c.IndexOf("="c) + 1)
                row(c.Substring(0, c.IndexOf("="c))) = If(value = "", CObj(DBNull.Value), value)
            Next
        Else
            For i As Integer = 0 To values.Length - 1 Step 2
                row(CStr(values(i))) = values(i + 1)
            Next
        End If
        Return row
    End Function

    ' A cell as the grid shows it: the value, then "!" and the cell's error when it has one.
    Function Cell(row As DataRow, column As String) As String
        Return row(column).ToString & If(row.GetColumnError(column) = "", "", "!" & row.GetColumnError(column))
    End Function

    ' Rows typed one after another into a new EDD of a format copy: "name|settings|rows|column", the
    ' settings split by ";", rows "Table:col=value,col=value" split by "&" ("^" as the table types
    ' into the row before). The given cell of the last row typed.
    Function TypedRows(arg As String) As String
        Dim edd As EddFormatDefinition = Opened(Format(arg.Split("|"c)(0), arg.Split("|"c)(1).Split(";"c).Where(Function(s) s <> "").ToArray())).Edd
        Dim row As DataRow = Nothing
        For Each spec As String In arg.Split("|"c)(2).Split("&"c)
            Dim table As String = spec.Substring(0, spec.IndexOf(":"c))
            Dim cells() As String = spec.Substring(spec.IndexOf(":"c) + 1).Split(","c)
            If table = "^" Then
                For Each c As String In cells
                    row(c.Split("="c)(0)) = If(c.Split("="c)(1) = "", CObj(DBNull.Value), c.Split("="c)(1))
                Next
            Else
                row = Typed(edd.Tables(table), cells)
            End If
        Next
        Return Cell(row, arg.Split("|"c)(3))
    End Function

End Module

Public Class HandlerChecksTests

    ' The host gives each EDD's handler its error statuses; codes the handler disables never
    ' show, warning codes show as warnings, and the handler's codes read its own messages.
    <Fact>
    Public Sub ErrorStatusesAndMessagesShowOnTheEddCells()
        Assert.Equal("Warning: The default sample type code is missing.|This entry is a duplicate.||ERR137",
                     EdgeDomain.Run(AddressOf ErrorsShown, Format("h2")))
    End Sub

    Private Shared Function ErrorsShown(folder As String) As String
        Dim edd As EddFormatDefinition = Opened(folder).Edd
        Dim row As DataRow = Typed(edd.Tables("FieldSample_v1"), "sys_loc_code=MW-1")
        Dim shown As New List(Of String)
        For Each code As EddErrors In {EddErrors.MissingDefaultSampleTypeCode, EddErrors.DuplicateEntryError, EddErrors.SampleIDNotFound, EddErrors.ERR137}
            row.SetColumnError("sample_type_code", "")
            edd.CustomHandler.AddError(row, row.Table.Columns("sample_type_code"), code)
            shown.Add(row.GetColumnError("sample_type_code"))
        Next
        Return String.Join("|", shown)
    End Function

    ' The host checks the keys as rows are typed: a second sample typed with the code of another shows
    ' the handler's text for DuplicateEntryError on its code, until another code is typed.
    <Fact>
    Public Sub TypedDuplicateKeyShowsTheHandlersText()
        Assert.Equal("S-1|S-1!This entry is a duplicate.|S-2", EdgeDomain.Run(AddressOf DuplicateCode, Format("h2-key")))
    End Sub

    Private Shared Function DuplicateCode(folder As String) As String
        Dim samples As DataTable = Opened(folder).Edd.Tables("FieldSample_v1")
        Dim first As DataRow = Typed(samples, "sys_loc_code=MW-6", "sys_sample_code=S-1")
        Dim second As DataRow = Typed(samples, "sys_loc_code=MW-7", "sys_sample_code=S-1")
        Dim shown As String = Cell(first, "sys_sample_code") & "|" & Cell(second, "sys_sample_code")
        second("sys_sample_code") = "S-2"
        Return shown & "|" & Cell(second, "sys_sample_code")
    End Function

    ' With the host's task code option on, a typed start date gives the task the facility code
    ' and start time; a task holding a scheduled task code keeps it; an opened EDD whose task uses a
    ' scheduled code gets ERR137 on it; with the option off nothing is generated.
    <Fact>
    Public Sub TaskCodeFromFacilityAndStartDateAndScheduledCodeChecked()
        Assert.Equal("FAC1_20240315_1405|T-SCHED|!ERR137|",
                     EdgeDomain.Run(AddressOf TaskCodes, Format("h4")))
    End Sub

    Private Shared Function TaskCodes(folder As String) As String
        Dim edd As EddFormatDefinition = Opened(folder).Edd
        OptionsEdge.GetInstance().Trigger_Task_Code_Generator = True
        Typed(edd.Tables("TaskSPM_v1"), "scheduled_task_code=T-SCHED")
        Dim generated As DataRow = Typed(edd.Tables("Task_v1"), "start_date=2024-03-15 14:05")
        Dim scheduled As DataRow = Typed(edd.Tables("Task_v1"), "task_code=T-SCHED", "start_date=2024-03-16 09:00")
        Dim file As String = Path.Combine(folder, "tasks.xml")
        Main.GetInstance().SaveEdd(file)
        Main.GetInstance().OpenEdd(file)
        Dim reopened As DataRow = Main.GetInstance().Edd.Tables("Task_v1").Rows(1)
        OptionsEdge.GetInstance().Trigger_Task_Code_Generator = False
        Dim off As DataRow = Typed(Main.GetInstance().Edd.Tables("Task_v1"), "start_date=2024-03-17 08:00")
        Return String.Join("|", Cell(generated, "task_code"), Cell(scheduled, "task_code"), "!" & reopened.GetColumnError("task_code"), Cell(off, "task_code"))
    End Function

End Class
