' Handler code for lake and stream sampling EDDs that derives sample codes, fills dependent
' columns and adds or removes cell errors as columns change. It also supplies the predicates and
' value getters that a map calls for each EDD row. The EDGE_LnS_ERR routines take
' DataColumnChangeEventArgs and act only while IsLoading is false; all but EDGE_LnS_ERR03 also
' require IsEdge. The MN_Populate_ functions allow lookup-table rows only when the location is
' absent from dt_location for the connection's facility and the required EDD columns are present.
' The measurement getters read a Hydrolab_MS5 row directly; for any other row they prefer a
' dataLogger row found by GetLoggerData and fall back to the EDD's own column. Sample codes share
' one layout (location, a ten-digit yyMMddHHmm stamp, a three-character depth code and a suffix),
' built by EDGE_LnS_ERR01 and GetFieldSampleCode, and GetHydroSampleId resolves the latter against
' dt_sample.
Imports SyreRa.EDP.ExcelAddIn._Excel
Imports SyreRa.EDP.EQuIS.Excel
Imports SyreRa.EDP.EQuIS.Excel.EQuIS_ExcelTypes
Imports Infragistics.Win.UltraWinStatusBar
Imports SyreRa.EDP
Imports SyreRa.EDP.EqWebServiceV8
Imports System.IO
Imports SyreRa.EDP.ExcelAddIn
Imports SyreRa.EDP.EQuIS.Excel.Controls
Imports Microsoft.SqlServer.Types
Imports SyreRa.EDGE.GenericForms
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports Microsoft
Imports Microsoft.VisualBasic.Logging
Imports System.ComponentModel.Design
Imports System.Security
Imports System.Xml.XPath
Imports Infragistics.Win
Imports SyreRa.EDP.Extra
Imports SyreRa.EDP.EqWebServiceV8.ActivityCodeService
Imports SyreRa.EDP.EqWebServiceV8.AdminService
Imports SyreRa.EDP.EqWebServiceV8.AuditLogService
Imports SyreRa.EDP.EqWebServiceV8.EnterpriseService
Imports SyreRa.EDP.EqWebServiceV8.EnterpriseService71
Imports SyreRa.EDP.EqWebServiceV8.ExcelService
Imports SyreRa.EDP.EqWebServiceV8.ExceptionService
Imports SyreRa.EDP.EqWebServiceV8.GeneProbeService
Imports SyreRa.EDP.EqWebServiceV8.LabService
Imports SyreRa.EDP.EqWebServiceV8.ProbeService
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports SyreRa.EDP.EqWebServiceV8.SamplePlanService
Imports SyreRa.EDP.EqWebServiceV8.TreeService
Imports SyreRa.EDP.EqWebServiceV8.WorkflowService
Imports SyreRa.EDGE.BaseForms
Imports ProbabilityTables

Partial Public Class EDGE_Handler

    Inherits SyreRa.EDP.EddCustomHandler
#Region "Variables"

#End Region

#Region "Handler Specific Functions"

    ''' <summary>
    ''' Returns the sample_id from dt_sample for the code GetFieldSampleCode builds, or -1 when no
    ''' row has that code. The two Static locals keep the last code and its id per handler instance.
    ''' Consecutive rows from the same field sample therefore reuse the id, and the filter runs
    ''' again only when the code changes.
    ''' </summary>
    Public Function GetHydroSampleId(eddRow As DataRow, targetRow As DataRow) As Integer
        Static _prevCode As String = String.Empty
        Static SampleID As Integer

        Dim dv As DataView
        Dim sampleCode As String = GetFieldSampleCode(eddRow, targetRow)

        If Not _prevCode.Equals(sampleCode) Then

            _prevCode = sampleCode

            'Get the sample from the dt_sample
            dv = targetRow.Table.DataSet.Tables("dt_sample").DefaultView
            ' Single quotes are doubled so a code containing an apostrophe stays a valid RowFilter
            ' literal. The filter is set on the table's DefaultView, so it stays applied to that
            ' view after the call returns.
            dv.RowFilter = "sys_sample_code = '" & _prevCode.Replace("'", "''") & "'"

            If dv.Count > 0 Then
                ' When several rows share the code, the first row in view order supplies the id.
                SampleID = CInt(dv(0)("sample_id"))
            Else
                SampleID = -1
            End If
        End If

        Return SampleID

    End Function

#End Region

#Region "Populate Lookup Table Method"
    ''' <summary>
    ''' Returns True when the row's sys_loc_code is not yet in dt_location for the current facility,
    ''' meaning location rows should be created; an existing code returns False. When no row
    ''' matches, ExecuteScalar yields Nothing and exists stays False.
    ''' </summary>
    Public Function MN_Populate_dt_location(eddRow As DataRow) As Boolean
        Dim exists As Boolean = False
        Dim checklocation = Efd.Package.Connection.ExecuteScalar(String.Format("select sys_loc_code from dt_location where facility_id = {0} and sys_loc_code='{1}'", Efd.Package.Connection.FacilityId, eddRow("sys_loc_code").ToString().Replace("'", "''")))
        If Not checklocation Is Nothing Then
            exists = Not String.IsNullOrEmpty(checklocation.ToString())
        End If
        Return Not exists
    End Function

    Public Function MN_Populate_dt_well(eddRow As DataRow) As Boolean
        ' A well row needs a new location, Is_Well_YN equal to "Y" in any case, and at least one
        ' of depth_to_bedrock and top_casing_elev. AndAlso short-circuits, so the database lookup
        ' runs first and the column tests run only for a new location.
        Return MN_Populate_dt_location(eddRow) AndAlso
               Not eddRow.IsNull("Is_Well_YN") AndAlso eddRow("Is_Well_YN").ToString.ToUpper.Equals("Y") AndAlso
               Not (eddRow.IsNull("depth_to_bedrock") AndAlso eddRow.IsNull("top_casing_elev"))
    End Function

    Public Function MN_Populate_dt_coordinate(eddRow As DataRow) As Boolean
        ' Coordinates are written only for a new location with x_coord, y_coord and
        ' coord_type_code all present.
        Return MN_Populate_dt_location(eddRow) AndAlso
               Not eddRow.IsNull("x_coord") AndAlso Not eddRow.IsNull("y_coord") AndAlso Not eddRow.IsNull("coord_type_code")
    End Function

    Public Function MN_Populate_dt_well_segment(eddRow As DataRow) As Boolean
        ' A well segment needs the same well flag plus at least one of the two screen depths.
        Return MN_Populate_dt_location(eddRow) AndAlso
               Not eddRow.IsNull("Is_Well_YN") AndAlso eddRow("Is_Well_YN").ToString.ToUpper.Equals("Y") AndAlso
               Not (eddRow.IsNull("depth_to_top_of_screen") AndAlso eddRow.IsNull("depth_to_bottom_of_screen"))
    End Function

    Public Function MN_Populate_dt_measure_datum(eddRow As DataRow) As Boolean
        ' A measure datum needs both datum_start_date and datum_value on a new location.
        Return MN_Populate_dt_location(eddRow) AndAlso
               Not eddRow.IsNull("datum_start_date") AndAlso Not eddRow.IsNull("datum_value")
    End Function
    ''' <summary>
    ''' A non-empty date later than DateTime.Now on the local clock gets SubmitValueUnvalid on that
    ''' column. An empty or non-future date removes the error, so rerunning the check on each edit
    ''' clears a corrected value. The text is parsed by Convert.ToDateTime under the current
    ''' culture.
    ''' </summary>
    Private Sub CheckUnvalidDate(e As DataColumnChangeEventArgs, dateColumn As String)
        'add Errors 151
        If Not String.IsNullOrEmpty(e.Row(dateColumn).ToString) AndAlso
            Convert.ToDateTime(e.Row(dateColumn).ToString) > DateTime.Now Then
            AddError(e.Row, e.Row.Table.Columns(dateColumn), EddErrors.SubmitValueUnvalid)
        Else
            'If the date is null or correct
            'Remove the error fixed by the user
            RemoveError(e.Row, e.Row.Table.Columns(dateColumn), EddErrors.SubmitValueUnvalid)
        End If
    End Sub
    ''' <summary>
    ''' When sample_matrix_code is "Soil-Sub" and the named column is null, error code 152 is added
    ''' to that column. In every other case, including other matrices, the same code is removed.
    ''' </summary>
    Private Sub DepthSoilSubCheck(e As DataColumnChangeEventArgs, columnName As String)
        With e.Row
            If Not (String.IsNullOrEmpty(.Item("sample_matrix_code").ToString)) AndAlso
                .Item("sample_matrix_code") = "Soil-Sub" AndAlso e.Row.IsNull(columnName) Then
                AddError(e.Row, e.Row.Table.Columns(columnName), CType(152, SyreRa.EDP.EddErrors))
            Else
                RemoveError(e.Row, e.Row.Table.Columns(columnName), CType(152, SyreRa.EDP.EddErrors))
            End If
        End With
    End Sub

#End Region

#Region "Get Overrides for Targetted Fields"
    ''' <summary>
    ''' Returns task_code in its original case when it starts with PRJ in any case; otherwise
    ''' returns projectid upper-cased invariantly. For example, "prj-12" returns "prj-12", while
    ''' task "T5" with projectid "ab12" returns "AB12". With no As clause, the return type is
    ''' Object.
    ''' </summary>
    Public Function GetPRJTaskCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        'Account for task codes that begin with PRJ.  If this is found in EDD (case insensitive) use it.
        'Otherwise, use the ProjectID
        If Not String.IsNullOrEmpty((eddRow.Item("task_code").ToString)) AndAlso eddRow.Item("task_code").ToUpper.StartsWith("PRJ") Then
            Return eddRow.Item("task_code")
        Else
            Return eddRow.Item("projectid").ToString.ToUpperInvariant()
        End If
    End Function
#End Region

#Region "Support for BIS EDD formats"

    ''' <summary>
    ''' Whenever sys_loc_code is present, the routine writes sys_sample_code, parent_sample_code and
    ''' sys_sample_code_field, whether or not they already hold values. Lakeorstream equal to "lake"
    ''' selects depth-based coding. Any other value takes the stream branch, which uses "000" for
    ''' both depth codes.
    ''' </summary>
    Private Sub EDGE_LnS_ERR01(e As DataColumnChangeEventArgs, Lakeorstream As String)
        'Per the file generation document, the SDG and Field SDG fields need to be populated with specific values that we derive from other inputs.
        'This routine will derive those values and place them in the appropriate fields if they are blank.
        'SampleCode = Location + "." + SampleDate + "." + SampleTopDepth (in predetermined value) + "." + "S" (identifying it as a sample)
        'SampleCode_Field = Location + "." + SampleDate + "." + SampleTopDepth (in predetermined value) + "." + "F" (identifying it as a field activity) 
        If IsEdge AndAlso Not IsLoading Then
            Dim ProjectNumberShort As String = String.Empty
            Dim SampleDepthShort As String = String.Empty
            Dim SampleDepthShortFS As String = String.Empty
            Dim ActivityTypeCode As String = String.Empty
            Dim SampleInterval As String = String.Empty
            Dim SampleFieldParameters = False
            Dim SampleDateTime As DateTime = GetActivityStartDateField(e.Row)
            ' A row whose activity start date comes back as the default Date is left unchanged.
            If SampleDateTime = CDate(Nothing) Then Exit Sub
            With e.Row
                If Not (.Item("projectID").ToString.Length = 0) Then
                    Dim ProjectNumber As String = .Item("projectID").ToString
                    For i As Integer = 1 To ProjectNumber.Length
                        If IsNumeric(Mid(ProjectNumber, i, 1)) Then
                            ProjectNumberShort = ProjectNumberShort & Mid(ProjectNumber, i, 1)
                        End If
                    Next
                End If
                If Lakeorstream = "lake" Then
                    Dim SampleDepthTop As Double = 0
                    Dim SampleDepthBottom As Double = 0
                    If Not (.Item("SampleDepthTop").ToString.Length = 0) Then
                        If Double.TryParse(.Item("SampleDepthTop"), SampleDepthTop) Then
                            ' The top depth is written in tenths with format "###": 1.5 gives
                            ' "15", 0.5 gives "5" and 12 gives "120". A depth of 0 formats to
                            ' empty text, which the next line turns into "000".
                            SampleDepthShort = $"{SampleDepthTop * 10:###}"
                        End If
                        If SampleDepthShort = String.Empty Then SampleDepthShort = "000"
                        ' The code is padded to three characters, so "15" becomes "015" and "5"
                        ' becomes "005". Depths of 100 or more give four or more characters and
                        ' are kept as they are.
                        If SampleDepthShort.Length < 3 Then
                            If SampleDepthShort.Length = 2 Then SampleDepthShort = "0" + SampleDepthShort Else SampleDepthShort = "00" + SampleDepthShort
                        End If
                    End If
                    ' A 0.5 surface depth ("005") is coded "000" in the field-activity code,
                    ' matching the 0.5-to-0 rule in GetFieldSampleDepth.
                    If SampleDepthShort = "005" Then
                        SampleDepthShortFS = "000"
                    Else
                        SampleDepthShortFS = SampleDepthShort
                    End If
                    If Not (.Item("SampleInterval").ToString.Length = 0) Then
                        SampleInterval = .Item("SampleInterval").ToString
                    End If
                    If SampleInterval.ToLower = "integrated sample" Then
                        If Not (.Item("SampleDepthBot").ToString.Length = 0) Then
                            If Double.TryParse(.Item("SampleDepthBot"), SampleDepthBottom) Then
                                If SampleDepthTop.ToString.Length <> 0 Then
                                    Dim SampleDepthIntegrated = SampleDepthBottom - SampleDepthTop
                                    SampleDepthShort = $"{SampleDepthIntegrated * 10:##}"
                                End If
                            End If
                            If SampleDepthShort = String.Empty Then SampleDepthShort = "I00"
                            If SampleDepthShort.Length < 3 Then
                                If SampleDepthShort.Length = 2 Then SampleDepthShort = "I" + SampleDepthShort Else SampleDepthShort = "I0" + SampleDepthShort
                            End If
                        End If
                    End If
                    ' This covers lake rows without SampleDepthTop, where the padding block above
                    ' never ran.
                    If SampleDepthShort = String.Empty Then SampleDepthShort = "000"
                    If SampleDepthShortFS = String.Empty Then SampleDepthShortFS = "000"
                    ' Lake rows decide on the field code from the lake parameter set; stream rows
                    ' use the stream set below.
                    SampleFieldParameters = IsPopulatedFIELD_PARAMETERS(e.Row)
                Else
                    SampleDepthShort = "000"
                    SampleDepthShortFS = "000"
                    SampleFieldParameters = IsPopulatedFIELD_STREAM_PARAMETERS(e.Row)
                End If
                If Not (.Item("ActivityTypeCode").ToString.Length = 0) Then
                    ActivityTypeCode = .Item("ActivityTypeCode").ToString
                End If
                If .Item("sys_loc_code").ToString.Length > 0 Then
                    Dim locCode As String = .Item("sys_loc_code").ToString
                    Dim locCode2 As String = String.Empty
                    locCode.Replace("-", "")
                    ' The suffix follows ActivityTypeCode, matched case-sensitively. With location
                    ' "L1" and top depth 1.5, "Sample" gives "L1.<stamp>.015S" and clears the
                    ' parent. "QC-FR" gives "L1.<stamp>.015SR" with parent "L1.<stamp>.015S".
                    ' "FMO" gives "...015F" and leaves the parent as it was. Any other code,
                    ' including an empty one, gives "QC.<stamp>." plus its last two characters
                    ' (for example "QC-FB" gives "FB") and clears the parent.
                    Select Case ActivityTypeCode
                        Case "Sample"
                            .Item("sys_sample_code") = $"{locCode}.{SampleDateTime.ToString("yyMMddHHmm")}.{SampleDepthShort}S"
                            .Item("parent_sample_code") = String.Empty
                        Case "FMO"
                            .Item("sys_sample_code") = $"{locCode}.{SampleDateTime.ToString("yyMMddHHmm")}.{SampleDepthShort}F"
                        Case "QC-FR"
                            .Item("sys_sample_code") = $"{locCode}.{SampleDateTime.ToString("yyMMddHHmm")}.{SampleDepthShort}SR"
                            .Item("parent_sample_code") = $"{locCode}.{SampleDateTime.ToString("yyMMddHHmm")}.{SampleDepthShort}S"
                        Case Else
                            Dim ActivityTypeCodeShort = Right(ActivityTypeCode, 2)
                            .Item("sys_sample_code") = $"{"QC"}.{SampleDateTime.ToString("yyMMddHHmm")}.{ActivityTypeCodeShort}"
                            .Item("parent_sample_code") = String.Empty
                    End Select
                    ' The field-activity code is written only when some field parameter is
                    ' populated, and it uses the field depth code. A 0.5 surface grab therefore
                    ' gets "...005S" and "...000F"; with no field values, the column is emptied.
                    If SampleFieldParameters Then
                        .Item("sys_sample_code_field") = $"{locCode}.{SampleDateTime.ToString("yyMMddHHmm")}.{SampleDepthShortFS}F"
                    Else
                        .Item("sys_sample_code_field") = String.Empty
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Copies loc_desc from the first Location_v1 row matching sys_loc_code into the column named
    ''' by Streamorlake. An unknown location sets that column to DBNull, so the name follows the
    ''' location on every run. Rows with a null sys_loc_code and comment rows are not touched.
    ''' </summary>
    Private Sub EDGE_LnS_ERR02(e As DataColumnChangeEventArgs, Streamorlake As String)
        'Per the REL_checker document on 9/9/2022, the 'LakeName' or 'StreamName' fields need to be populated with specific values that we derive from other inputs.
        'This routine will derive those values in the appropriate fields if they are blank.
        If Not IsLoading Then
            With e.Row
                If IsEdge AndAlso (Not (.IsNull("sys_loc_code"))) AndAlso (Not (Efd.IsCommentRow(e.Row))) Then
                    ' Quotes are doubled so the location code stays a valid Select filter literal.
                    Dim locrow = CType(Location_v1, DataTable).Select(String.Format("sys_loc_code='{0}'", .Item("sys_loc_code").ToString.Replace("'", "''")))
                    If locrow.Length > 0 Then
                        .Item(Streamorlake) = locrow(0)("loc_desc")
                    Else
                        .Item(Streamorlake) = DBNull.Value
                    End If

                End If
            End With
        End If


    End Sub

    ''' <summary>
    ''' The cell text is run through ConvertMilitaryTime and then tested with IsDate. A failure adds
    ''' InvalidDateTimeFormat and a pass removes it. The converted text is only tested; the cell
    ''' keeps its original value. A null cell leaves the existing error state unchanged.
    ''' </summary>
    Private Sub EDGE_LnS_ERR03(e As DataColumnChangeEventArgs, ColName As String)
        If Not IsLoading Then
            With e.Row()
                Dim activityTime As String = ""
                If Not (.IsNull(ColName)) Then
                    activityTime = CStr(.Item(ColName))
                    activityTime = ConvertMilitaryTime(activityTime)
                    If Not (IsDate(activityTime)) Then
                        'add Errors 27
                        AddError(e.Row, e.Row.Table.Columns(ColName), EddErrors.InvalidDateTimeFormat)
                    Else
                        'If the activityTime is fine, remove the error fixed by the user
                        RemoveError(e.Row, e.Row.Table.Columns(ColName), EddErrors.InvalidDateTimeFormat)
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Acts only when e.ProposedValue differs from the row's current SampleInterval, so re-entering
    ''' the same value changes nothing. Each known interval presets both depths. blnClearError set
    ''' to True means SecchiDepth is then required.
    ''' </summary>
    Private Sub EDGE_LnS_ERR04(e As DataColumnChangeEventArgs)
        'If SampleInterval changes to Surface Grab Sample or Integrated Sample then the depths are set and SecchiDepth must be populated
        If Not IsLoading Then
            If IsEdge AndAlso (Not (e.ProposedValue Is Nothing)) AndAlso (Not (Efd.IsCommentRow(e.Row))) Then
                Dim blnClearError As Boolean = False
                Dim rowDepth As Data.DataRow = e.Row
                If rowDepth("SampleInterval").Equals(e.ProposedValue) = False Then
                    ' An interval not listed leaves the depths as they are, and with blnClearError
                    ' still False the SecchiDepth error is removed.
                    Select Case e.ProposedValue.ToString
                        Case "Surface Grab Sample"
                            rowDepth("SampleDepthTop") = 0.5
                            rowDepth("SampleDepthBot") = 0.5
                            blnClearError = True
                        Case "Integrated Sample"
                            rowDepth("SampleDepthTop") = 0
                            rowDepth("SampleDepthBot") = 2
                            blnClearError = True
                        Case "Depth Sample"
                            rowDepth("SampleDepthTop") = DBNull.Value
                            rowDepth("SampleDepthBot") = DBNull.Value
                            blnClearError = False
                        Case "QC Sample"
                            rowDepth("SampleDepthTop") = 0
                            rowDepth("SampleDepthBot") = DBNull.Value
                            blnClearError = False
                    End Select
                    'Validate
                    If (blnClearError = True) Then
                        ' Both DBNull and empty text count as a missing Secchi depth.
                        If (rowDepth.IsNull("SecchiDepth") OrElse String.IsNullOrEmpty(rowDepth("SecchiDepth").ToString) = True) Then
                            AddError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                        Else
                            RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                        End If
                    Else
                        RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When SecchiDepthBottom is "Yes", SecchiDepth and DepthAtSite are made equal, with
    ''' DepthAtSite winning when both hold values. When it is not "Yes", a DepthAtSite value clears
    ''' SecchiDepth. blnCheckAddError marks the cases left without a SecchiDepth. The second stage
    ''' only adds the error, for grab or integrated intervals, and never removes it.
    ''' </summary>
    Private Sub EDGE_LnS_ERR05(e As DataColumnChangeEventArgs)
        'If ActivitySampleSecchiBot = Yes the SampleSecchiDepth must be populated, erase if not.
        If Not IsLoading AndAlso IsEdge Then
            Dim blnCheckAddError As Boolean = False
            Dim row As Data.DataRow = e.Row
            'Check if value 1
            If (IsEdge = True) AndAlso (row.IsNull("SecchiDepthBottom") = False) AndAlso (Efd.IsCommentRow(e.Row) = False) Then
                ' For example, DepthAtSite 3.2 and SecchiDepth 2 end with SecchiDepth 3.2 and the
                ' error removed.
                If (row("SecchiDepthBottom").ToString() = "Yes") Then
                    If row.IsNull("DepthAtSite") = False Then
                        row("SecchiDepth") = row("DepthAtSite")
                        RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                    ElseIf (row.IsNull("SecchiDepth") = False) Then
                        row("DepthAtSite") = row("SecchiDepth")
                        RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                    Else
                        blnCheckAddError = True
                    End If
                Else
                    ' If DepthAtSite is set, SecchiDepth is cleared and flagged. If both are null,
                    ' the row is flagged. A SecchiDepth without a DepthAtSite is left alone and
                    ' not flagged.
                    If row.IsNull("DepthAtSite") = False Then
                        row("SecchiDepth") = DBNull.Value
                        blnCheckAddError = True
                    ElseIf row.IsNull("SecchiDepth") Then
                        blnCheckAddError = True
                    End If
                End If
            End If
            'Check If value 2
            If (blnCheckAddError AndAlso (row.IsNull("SampleInterval") = False) AndAlso (Efd.IsCommentRow(e.Row) = False)) Then
                Dim blnValue As Boolean = False
                ' Only "Surface Grab Sample" and "Integrated Sample" lead to the error; other
                ' intervals add nothing here.
                Select Case row("SampleInterval")
                    Case "Surface Grab Sample" : blnValue = True
                    Case "Integrated Sample" : blnValue = True
                End Select
                If blnValue = True Then
                    AddError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the SecchiDepth ValueNotSpecified error from the row's current values, treating
    ''' DBNull and empty text alike. When SecchiDepth is empty but SampleInterval is null or the row
    ''' is a comment row, the existing error state is kept.
    ''' </summary>
    Private Sub EDGE_LnS_ERR06(e As DataColumnChangeEventArgs)

        'Lake/stream Secchi rule: if SecchiDepth is empty and the SampleInterval is a grab or integrated sample then it is an error
        'QC-FR activities are excluded
        If Not IsLoading Then
            If IsEdge Then
                With e.Row
                    If (.IsNull("SecchiDepth") OrElse String.IsNullOrEmpty(.Item("SecchiDepth").ToString) = True) Then
                        'If secchi is empty it is an error
                        If .IsNull("SampleInterval") = False AndAlso Efd.IsCommentRow(e.Row) = False Then
                            Dim blnValue As Boolean = False
                            'If there is a sample interval Int/grab then error
                            Select Case e.Row("SampleInterval")
                                Case "Surface Grab Sample" : blnValue = True
                                Case "Integrated Sample" : blnValue = True
                            End Select
                            ' This runs after the interval test, so a QC-FR activity removes the
                            ' error even for a grab or integrated interval.
                            If (Not (.IsNull("ActivityTypeCode")) AndAlso Not (String.IsNullOrEmpty(.Item("ActivityTypeCode").ToString))) Then
                                If (CStr(.Item("ActivityTypeCode").ToString) = "QC-FR") Then blnValue = False
                            End If
                            If blnValue = True Then
                                'Add an error
                                AddError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                            Else
                                RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                            End If
                        End If
                    Else
                        'If secchi is populated it is not a problem
                        RemoveError(e.Row, e.Row.Table.Columns("SecchiDepth"), SyreRa.EDP.EddErrors.ValueNotSpecified)
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' max selects the flag and target columns: 60 and 100 map to their Transparency pairs. 101
    ''' selects the Secchi pair and is then reset to 100, the value written. For example, max 60
    ''' with Transparency60Max "Yes" sets Transparency60 to 60, and any other non-null flag clears
    ''' it. A null flag or a comment row leaves the target untouched. The Select Case handles only
    ''' 60, 100 and 101.
    ''' </summary>
    Private Sub EDGE_LnS_ERR07(e As DataColumnChangeEventArgs, max As Integer)
        'If Transparency60Max, 100Max or SecchiMax = Yes then set Transparency60, 100 or Secchi to the max, otherwise clear it
        If Not IsLoading AndAlso IsEdge Then
            Dim row As Data.DataRow = e.Row
            Dim strValue As String = String.Empty
            Dim strTrans As String = String.Empty
            Select Case max
                Case 60 : strValue = "Transparency60Max" : strTrans = "Transparency60"
                Case 100 : strValue = "Transparency100Max" : strTrans = "Transparency100"
                Case 101 : strValue = "TransparencySecchiMax" : strTrans = "TransparencySecchi" : max = 100
            End Select
            If row.IsNull(strValue) = False AndAlso Efd.IsCommentRow(e.Row) = False Then
                If row(strValue).ToString = "Yes" Then
                    row(strTrans) = max
                Else
                    row(strTrans) = DBNull.Value
                End If
            End If
        End If
    End Sub

    'Function used by other custom functions don't modify it.
    Public Function IsNotFMOLake(eddRow As DataRow) As Boolean
        ' Returns False when SampleInterval is empty or exactly "Field Data Only", matched
        ' case-sensitively, and True for any other text.
        Dim value As Boolean = True
        With eddRow
            If (Not (String.IsNullOrEmpty(eddRow("SampleInterval").ToString))) Then
                Select Case (CStr(eddRow("SampleInterval").ToString))
                    Case "Field Data Only"
                        value = False
                End Select
            Else
                value = False
            End If
        End With
        Return value
    End Function
    'Necessary for checking to see if values are populated.
    Public Function IsNotFMO(eddRow As DataRow) As Boolean
        ' Returns False when ActivityTypeCode is empty or exactly "FMO", and True for any other
        ' code.
        Dim value As Boolean = True

        With eddRow
            If (Not (String.IsNullOrEmpty(eddRow("ActivityTypeCode").ToString))) Then
                Select Case (CStr(eddRow("ActivityTypeCode").ToString))
                    Case "FMO"
                        value = False
                End Select
            Else
                value = False
            End If
        End With
        Return value
    End Function
    ''' <summary>
    ''' Each lake column is tested through ToString, so DBNull and empty text both count as
    ''' unpopulated. EDGE_LnS_ERR01 uses this result to decide whether a lake row gets a
    ''' field-activity code.
    ''' </summary>
    Public Function IsPopulatedFIELD_PARAMETERS(eddRow As DataRow) As Boolean
        Dim blnValue As Boolean = False
        With eddRow
            If Not String.IsNullOrEmpty(.Item("pH").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("DOmgl").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("ORP").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("Cond").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("SecchiDepth").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("WaterTemp").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("SuitforRec").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("PhysicalAppearance").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("SecchiDepthBottom").ToString) OrElse
              Not String.IsNullOrEmpty(.Item("WaterColor").ToString) Then blnValue = True Else blnValue = False
        End With
        Return blnValue
    End Function
    ''' <summary>
    ''' The stream set is tested with IsNull only, so an empty string counts as populated here,
    ''' unlike in the lake test.
    ''' </summary>
    Public Function IsPopulatedFIELD_STREAM_PARAMETERS(eddRow As DataRow) As Boolean
        Dim blnValue As Boolean = False
        With eddRow
            If .IsNull("pH") = False OrElse
               .IsNull("DOmgl") = False OrElse
               .IsNull("ORP") = False OrElse
               .IsNull("Cond") = False OrElse
               .IsNull("Turbidity") = False OrElse
               .IsNull("WaterTemp") = False OrElse
               .IsNull("SuitforRec") = False OrElse
               .IsNull("PhysicalAppearance") = False OrElse
               .IsNull("WLgage") = False OrElse
               .IsNull("TapeDownDistance") = False OrElse
               .IsNull("Transparency60") = False OrElse
               .IsNull("Transparency100") = False OrElse
               .IsNull("TransparencySecchi") = False OrElse
               .IsNull("Color_PCU") = False OrElse
               .IsNull("StreamCondition") = False OrElse
               .IsNull("StreamFlow") = False Then blnValue = True Else blnValue = False
        End With
        Return blnValue
    End Function


    ''' <summary>
    ''' Like the next two predicates, this compares the raw value with DBNull.Value, so empty text
    ''' counts as populated.
    ''' </summary>
    Public Function IsPopulated_group_field_set(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("group_field_set") Is DBNull.Value
    End Function
    Public Function IsPopulated_group_qc_sample(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("group_qc_sample") Is DBNull.Value
    End Function

    Public Function IsPopulated_group_replicate(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("group_replicate") Is DBNull.Value
    End Function

    ''' <summary>
    ''' True only when both group_field_set and sys_sample_code_field are non-null.
    ''' </summary>
    Public Function IsPopulated_group_field(eddRow As DataRow) As Boolean
        With eddRow
            If Not .IsNull("group_field_set") AndAlso
                 Not .IsNull("sys_sample_code_field") Then Return True Else Return False
        End With
    End Function
    ''' <summary>
    ''' A null top depth returns 0, and 0.5 is also reported as 0. Any other depth is returned as
    ''' stored.
    ''' </summary>
    Public Function GetFieldSampleDepth(eddRow As DataRow) As Double
        If eddRow.IsNull("SampleDepthTop") Then
            Return 0
        Else
            Dim sampleDepth As Double = eddRow.Item("SampleDepthTop")
            If sampleDepth = 0.5 Then sampleDepth = 0
            Return sampleDepth
        End If
    End Function
    ''' <summary>
    ''' Returns the first dataLogger row with the same location, reading date and a depth equal to
    ''' SampleDepthTop in either Depth1 or Depth2. Returns Nothing when any key is null, when
    ''' DateTaken does not parse, or when nothing matches.
    ''' </summary>
    Public Function GetLoggerData(eddRow As DataRow) As DataRow
        If eddRow.IsNull("sys_loc_code") Then
            Return Nothing
        ElseIf eddRow.IsNull("DateTaken") Then
            Return Nothing
        ElseIf eddRow.IsNull("SampleDepthTop") Then
            Return Nothing
        Else
            'Create the select statement
            Dim locCode As String = eddRow("sys_loc_code").ToString.Replace("'", "''")
            Dim sampleDate As Date
            Dim lDate As String = String.Empty
            ' DateTaken is parsed with Date.TryParse under the current culture.
            If Date.TryParse(eddRow("DateTaken").ToString, sampleDate) Then
                ' The date is reformatted as MMddyy to match Reading_Date. An unparsable DateTaken
                ' has no logger match.
                lDate = sampleDate.ToString("MMddyy")
            Else
                Return Nothing
            End If
            Dim depth As String = eddRow("SampleDepthTop").ToString
            ' locCode is quoted with its apostrophes doubled; lDate and the depth text are
            ' inserted without quotes.
            Dim selectstmt As String = String.Format("sys_loc_code='{0}' AND Reading_Date={1} AND (Depth1={2} OR Depth2={2})", locCode, lDate, depth)
            'Lookup the data in the Logger Data
            Dim rows() As DataRow = dataLogger.Select(selectstmt)
            If rows.Length > 0 Then
                Return rows(0)
            Else
                Return Nothing
            End If
        End If
    End Function
    Public Function IsPopulatedPH(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("pH") Is DBNull.Value
    End Function
    ''' <summary>
    ''' Rows of a table named Hydrolab_MS5 return their own pH. Any other row returns pH from its
    ''' matching logger row and falls back to the EDD's pH when no logger row matches. The Object
    ''' value is converted to Double on return.
    ''' </summary>
    Public Function GetPH(eddRow As DataRow) As Double
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("pH")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("pH")
            Else
                Return eddRow.Item("pH")
            End If
        End If
    End Function
    Public Function IsPopulatedDO(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("DOmgl") Is DBNull.Value
    End Function
    Public Function IsPopulatedLDO(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("LDO") Is DBNull.Value
    End Function
    ''' <summary>
    ''' The oxygen columns differ by source: LDO for Hydrolab_MS5 and logger rows, DOmgl for the
    ''' fallback. IsPopulatedDO and IsPopulatedLDO test those two columns respectively.
    ''' </summary>
    Public Function GetDO(eddRow As DataRow) As Double
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("LDO")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("LDO")
            Else
                Return eddRow.Item("DOmgl")
            End If
        End If
    End Function
    ''' <summary>
    ''' Reports False for every row, whatever LDO_percent holds.
    ''' </summary>
    Public Function IsPopulatedDOpercent(eddRow As DataRow) As Boolean
        Return False
    End Function
    Public Function IsPopulatedLDOpercent(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("LDO_percent") Is DBNull.Value
    End Function
    ''' <summary>
    ''' Declared As Object so that it can return empty text as well as the logger's LDO_percent.
    ''' </summary>
    Public Function GetDOpercent(eddRow As DataRow) As Object
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("LDO_percent")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("LDO_percent")
            Else
                ' Empty text: the map writes no value.
                Return String.Empty
            End If
        End If
    End Function
    Public Function IsPopulatedORP(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("ORP") Is DBNull.Value
    End Function
    Public Function GetORP(eddRow As DataRow) As Double
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("ORP")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("ORP")
            Else
                Return eddRow.Item("ORP")
            End If
        End If
    End Function
    Public Function IsPopulatedCOND(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("Cond") Is DBNull.Value
    End Function
    Public Function IsPopulatedSpCOND(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("SpCond") Is DBNull.Value
    End Function
    ''' <summary>
    ''' Conductivity comes from SpCond for Hydrolab_MS5 and logger rows, and falls back to the EDD's
    ''' Cond column.
    ''' </summary>
    Public Function GetCOND(eddRow As DataRow) As Double
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("SpCond")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("SpCond")
            Else
                Return eddRow.Item("Cond")
            End If
        End If
    End Function
    Public Function IsPopulatedTEMP(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("WaterTemp") Is DBNull.Value
    End Function
    Public Function IsPopulatedTEMP2(eddRow As DataRow) As Boolean
        Return Not eddRow.Item("Temp") Is DBNull.Value
    End Function
    ''' <summary>
    ''' Temperature comes from Temp for Hydrolab_MS5 and logger rows, and falls back to WaterTemp.
    ''' </summary>
    Public Function GetTEMP(eddRow As DataRow) As Double
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("Temp")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("Temp")
            Else
                Return eddRow.Item("WaterTemp")
            End If
        End If
    End Function
    Public Function IsPopulatedBPSvr4(eddRow As DataRow) As Boolean
        'This is a derived field and always recalculated.
        Return False
    End Function
    ''' <summary>
    ''' Follows the same Hydrolab, logger, then empty-text order as GetDOpercent, with the BPSvr4
    ''' column.
    ''' </summary>
    Public Function GetBPSvr4(eddRow As DataRow) As Object
        If eddRow.Table.TableName = "Hydrolab_MS5" Then
            Return eddRow.Item("BPSvr4")
        Else
            Dim dataValue As DataRow = GetLoggerData(eddRow)
            If Not dataValue Is Nothing Then
                Return dataValue("BPSvr4")
            Else
                ' Empty text: the map writes no value.
                Return String.Empty
            End If

        End If
    End Function
    ''' <summary>
    ''' Builds the field-activity code "&lt;location&gt;.&lt;yyMMddHHmm&gt;.&lt;depth&gt;F" from the
    ''' logger date returned by GetLoggerDate and from Depth1, or from Depth2 when Depth1 is "0" or
    ''' empty. This is the code GetHydroSampleId looks up in dt_sample.
    ''' </summary>
    Public Function GetFieldSampleCode(eddRow As DataRow, targetRow As Data.DataRow) As String
        Dim locCode As String = eddRow.Item("sys_loc_code").ToString
        Dim logDate As DateTime = GetLoggerDate(eddRow, targetRow)

        Dim depth1 As String = eddRow.Item("Depth1").ToString
        Dim depth2 As String = eddRow.Item("Depth2").ToString
        If depth1 = "0" OrElse depth1.Length = 0 Then
            If depth2.Length > 0 Then
                depth1 = depth2
            End If
        End If
        ' The depth is converted to tenths and padded as in EDGE_LnS_ERR01. "1.5" gives "015";
        ' Depth1 "0" with Depth2 "0.5" gives "005"; "0" with no Depth2 formats to empty text and
        ' becomes "000".
        depth1 = $"{CDbl(depth1) * 10:###}"
        If depth1 = "0" OrElse depth1 = "" Then
            depth1 = "000"
        End If
        If depth1.Length < 3 Then
            If depth1.Length = 2 Then
                depth1 = "0" + depth1
            Else
                depth1 = "00" + depth1
            End If
        End If
        'Value changed from "Actv" to "F"
        Return String.Format("{0}.{1}.{2}F", locCode, logDate.ToString("yyMMddHHmm"), depth1)

    End Function

#End Region

End Class
