Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP
Imports Xunit
Imports Edp = EdpModeTests

' H18: the format's map (EDGE-map.xml) run by the host's map runner: RunEDP's commit into the database
' tables, and the conversion of a device EDD into the format's tables.
Public Class MapCallbackTests

    <Fact>
    Public Sub EveryEntryRuns()
        System.IO.File.WriteAllText("/tmp/h8out.txt", EdgeDomain.Run(AddressOf Everything, Edp.FormatWith()))
    End Sub

    Private Shared Function Everything(folder As String) As String
        Dim main As Main = Edp.Host(folder, 81)
        For Each t As DataTable In New EddMap(main.Edd).Entries.Select(Function(e) main.Edd.Tables(e.Source)).Distinct()
            If t.TableName = "Lithology_field_geo" Then
                Edp.Typed(t, "sys_loc_code", "MW-81", "Depth", 1, "End_Depth", 2)
            ElseIf t.TableName = "WellConstruction_v1" Then
                Edp.Typed(t, "sys_loc_code", "MW-81", "segment_type", "SCREEN", "start_depth", 1, "end_depth", 2, "inner_diameter", 2, "outer_diameter", 4)
            ElseIf t.Columns.Contains("sys_loc_code") Then
                Edp.Typed(t, "sys_loc_code", "MW-81")
            Else
                t.Rows.Add(t.NewRow())
            End If
        Next
        Dim conv As EddMap = main.ConvertDeviceEdd()
        Dim efd As EddFormatDefinition = main.RunEDP()
        Return String.Join(vbLf, conv.Errors.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" | ", r.ItemArray))) & vbLf & "----" & vbLf &
            String.Join(vbLf, CType(CType(main.Tabs.TabPages(0).Controls(0), System.Windows.Forms.DataGridView).DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" | ", r.ItemArray)))
    End Function

End Class
