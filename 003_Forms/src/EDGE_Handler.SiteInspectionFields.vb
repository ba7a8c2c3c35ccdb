' Supplies the per-row predicates and value lookups an EddCustomHandler subclass uses while
' checking and mapping site inspection data, plus two routines that take DataTable event arguments
' and write generated keys into rows. Most members are one-line tests of whether a named column on
' the passed DataRow holds a non-null value. The lookup functions search the dt_location table of
' the target row's DataSet by sys_loc_code. NewTankRecord and SiteInspection_SampleGeneration
' build codes from the property_id of a site inspection row. The two facility id functions share
' currentSiteInspectionFacilityId: once GetCreateSiteInspectionFacilityId allocates a new id,
' GetSiteInspectionFacilityId returns that stored value without querying dt_facility.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports SyreRa.EDP
Imports SyreRa.EDGE.BaseForms
Imports SyreRa.EDGE.GenericForms
Imports SyreRa.Common.Data
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDGE.Probes

Imports SyreRa.Common
Imports SyreRa.EDGE
Imports SyreRa.EDGE.XtraGridExtensions
Imports System.Linq
Imports System.Web.UI.WebControls
Imports log4net
Imports log4net.Config
Imports DRAREVAN.Services.v1

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Each Has* predicate returns True only when the named column holds a value other than DBNull.
    ''' DataRow.IsNull throws ArgumentException if the row's table has no column of that name, so
    ''' every predicate assumes the row comes from a table that carries it. This first group reads
    ''' the mixed-case inspection columns.
    ''' </summary>
    Public Function HasLandUseN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("LandUseN")
    End Function

    Public Function HasLandUseE(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("LandUseE")
    End Function

    Public Function HasLandUseS(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("LandUseS")
    End Function

    Public Function HasRegUSTYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegUSTYN")
    End Function

    ''' <summary>
    ''' The column read is RegUSTYNTotal, so the predicate name and the column name differ; callers
    ''' must pass a row whose table has RegUSTYNTotal.
    ''' </summary>
    Public Function HasRegUSTTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegUSTYNTotal")
    End Function

    Public Function HasRegASTYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegASTYN")
    End Function

    ''' <summary>
    ''' Reads RegASTYNTotal, mirroring the UST total check above.
    ''' </summary>
    Public Function HasRegASTTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegASTYNTotal")
    End Function

    Public Function HasPropGrdCov(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropGrdCov")
    End Function

    Public Function HasPropGrdDisturb(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropGrdDisturb")
    End Function

    Public Function HasPropSurfTopo(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropSurfTopo")
    End Function

    Public Function HasPropOBVegStressYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBVegStressYN")
    End Function

    Public Function HasPropOBSurfH2O(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBSurfH2O")
    End Function

    Public Function HasPropOBstmH2OYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBstmH2OYN")
    End Function

    Public Function HasPropOBdemoDebrisYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBdemoDebrisYN")
    End Function


    Public Function HasPropOBStndSoilYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBStndSoilYN")
    End Function

    Public Function HasPropOBStndPavYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBStndPavYN")
    End Function

    Public Function HasPropOBLiqDschgFROMYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBLiqDschgFROMYN")
    End Function

    Public Function HasPropOBLiqDschgAWAYYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBLiqDschgAWAYYN")
    End Function

    Public Function HasPropHisHazSub(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropHisHazSub")
    End Function

    Public Function HasPropHisPetroSub(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropHisPetroSub")
    End Function

    ''' <summary>
    ''' The YN flag and the total are separate columns, so a total can be present while the flag is
    ''' null, and each predicate reports only its own column.
    ''' </summary>
    Public Function HasRegMWellsYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegMWellsYN")
    End Function

    Public Function HasRegMWellsTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegMWellsTotal")
    End Function

    Public Function HasPropOBMWellsYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBMWellsYN")
    End Function

    Public Function HasRegHisH2OWellsYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegHisH2OWellsYN")
    End Function

    Public Function HasRegHisH2OWellsTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("RegHisH2OWellsTotal")
    End Function

    Public Function HasPropOBH2OWellsYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBH2OWellsYN")
    End Function

    Public Function HasPropOBProdWellsYN(ByVal eddRow As System.Data.DataRow) As Boolean
        ' The column read is PropOBProdWells, without the YN suffix; a table holding only a
        ' PropOBProdWellsYN column would make IsNull throw.
        Return Not eddRow.IsNull("PropOBProdWells")
    End Function

    Public Function HasPropOBProdWellsTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBProdWellsTotal")
    End Function

    Public Function HasPropOBPiplneYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBPiplneYN")
    End Function

    Public Function HasPropOBRRailYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBRRailYN")
    End Function

    Public Function HasPropOBTransfmYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBTransfmYN")
    End Function

    Public Function HasPropOBChemStor(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBChemStor")
    End Function

    Public Function HasPropOBChemOdor(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBChemOdor")
    End Function

    Public Function HasPropOBSeptDrnYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBSeptDrnYN")
    End Function

    Public Function HasPropOBSanitServYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBSanitServYN")
    End Function

    Public Function HasPropOBInertDebrisYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBInertDebrisYN")
    End Function

    Public Function HasPropUnkPipelinYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropUnkPipelinYN")
    End Function

    Public Function HasPropOBStructYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBStructYN")
    End Function

    Public Function HasPropOBStructTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOBStructTotal")
    End Function

    Public Function HasPropOthObsTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("PropOthObsTotal")
    End Function

    Public Function HasASTOKCondYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ASTOKCondYN")
    End Function

    Public Function HasASTLeakYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ASTLeakYN")
    End Function

    Public Function HasAST2ContainYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("AST2ContainYN")
    End Function

    Public Function HasUSTVisYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("USTVisYN")
    End Function

    Public Function HasSTRUCT1OCCPDYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("STRUCT1OCCPDYN")
    End Function

    Public Function HasSTRUCT1Levels(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("STRUCT1Levels")
    End Function

    Public Function HasSTRUCT1BasemtYN(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("STRUCT1BasemtYN")
    End Function

    Public Function HasSTRUCT1ConstMat(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("STRUCT1ConstMat")
    End Function

    Public Function HasSTRUCT1RoofDrn(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("STRUCT1RoofDrn")
    End Function


    ''' <summary>
    ''' Tests the Comment column rather than a column named after OthObs.
    ''' </summary>
    Public Function Has_OthObs(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("Comment")
    End Function

    ''' <summary>
    ''' True only when x_coord and y_coord are both set and GetParentCoordTypeCode resolves a parent
    ''' location. AndAlso short-circuits, so the dt_location lookups run only after both coordinates
    ''' pass; a row with coordinates whose location has no parent_loc_code still returns False.
    ''' </summary>
    Public Function Has_Coordinate(ByVal eddRow As DataRow, targetRow As DataRow) As Boolean
        Return (Not eddRow.IsNull("x_coord")) AndAlso (Not eddRow.IsNull("y_coord")) AndAlso GetParentCoordTypeCode(eddRow, targetRow) IsNot Nothing
    End Function

    ''' <summary>
    ''' This returns the sys_loc_code of the dt_location row that matches the parent_loc_code of
    ''' the edd row's location. It returns Nothing when the edd row has no sys_loc_code, when dt_location
    ''' is not loaded, when the edd row's own location is missing or has no parent, or when the
    ''' parent row is missing.
    ''' </summary>
    Public Function GetParentCoordTypeCode(eddRow As DataRow, targetRow As DataRow) As String
        ' Ends the lookup before any Select runs when the edd row has no sys_loc_code or the
        ' DataSet has no dt_location table, so Tables("dt_location") is never read when it is
        ' absent.
        If eddRow.IsNull("sys_loc_code") OrElse Not targetRow.Table.DataSet.Tables.Contains("dt_location") Then
            Return Nothing
        End If

        ' DataTable.Select takes a filter expression, so single quotes in the code are doubled to
        ' keep the literal intact; for example a code A'1 becomes the filter sys_loc_code =
        ' 'A''1'.
        Dim locs() As DataRow = targetRow.Table.DataSet.Tables("dt_location").Select(String.Format("{0} = '{1}'", "sys_loc_code", eddRow("sys_loc_code").ToString.Replace("'", "''")))
        ' Only the first matching row is used; further dt_location rows with the same sys_loc_code
        ' are ignored. A null parent_loc_code ends the search here.
        If Not locs.Count > 0 OrElse locs(0).IsNull("parent_loc_code") Then
            Return Nothing
        End If

        ' The second lookup uses the parent_loc_code read from the location row found above.
        Dim propLocs() As DataRow = targetRow.Table.DataSet.Tables("dt_location").Select(String.Format("{0} = '{1}'", "sys_loc_code", locs(0)("parent_loc_code").ToString.Replace("'", "''")))
        ' A parent code with no loaded dt_location row yields Nothing, which makes Has_Coordinate
        ' return False even when both coordinates are present.
        If Not propLocs.Count > 0 Then
            Return Nothing
        End If

        ' The match is on sys_loc_code equal to parent_loc_code, so the code returned is that same
        ' parent code; the second lookup mainly confirms the parent row is loaded.
        Return CStr(propLocs(0)("sys_loc_code"))
    End Function

    ''' <summary>
    ''' Returns the inspector from the edd row's own location, not its parent, using the same guard
    ''' and first-match rule as GetParentCoordTypeCode. Nothing covers a missing location row and a
    ''' null inspector alike.
    ''' </summary>
    Public Function GetInspector(eddRow As DataRow, targetRow As DataRow) As String
        If eddRow.IsNull("sys_loc_code") OrElse Not targetRow.Table.DataSet.Tables.Contains("dt_location") Then
            Return Nothing
        End If

        Dim locs() As DataRow = targetRow.Table.DataSet.Tables("dt_location").Select(String.Format("{0} = '{1}'", "sys_loc_code", eddRow("sys_loc_code").ToString.Replace("'", "''")))
        If Not locs.Count > 0 Then
            Return Nothing
        End If

        If locs(0).IsNull("inspector") Then Return Nothing
        Return CStr(locs(0)("inspector"))
    End Function

    ''' <summary>
    ''' Same lookup as GetInspector but returns start_date as text. CStr formats a Date value using
    ''' the current culture, so the layout of the string depends on the machine running the code.
    ''' </summary>
    Public Function GetInspectionDate(eddRow As DataRow, targetRow As DataRow) As String
        If eddRow.IsNull("sys_loc_code") OrElse Not targetRow.Table.DataSet.Tables.Contains("dt_location") Then
            Return Nothing
        End If

        Dim locs() As DataRow = targetRow.Table.DataSet.Tables("dt_location").Select(String.Format("{0} = '{1}'", "sys_loc_code", eddRow("sys_loc_code").ToString.Replace("'", "''")))
        If Not locs.Count > 0 Then
            Return Nothing
        End If

        If locs(0).IsNull("start_date") Then Return Nothing
        Return CStr(locs(0)("start_date"))
    End Function

    ''' <summary>
    ''' The signature matches a DataTable.TableNewRow handler. That event fires when NewRow is
    ''' called, before the row is added, so e.Row.Table.Rows.Count is the number of tanks already
    ''' present. The new tank takes that count as its suffix, and the stored total becomes count +
    ''' 1.
    ''' </summary>
    Private Sub NewTankRecord(ByVal sender As Object, ByVal e As DataTableNewRowEventArgs)
        ' Stays empty unless the first site inspection row has a property_id.
        Dim _SiteInspectionSysLocCode As String = String.Empty
        ' If there is no site inspection row yet, nothing is filled in and no location row is
        ' created. Without a property_id only the tank total is updated.
        If SiteInspectionTable.Rows.Count > 0 Then
            If Not IsDBNull(SiteInspectionTable(0).Item("property_id")) Then
                _SiteInspectionSysLocCode = CStr(SiteInspectionTable(0).Item("property_id"))

                ' String.Contains is case-sensitive, so only a table name containing upper-case
                ' AST is treated as an above-ground tank; every other table takes the UST branch.
                If e.Row.Table.TableName.Contains("AST") Then
                    _SiteInspectionSysLocCode &= "_AST_"
                Else
                    _SiteInspectionSysLocCode &= "_UST_"
                End If

                ' Worked example: with property_id P7 and two rows already in an AST table, the
                ' new code is P7_AST_2 and ast_total becomes 3; the first tank in an empty table
                ' gets suffix 0. The suffix comes from the row count, not from codes already in
                ' use.
                _SiteInspectionSysLocCode += e.Row.Table.Rows.Count.ToString

                ' The same code goes to the tank row and to a new Location_v1 row, which ties the
                ' tank to a location record with a matching sys_loc_code.
                e.Row.Item("sys_loc_code") = _SiteInspectionSysLocCode

                Dim _LocationRow As DataRow
                _LocationRow = Location_v1.NewRow
                _LocationRow("sys_loc_code") = _SiteInspectionSysLocCode
                ' Tank locations are flagged as non-wells.
                _LocationRow("Is_Well_YN") = "N"

                Location_v1.Rows.Add(_LocationRow)
            End If

            ' The totals are written even when property_id is null, so they follow the tank tables
            ' whether or not codes were generated.
            If e.Row.Table.TableName.Contains("AST") Then
                SiteInspectionTable(0)("ast_total") = e.Row.Table.Rows.Count + 1
            Else
                SiteInspectionTable(0)("ust_total") = e.Row.Table.Rows.Count + 1
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds sys_sample_code from the edited row once sys_loc_code, sample_type_code,
    ''' sample_matrix_code and a parseable sample_date are all present; otherwise the row is left
    ''' unchanged. DateTime.TryParse reads the date text using the current culture, and the parsed
    ''' value in _test supplies the date suffix.
    ''' </summary>
    Private Sub SiteInspection_SampleGeneration(ByVal e As DataColumnChangeEventArgs)

        Dim _test As DateTime
        If (Not IsDBNull(e.Row.Item("sys_loc_code"))) AndAlso Not IsDBNull(e.Row.Item("sample_type_code")) _
                AndAlso Not IsDBNull(e.Row.Item("sample_matrix_code")) _
                AndAlso Not IsDBNull(e.Row.Item("sample_date")) _
                AndAlso DateTime.TryParse(CStr(e.Row.Item("sample_date")), _test) Then

            ' The property id comes from the first SiteInspection_v1 row, not from the location
            ' passed in; without that table or row, the placeholder 0000 is used.
            Dim _FacilityId As String = GetSiteInspectionPropertyId(e.Row.Item("sys_loc_code").ToString)
            Dim _sample_type_code As String = CStr(e.Row.Item("sample_type_code"))
            Dim _sys_loc_code As String = CStr(e.Row.Item("sys_loc_code"))

            Dim _top_depth As String
            ' Only the exact, case-sensitive matrix values Groundwater and Water use a real depth.
            ' A water sample without start_depth exits here with sys_sample_code untouched, while
            ' every other matrix uses the literal PSID.
            If e.Row.Item("sample_matrix_code").ToString.Equals("Groundwater") Or e.Row.Item("sample_matrix_code").ToString.Equals("Water") Then
                If IsDBNull(e.Row.Item("start_depth")) Then Exit Sub
                _top_depth = CStr(e.Row.Item("start_depth"))
            Else
                _top_depth = "PSID"
            End If

            ' The pieces are joined as property_id, underscore, sample type and location with no
            ' separator between them, underscore, depth, underscore, then yyMMdd. For example,
            ' property P7, type N, location MW1 and a soil matrix give P7_NMW1_PSID_ followed by
            ' the two-digit year, month and day.
            e.Row.Item("sys_sample_code") = _FacilityId & "_" & _sample_type_code & _sys_loc_code & "_" & _top_depth & "_" & _test.ToString("yyMMdd")
        End If

    End Sub


    ''' <summary>
    ''' Reads property_id from the first row of Efd's SiteInspection_v1 table. When the table is
    ''' absent or empty the default 0000 stands, and a DBNull property_id becomes an empty string
    ''' through ToString.
    ''' </summary>
    Private Function GetSiteInspectionPropertyId(sysLocCode As String) As String
        Dim _propID As String = "0000"
        If Efd.Tables.Contains("SiteInspection_v1") Then
            If Efd.Tables("SiteInspection_v1").Rows.Count > 0 Then
                _propID = Efd.Tables("SiteInspection_v1").Rows(0)("property_id").ToString

            End If
        End If

        Return _propID
    End Function

    ''' <summary>
    ''' Resolves the facility_id for the last SiteInspection_v1 row's property_id by querying
    ''' dt_facility on facility_code. When no facility matches, a fresh FACILITY_ID is taken from
    ''' the connection and also stored in currentSiteInspectionFacilityId for
    ''' GetSiteInspectionFacilityId. No dt_facility row is written here.
    ''' </summary>
    Public Function GetCreateSiteInspectionFacilityId(ByVal eddRow As System.Data.DataRow, targetRow As DataRow) As Object

        Dim siteInspectionFacilityId As System.Nullable(Of Integer)
        siteInspectionFacilityId = Nothing

        Dim _PropertyIDCode As String = "UNKNOWN"
        If eddRow.Table.DataSet.Tables.Contains("SiteInspection_v1") Then
            If eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows.Count > 0 Then
                ' Reads the last row, while GetSiteInspectionPropertyId reads the first; both give
                ' the same property_id only when the table holds a single site inspection row.
                _PropertyIDCode = eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows(eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows.Count - 1)("property_id").ToString

            End If
        End If

        System.Diagnostics.Debug.WriteLine("HI----" & _PropertyIDCode)

        If _PropertyIDCode IsNot "UNKNOWN" Then
            ' The code is embedded in the SQL text with single quotes doubled before it is wrapped
            ' in SafeSqlString; for example A'1 is sent as facility_code = 'A''1'.
            Dim sql As String = String.Format("SELECT facility_id FROM dt_facility WHERE facility_code = '{0}'", _PropertyIDCode.Replace("'", "''"))
            Dim ds As DataSet = New DataSet()
            System.Diagnostics.Debug.WriteLine("HI2")
            Efd.Package.Connection.Fill(ds, "dt_facility", New SyreRa.Common.Data.SafeSqlString(sql))
            System.Diagnostics.Debug.WriteLine("HI3")
            If ds.Tables("dt_facility").Rows.Count > 0 Then
                System.Diagnostics.Debug.WriteLine("HI4")
                ' The first column of the first returned row, converted with CInt, is taken as the
                ' existing facility id.
                siteInspectionFacilityId = CInt(ds.Tables("dt_facility").Rows(0).Item(0))
            Else
                'create record
                System.Diagnostics.Debug.WriteLine("HI5")
                ' NewId supplies a new id without adding a facility row. It is kept as a string so
                ' that later GetSiteInspectionFacilityId calls return it directly. Each call that
                ' finds no match allocates another id.
                siteInspectionFacilityId = Efd.Package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.FACILITY_ID)
                currentSiteInspectionFacilityId = CStr(siteInspectionFacilityId.Value)
            End If
        End If

        ' A found or new id is returned boxed as Integer; otherwise DBNull.Value, so the result
        ' can be assigned straight to a DataRow column.
        If Not siteInspectionFacilityId Is Nothing Then
            Return siteInspectionFacilityId
        Else
            Return DBNull.Value
        End If
    End Function


    ''' <summary>
    ''' Looks up the facility id without ever creating one. A value stored by
    ''' GetCreateSiteInspectionFacilityId takes precedence and is returned as that String, so
    ''' callers may receive either a String or a boxed Integer.
    ''' </summary>
    Public Function GetSiteInspectionFacilityId(ByVal eddRow As System.Data.DataRow, targetRow As DataRow) As Object

        If Not currentSiteInspectionFacilityId Is Nothing Then
            Return currentSiteInspectionFacilityId
        End If

        Dim siteInspectionFacilityId As System.Nullable(Of Integer)
        siteInspectionFacilityId = Nothing

        Dim facilityCode As String = String.Empty
        If eddRow.Table.DataSet.Tables.Contains("SiteInspection_v1") Then
            If eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows.Count > 0 Then
                facilityCode = eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows(eddRow.Table.DataSet.Tables("SiteInspection_v1").Rows.Count - 1)("property_id").ToString

            End If
        End If


        ' An empty code, whether from a missing table, no rows or a DBNull property_id, skips the
        ' query, and the function returns DBNull.Value.
        If (facilityCode.Length > 0) Then

            Dim sql As String = String.Format("SELECT facility_id FROM dt_facility WHERE facility_code = '{0}'", facilityCode.Replace("'", "''"))
            Dim ds As DataSet = New DataSet()
            Efd.Package.Connection.Fill(ds, "dt_facility", New SyreRa.Common.Data.SafeSqlString(sql))
            System.Diagnostics.Debug.WriteLine("HI3")
            If ds.Tables("dt_facility").Rows.Count > 0 Then
                System.Diagnostics.Debug.WriteLine("HI4")
                siteInspectionFacilityId = CInt(ds.Tables("dt_facility").Rows(0).Item(0))

            End If
        End If

        If Not siteInspectionFacilityId Is Nothing Then
            Return siteInspectionFacilityId
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' A second group of predicates on the lower-case report, tank, well and survey columns. They
    ''' follow the same rule: True only for a non-null value, and ArgumentException if the column is
    ''' absent.
    ''' </summary>
    Public Function HasReportOwner(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("report_owner")
    End Function

    Public Function HasReportTitle(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("report_title")
    End Function
    Public Function HasInvestPurpose(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("invest_purpose")
    End Function

    Public Function HasReportContam(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("report_contam")
    End Function

    Public Function HasWellsInstalled(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("wells_installed")
    End Function

    Public Function HasContamIdentified(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("contam_identified")
    End Function

    Public Function HasEnviroReport(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("enviro_report")
    End Function

    Public Function HasEnviroReportReview(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("enviro_report_review")
    End Function

    Public Function HasSize(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("size")
    End Function

    Public Function HasSizeConfirmed(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("size_confirmed")
    End Function

    Public Function HasActiveDecommisioned(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("active_decommisioned")
    End Function

    Public Function HasDecommisionedHow(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("decommisioned_how")
    End Function

    Public Function HasAstAge(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ast_age")
    End Function

    ''' <summary>
    ''' Eastings and northings are tested separately, so a row can pass one check and fail the
    ''' other.
    ''' </summary>
    Public Function HasLocationAstEastings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_ast_eastings")
    End Function

    Public Function HasLocationAstNorthings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_ast_northings")
    End Function

    Public Function HasContents(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("contents")
    End Function

    Public Function HasContentsConfirmed(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("contents_confirmed")
    End Function

    Public Function HasPreviousContents(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("previous_contents")
    End Function

    Public Function HasAssosiatedAst(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("assosiated_ast")
    End Function

    Public Function HasColocationUstAst(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("colocation_ust_ast")
    End Function

    Public Function HasPetroleumLayout(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("petroleum_layout")
    End Function

    Public Function HasSpillLeak(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("spill_leak")
    End Function

    Public Function HasAstBunded(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ast_bunded")
    End Function

    Public Function HasBundVolumne(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_volumne")
    End Function

    Public Function HasBundCondition(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_condition")
    End Function

    Public Function HasBundDrain(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_drain")
    End Function

    Public Function HasBundDrainValve(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_drain_valve")
    End Function

    Public Function HasDrainValueLockable(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("drain_value_lockable")
    End Function

    Public Function HasBundSump(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_sump")
    End Function

    Public Function HasBundSumpEmpty(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("bund_sump_empty")
    End Function

    Public Function HasSurfaceCoverAst(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("surface_cover_ast")
    End Function

    Public Function HasOtherPolSources(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("other_pol_sources")
    End Function

    Public Function HasExistingWells(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("existing_wells")
    End Function

    Public Function HasLocationWellEastings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_well_eastings")
    End Function

    Public Function HasLocationWellNorthings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_well_northings")
    End Function

    ''' <summary>
    ''' The column read is spelled locaction, so the row's table must carry a column with exactly
    ''' that name.
    ''' </summary>
    Public Function HasLocation(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("locaction")
    End Function

    Public Function HasWellServiceable(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("well_serviceable")
    End Function

    Public Function HasScreenInterval(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("screen_interval")
    End Function

    Public Function HasGroundwaterDepth(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("groundwater_depth")
    End Function

    Public Function HasWellDepth(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("well_depth")
    End Function

    Public Function HasNaplPresent(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("napl_present")
    End Function

    Public Function HasPhotographTaken(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("photograph_taken")
    End Function

    Public Function HasNewWellAccess(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("new_well_access")
    End Function

    Public Function HasComments(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("comments")
    End Function

    Public Function HasUstAge(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ust_age")
    End Function

    Public Function HasLocationUstEastings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_ust_eastings")
    End Function

    Public Function HasLocationUstNorthings(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("loc_ust_northings")
    End Function

    Public Function HasAssosiatedUst(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("assosiated_ust")
    End Function

    Public Function HasSurfaceCovering(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("surface_covering")
    End Function

    Public Function HasProjectName(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("project_name")
    End Function

    Public Function HasProjectNumber(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("project_number")
    End Function

    Public Function HasProjectDate(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("project_date")
    End Function

    Public Function HasCompletedBy(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("completed_by")
    End Function

    Public Function HasPropertyName(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("property_name")
    End Function

    Public Function HasPropertyContact(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("property_contact")
    End Function

    Public Function HasContactNumber(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("contact_number")
    End Function

    Public Function HasInterviewBy(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("interview_by")
    End Function

    Public Function HasPersonnelName(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("personnel_name")
    End Function

    Public Function HasPersonnelTitle(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("personnel_title")
    End Function

    Public Function HasRoleResponsibility(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("role_responsibility")
    End Function

    Public Function HasPropertyExperience(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("property_experience")
    End Function

    Public Function HasGeology(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("geology")
    End Function

    Public Function HasFlowDirection(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("flow_direction")
    End Function

    Public Function HasActivitiesConducted(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("activities_conducted")
    End Function

    Public Function HasEnviroReceptors(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("enviro_receptors")
    End Function

    Public Function HasPrefPathways(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("pref_pathways")
    End Function

    Public Function HasBelowServices(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("below_services")
    End Function

    Public Function HasAboveServices(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("above_services")
    End Function

    Public Function HasSurveyMarkers(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("survey_markers")
    End Function

    Public Function HasGpsInterference(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("gps_interference")
    End Function

    Public Function HasPreviousInvest(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("previous_invest")
    End Function

    ''' <summary>
    ''' ust_total and ast_total are the columns NewTankRecord updates on the site inspection row.
    ''' </summary>
    Public Function HasUstTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ust_total")
    End Function

    Public Function HasAstTotal(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ast_total")
    End Function

    Public Function HasUstGrouping(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ust_grouping")
    End Function

    Public Function HasAstGrouping(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("ast_grouping")
    End Function

    Public Function HasAccessiblityIssues(ByVal eddRow As System.Data.DataRow) As Boolean
        Return Not eddRow.IsNull("accessiblity_issues")
    End Function

    ''' <summary>
    ''' Built on first read: while _cocMagIdsCache is Nothing, GenerateCOCAnalysisDataCache runs.
    ''' Once the field holds a dictionary, that same dictionary is returned on every later read
    ''' without being rebuilt.
    ''' </summary>
    Public ReadOnly Property CocMagIdsCache As Dictionary(Of String, Integer)
        Get
            If _cocMagIdsCache Is Nothing Then
                Call GenerateCOCAnalysisDataCache()
            End If
            Return _cocMagIdsCache
        End Get
    End Property

    ''' <summary>
    ''' Uses the same generator as CocMagIdsCache but checks its own field, so the first read of
    ''' this property triggers the generator only if _cocMagMembersIdsCache is still Nothing.
    ''' </summary>
    Public ReadOnly Property CocMagMembersIdsCache As Dictionary(Of String, Integer)
        Get
            If _cocMagMembersIdsCache Is Nothing Then
                Call GenerateCOCAnalysisDataCache()
            End If
            Return _cocMagMembersIdsCache
        End Get
    End Property

    ''' <summary>
    ''' Has its own generator, GenerateCOCMagContCache, and follows the same build-once rule as the
    ''' two properties above.
    ''' </summary>
    Public ReadOnly Property CocMagContIdsCache As Dictionary(Of String, Integer)
        Get
            If _cocMagContIdsCache Is Nothing Then
                Call GenerateCOCMagContCache()
            End If
            Return _cocMagContIdsCache
        End Get
    End Property

End Class
