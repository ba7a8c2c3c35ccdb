Imports SyreRa.EDGE
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' sys_sample_code built by the handler as the host joins it: the host window opens the format
' folder (a copy whose -enum include sets sampleid_schema), makes a new EDD with the format's handler,
' and the sample columns are typed into new FieldSample_v1 rows. Runs in the host's "EDGE" AppDomain.
Public Class SampleCodeGenerationTests

    ' The codes of the rows (sys_sample_code, then parent_sample_code after ">" when set), split by spaces.
    Private Shared Function Codes(table As DataTable) As String
        Return String.Join(" ", table.Rows.Cast(Of DataRow).Select(Function(r) r("sys_sample_code").ToString & If(r.IsNull("parent_sample_code"), "", ">" & r("parent_sample_code").ToString)))
    End Function

    <Fact>
    Public Sub LocationDateTypeCodeFilledAsTheSampleIsTyped()
        Assert.Equal({"MW-1_20240315_N", "MW-1_20240315_FD>MW-1_20240315_N", "20240315_TB", "MW-1_20240315_N_2", "MW-2_20240315_N"},
                     EdgeDomain.Run(AddressOf LocationDateType, Format("h3-edge_locdatetype", "sampleid_schema=edge_locdatetype")).Split(" "c))
    End Sub

    Private Shared Function LocationDateType(folder As String) As String
        Dim samples As DataTable = Opened(folder).Edd.Tables("FieldSample_v1")
        Typed(samples, "sys_loc_code=MW-1", "sample_date=2024-03-15 10:30", "sample_type_code=N")
        ' a duplicate takes the normal sample at its location as parent; a trip blank leaves out the location
        Typed(samples, "sample_type_code=FD", "sys_loc_code=MW-1", "sample_date=2024-03-15 11:00")
        Typed(samples, "sample_date=2024-03-15", "sys_loc_code=MW-1", "sample_type_code=TB")
        ' a normal sample moved onto a day that has one is counted; a changed location rebuilds the code
        Typed(samples, "sys_loc_code=MW-1", "sample_date=2024-03-16", "sample_type_code=N")("sample_date") = #3/15/2024 14:00#
        Dim moved As DataRow = Typed(samples, "sys_loc_code=MW-1", "sample_date=2024-03-15 15:00", "sample_type_code=N")
        moved("sys_loc_code") = "MW-2"
        Return Codes(samples)
    End Function

    ' Rows typed under each schema ("col=value" pairs, rows split by "/") and the codes they get: depth
    ' with a parent at the same depth and the "-n" suffix once a code is held twice; matrix with the
    ' counter of the type and QC duplicates without location; facility code of the format's reference
    ' values with the filtered suffix; task code with and without depth.
    <Theory>
    <InlineData("edge_locdatedepth", "sys_loc_code=SB-1,sample_date=2024-03-15,sample_type_code=N,start_depth=5/sample_type_code=FD,sys_loc_code=SB-1,sample_date=2024-03-15,start_depth=5/sys_loc_code=SB-1,sample_date=2024-03-15,start_depth=10/sys_loc_code=SB-1,start_depth=5,sample_date=2024-03-15",
                "SB-1_20240315_5 SB-1_20240315_5>SB-1_20240315_5 SB-1_20240315_10 SB-1_20240315_5-5")>
    <InlineData("edge_locmatrixdatetype", "sys_loc_code=MW-1,sample_date=2024-03-15,sample_type_code=N,sample_matrix_code=WG/sample_matrix_code=SO,sys_loc_code=MW-2,sample_date=2024-03-16,sample_type_code=N/sys_loc_code=MW-3,sample_date=2024-03-16,sample_type_code=N,sample_matrix_code=SO/sample_type_code=FD,sys_loc_code=MW-3,sample_date=2024-03-16,sample_matrix_code=SO",
                "MW-1_WG_20240315_N_1 MW-2_SO_20240316_N_1 MW-3_SO_20240316_N_3 SO_20240316_FD_1>MW-3_SO_20240316_N_3")>
    <InlineData("edge_faclocdate", "filtered_screened=Filtered,sample_type_code=N,sys_loc_code=MW-1,sample_date=2024-03-15/sample_type_code=FD,sys_loc_code=MW-1,sample_date=2024-03-15",
                "FAC1_MW-1_20240315_F FAC1_MW-1_20240315>FAC1_MW-1_20240315_F")>
    <InlineData("edge_taskdatedepth", "sample_type_code=N,task_code=T1,sample_date=2024-03-15,start_depth=5/task_code=T1,sample_date=2024-03-15/sample_type_code=FD,task_code=T1,start_depth=5,sample_date=2024-03-15",
                "T1_20240315_5 T1_20240315 T1_20240315_5>T1_20240315_5")>
    <InlineData("edge_locdate", "sys_loc_code=O'Brien,sample_date=2024-03-15 10:30,sample_date=2024-03-16", "O'Brien_20240316")>
    <InlineData("edge_faclocdate", "sys_loc_code=O'Brien,sample_date=2024-03-15", "FAC1_O'Brien_20240315")>
    <InlineData("edge_locmatrixdatetype", "sample_type_code=N,sample_matrix_code=WG,sys_loc_code=O'Brien,sample_date=2024-03-15,sample_date=2024-03-16", "O'Brien_WG_20240316_N_1")>
    <InlineData("edge_locdatetype", "sample_type_code=N,sys_loc_code=O'Brien,sample_date=2024-03-15,sample_date=2024-03-16", "O'Brien_20240316_N")>
    <InlineData("edge_locdatetype", "sys_loc_code=MW-1,sample_type_code=N/sys_loc_code=MW-1,sample_type_code=N,sample_date=2024-03-15", " MW-1_20240315_N")>
    Public Sub SchemaBuildsTheCodeFromItsColumns(schema As String, rows As String, expected As String)
        Assert.Equal(expected, EdgeDomain.Run(AddressOf TypedRows, Format("h3-" & schema, "sampleid_schema=" & schema) & "|" & rows))
    End Sub

    ' A filtered duplicate ("_F" after its number) keeps its number when a later edit rebuilds its code.
    <Theory>
    <InlineData("edge_locdatematrixdepth_type")>
    <InlineData("edge_locdatematrixdepth_type2")>
    Public Sub FilteredDuplicateKeepsItsNumberWhenRebuilt(schema As String)
        Assert.Equal("20240315_WG_5_FD_1_F 20240315_WG_FD_2_F", EdgeDomain.Run(AddressOf FilteredDuplicates, Format("h3-" & schema, "sampleid_schema=" & schema)))
    End Sub

    Private Shared Function FilteredDuplicates(folder As String) As String
        Dim samples As DataTable = Opened(folder).Edd.Tables("FieldSample_v1")
        Dim first As DataRow = Typed(samples, "sample_type_code=FD", "filtered_screened=Filtered", "sample_matrix_code=WG", "sys_loc_code=MW-1", "sample_date=2024-03-15")
        Typed(samples, "sample_type_code=FD", "filtered_screened=Filtered", "sample_matrix_code=WG", "sys_loc_code=MW-2", "sample_date=2024-03-15")
        first("start_depth") = 5
        Return Codes(samples)
    End Function

    ' The survey id: operator-state-county-MMddyy-HHmm-frequency-sampler of the typed Survey_Info_v2
    ' columns; none for a survey whose sample was not taken.
    <Fact>
    Public Sub SurveyIdBuiltFromTheSurveyColumns()
        Assert.Equal("OP12-TX-201-020324-1420-Q-WS9|", EdgeDomain.Run(AddressOf SurveyIds, Format("h3-survey")))
    End Sub

    Private Shared Function SurveyIds(folder As String) As String
        Dim surveys As DataTable = Opened(folder).Edd.Tables("Survey_Info_v2")
        Dim columns() As String = {"operator_id=OP12", "state_code=TX", "county_code=201", "sample_date=2024-02-03 14:20", "sample_frequency=Q", "water_sampler_id=WS9"}
        Typed(surveys, columns)
        Typed(surveys, {"no_sample_taken=Y"}.Concat(columns).ToArray())
        Return String.Join("|", surveys.Rows.Cast(Of DataRow).Select(Function(r) r("sys_sample_code").ToString))
    End Function

    Private Shared Function TypedRows(arg As String) As String
        Dim samples As DataTable = Opened(arg.Split("|"c)(0)).Edd.Tables("FieldSample_v1")
        For Each spec As String In arg.Split("|"c)(1).Split("/"c)
            Typed(samples, spec.Split(","c))
        Next
        Return Codes(samples)
    End Function

End Class
