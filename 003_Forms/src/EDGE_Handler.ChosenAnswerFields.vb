' Decides, for each field column of an imported row, whether it yields a reading, and supplies
' that reading's parameter code and unit; it also resolves the in-situ sample and test that a row
' belongs to. The Has…Reading checks fill the shared units dictionary through StoreUnit, and the
' matching Get…Unit functions only read it back, so a field's Has check should run before its unit
' is asked for. The in-situ chain runs from test date to sample code (a dt_sample lookup), then to
' sample id and to test id (a dt_test lookup). Static locals cache each step, so consecutive rows
' with the same inputs skip the DataTable.Select calls. CheckReportable marks a row by comparing
' it with the row that follows it in the same table.
Imports System.Collections.Generic
Imports SyreRa.EDP
Imports System.Data
Imports SyreRa.Common.ExtensionMethods
Imports SyreRa.Common.Utilities
Imports SyreRa.EDGE.DataEntryForms
Imports SyreRa.EDGE.DataEntryForms.Utilities
Imports SyreRa.EDGE.Handlers
Imports SyreRa.EDGE.Probes
Imports Microsoft.SqlServer.Types
Imports SyreRa.EDGE.DataAccessLayer
Imports SyreRa.EDGE.DataEntryForms.ExtensionMethods

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "CHOSEN Fields"
    ''' <summary>
    ''' A field yields a reading only when CHOSEN 1 is null, this column holds non-empty text and
    ''' GetParamCode finds a code for it. For example, with CHOSEN 1 null, CHOSEN 5 set to "7.2" and
    ''' a code found, the result is True; with CHOSEN 5 empty the result is False. Because AndAlso
    ''' short-circuits, GetParamCode runs only after the value checks pass. Every other Has…Reading
    ''' in this file follows the same pattern with its own column, except HasSITECHOSEN6Reading.
    ''' </summary>
    Public Function HasCHOSEN5Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ' The unit is stored on the first call for this key, even when the row then fails the
        ' reading test, so later Get…Unit calls find it. StoreUnit runs only while the key is
        ' absent, so repeated rows do not look the unit up again.
        If Not units.ContainsKey("CHOSEN 5") Then StoreUnit(eddRow, "CHOSEN 5")
        Dim wl = "CHOSEN 5"
        ' Whenever CHOSEN 1 has a value, this check and every check that shares its gate return
        ' False for the row.
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    ''' <summary>
    ''' Returns the same code that HasCHOSEN5Reading tests, so a row that passed that check gets a
    ''' non-empty code here.
    ''' </summary>
    Public Function GetCHOSEN5ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 5")
    End Function
    ''' <summary>
    ''' Both row arguments are ignored. The result depends only on what is already stored under
    ''' "CHOSEN 5", which HasCHOSEN5Reading puts in place on its first call.
    ''' </summary>
    Public Function GetCHOSEN5Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("CHOSEN 5")
        Return unit
    End Function
    ''' <summary>
    ''' This is the same gate as CHOSEN 5, keyed on the "CHOSEN 6" column and unit.
    ''' </summary>
    Public Function HasCHOSEN6Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("CHOSEN 6") Then StoreUnit(eddRow, "CHOSEN 6")
        Dim wl = "CHOSEN 6"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetCHOSEN6ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 6")
    End Function
    Public Function GetCHOSEN6Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("CHOSEN 6")
        Return unit
    End Function
    Public Function HasCHOSEN7Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("CHOSEN 7") Then StoreUnit(eddRow, "CHOSEN 7")
        Dim wl = "CHOSEN 7"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetCHOSEN7ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 7")
    End Function
    Public Function GetCHOSEN7Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("CHOSEN 7")
        Return unit
    End Function
    Public Function HasCHOSEN8Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("CHOSEN 8") Then StoreUnit(eddRow, "CHOSEN 8")
        Dim wl = "CHOSEN 8"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetCHOSEN8ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 8")
    End Function
    Public Function GetCHOSEN8Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("CHOSEN 8")
        Return unit
    End Function
    ''' <summary>
    ''' The ANSWER fields use the same CHOSEN 1 gate, so an answer is only read from rows where
    ''' CHOSEN 1 is empty.
    ''' </summary>
    Public Function HasANSWER1Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("ANSWER 1") Then StoreUnit(eddRow, "ANSWER 1")
        Dim wl = "ANSWER 1"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetANSWER1ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANSWER 1")
    End Function
    Public Function GetANSWER1Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("ANSWER 1")
        Return unit
    End Function
    Public Function HasANSWER2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("ANSWER 2") Then StoreUnit(eddRow, "ANSWER 2")
        Dim wl = "ANSWER 2"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetANSWER2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANSWER 2")
    End Function
    Public Function GetANSWER2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("ANSWER 2")
        Return unit
    End Function
    Public Function HasANSWER3Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("ANSWER 3") Then StoreUnit(eddRow, "ANSWER 3")
        Dim wl = "ANSWER 3"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetANSWER3ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANSWER 3")
    End Function
    Public Function GetANSWER3Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("ANSWER 3")
        Return unit
    End Function
    ''' <summary>
    ''' The SITECHOSEN fields reuse the CHOSEN 1 gate, except field 6.
    ''' </summary>
    Public Function HasSITECHOSEN1Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 1") Then StoreUnit(eddRow, "SITECHOSEN 1")
        Dim wl = "SITECHOSEN 1"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN1ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 1")
    End Function
    Public Function GetSITECHOSEN1Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 1")
        Return unit
    End Function
    Public Function HasSITECHOSEN2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 2") Then StoreUnit(eddRow, "SITECHOSEN 2")
        Dim wl = "SITECHOSEN 2"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 2")
    End Function
    Public Function GetSITECHOSEN2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 2")
        Return unit
    End Function
    Public Function HasSITECHOSEN3Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 3") Then StoreUnit(eddRow, "SITECHOSEN 3")
        Dim wl = "SITECHOSEN 3"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN3ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 3")
    End Function
    Public Function GetSITECHOSEN3Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 3")
        Return unit
    End Function
    Public Function HasSITECHOSEN4Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 4") Then StoreUnit(eddRow, "SITECHOSEN 4")
        Dim wl = "SITECHOSEN 4"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN4ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 4")
    End Function
    Public Function GetSITECHOSEN4Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 4")
        Return unit
    End Function
    Public Function HasSITECHOSEN5Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 5") Then StoreUnit(eddRow, "SITECHOSEN 5")
        Dim wl = "SITECHOSEN 5"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN5ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 5")
    End Function
    Public Function GetSITECHOSEN5Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 5")
        Return unit
    End Function
    ''' <summary>
    ''' The unit is cached in the same way as the other fields, but the reading test below uses a
    ''' different first condition.
    ''' </summary>
    Public Function HasSITECHOSEN6Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 6") Then StoreUnit(eddRow, "SITECHOSEN 6")
        Dim wl = "SITECHOSEN 6"
        ' This check is not gated on CHOSEN 1. It rejects only rows whose sys_loc_code begins with
        ' the text "Unit_Row", using a case-sensitive comparison, so it can return True on rows
        ' where CHOSEN 1 is filled. The remaining conditions are the same as in the other fields.
        Return eddRow("sys_loc_code").ToString.StartsWith("Unit_Row") = False AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN6ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 6")
    End Function
    Public Function GetSITECHOSEN6Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 6")
        Return unit
    End Function
    Public Function HasSITECHOSEN7Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 7") Then StoreUnit(eddRow, "SITECHOSEN 7")
        Dim wl = "SITECHOSEN 7"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN7ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 7")
    End Function
    Public Function GetSITECHOSEN7Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 7")
        Return unit
    End Function
    Public Function HasSITECHOSEN8Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITECHOSEN 8") Then StoreUnit(eddRow, "SITECHOSEN 8")
        Dim wl = "SITECHOSEN 8"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITECHOSEN8ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITECHOSEN 8")
    End Function
    Public Function GetSITECHOSEN8Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITECHOSEN 8")
        Return unit
    End Function
#End Region
#Region "ANSWERS Fields"
    ''' <summary>
    ''' The SITEANSWER fields use the same pattern: unit cached on first call, then the CHOSEN 1
    ''' null gate, a non-empty value and a non-empty parameter code.
    ''' </summary>
    Public Function HasSITEANSWER1Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITEANSWER 1") Then StoreUnit(eddRow, "SITEANSWER 1")
        Dim wl = "SITEANSWER 1"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITEANSWER1ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITEANSWER 1")
    End Function
    Public Function GetSITEANSWER1Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITEANSWER 1")
        Return unit
    End Function
    Public Function HasSITEANSWER2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITEANSWER 2") Then StoreUnit(eddRow, "SITEANSWER 2")
        Dim wl = "SITEANSWER 2"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITEANSWER2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITEANSWER 2")
    End Function
    Public Function GetSITEANSWER2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITEANSWER 2")
        Return unit
    End Function
    Public Function HasSITEANSWER3Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITEANSWER 3") Then StoreUnit(eddRow, "SITEANSWER 3")
        Dim wl = "SITEANSWER 3"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITEANSWER3ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITEANSWER 3")
    End Function
    Public Function GetSITEANSWER3Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITEANSWER 3")
        Return unit
    End Function
    Public Function HasSITEANSWER4Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITEANSWER 4") Then StoreUnit(eddRow, "SITEANSWER 4")
        Dim wl = "SITEANSWER 4"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITEANSWER4ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITEANSWER 4")
    End Function
    Public Function GetSITEANSWER4Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITEANSWER 4")
        Return unit
    End Function
    Public Function HasSITEANSWER5Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("SITEANSWER 5") Then StoreUnit(eddRow, "SITEANSWER 5")
        Dim wl = "SITEANSWER 5"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetSITEANSWER5ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SITEANSWER 5")
    End Function
    Public Function GetSITEANSWER5Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("SITEANSWER 5")
        Return unit
    End Function
#End Region
#Region "Anemometer Fields"
    ''' <summary>
    ''' The anemometer columns carry a dot in their names. That dotted text is the key used for the
    ''' row column, the units dictionary and GetParamCode alike.
    ''' </summary>
    Public Function HasANEMOMETERVELReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("ANEMOMETER.VEL") Then StoreUnit(eddRow, "ANEMOMETER.VEL")
        Dim wl = "ANEMOMETER.VEL"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetANEMOMETERVELParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANEMOMETER.VEL")
    End Function
    Public Function GetANEMOMETERVELUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("ANEMOMETER.VEL")
        Return unit
    End Function
    Public Function HasANEMOMETERFLOWReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("ANEMOMETER.FLOW") Then StoreUnit(eddRow, "ANEMOMETER.FLOW")
        Dim wl = "ANEMOMETER.FLOW"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetANEMOMETERFLOWParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANEMOMETER.FLOW")
    End Function
    Public Function GetANEMOMETERFLOWUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("ANEMOMETER.FLOW")
        Return unit
    End Function
#End Region
#Region "Tech Fields"
    ''' <summary>
    ''' TECH.ID and INTERNAL FLOW are treated like any other reading: they need CHOSEN 1 to be null
    ''' and a parameter code to be found.
    ''' </summary>
    Public Function HasTECHIDReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("TECH.ID") Then StoreUnit(eddRow, "TECH.ID")
        Dim wl = "TECH.ID"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetTECHIDParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "TECH.ID")
    End Function
    Public Function GetTECHIDUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("TECH.ID")
        Return unit
    End Function
    Public Function HasINTERNALFLOWReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("INTERNAL FLOW") Then StoreUnit(eddRow, "INTERNAL FLOW")
        Dim wl = "INTERNAL FLOW"
        Return eddRow.IsNull("CHOSEN 1") _
               AndAlso Not eddRow.IsNull(wl) AndAlso eddRow(wl).ToString.Length > 0 _
               AndAlso GetParamCode(eddRow, targetRow, wl).Length > 0
    End Function
    Public Function GetINTERNALFLOWParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INTERNAL FLOW")
    End Function
    Public Function GetINTERNALFLOWUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim unit = GetUnit("INTERNAL FLOW")
        Return unit
    End Function
#End Region
    ''' <summary>
    ''' Returns "Y" unless the next row in the same table has the same sys_loc_code and Date and a
    ''' larger time_elapsed, in which case it returns "N". For example, three rows at one location
    ''' and date with time_elapsed 5, 10 and 15 give "N", "N" and "Y", so within a run only the row
    ''' with the largest elapsed time stays reportable.
    ''' </summary>
    Public Function CheckReportable(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim ret = "Y"
        Try
            ' The index of the row that follows; on the last row it equals Rows.Count, and the
            ' guard below skips the comparison.
            Dim ri = eddRow.Table.Rows.IndexOf(eddRow) + 1
            ' Both keys must match through Object.Equals. When either differs, this row ends its
            ' group and keeps "Y".
            If ri < eddRow.Table.Rows.Count _
              AndAlso eddRow.Table.Rows(ri)("sys_loc_code").Equals(eddRow("sys_loc_code")) _
              AndAlso eddRow.Table.Rows(ri)("Date").Equals(eddRow("Date")) Then
                Dim _next_time_elapsed As Double
                Dim _time_elapsed As Double
                If Double.TryParse(eddRow.Table.Rows(ri)("time_elapsed").ToString, _next_time_elapsed) _
                    AndAlso Double.TryParse(eddRow("time_elapsed").ToString, _time_elapsed) Then
                    ' Equal elapsed times leave the row reportable, as does a smaller next value.
                    If _next_time_elapsed > _time_elapsed Then
                        ret = "N"
                    End If
                Else
                    ' If either time_elapsed does not parse as a Double, the row is marked "N"
                    ' even when the two rows otherwise match.
                    ret = "N"
                End If

            End If
        Catch ex As Exception
            ' Any exception is logged and swallowed, and ret keeps the value it had when the
            ' exception was thrown.
            _Log.Error(ex.Message, ex)
        End Try

        Return ret

    End Function
    ''' <summary>
    ''' Joins the Date and Time columns with a space and parses them with the current culture. The
    ''' result is rebuilt with the short date and short time patterns, or is Nothing when either
    ''' column is null or the text does not parse. This text is what GetInsituTestId compares with
    ''' analysis_date in dt_test.
    ''' </summary>
    Public Function GetInsituTestDate(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim ret As String = Nothing
        Dim d As DateTime = DateTime.MinValue
        If (Not (eddRow.IsNull("Date"))) AndAlso (Not (eddRow.IsNull("Time"))) AndAlso DateTime.TryParse(String.Format("{0} {1}", eddRow("Date").ToString, eddRow("Time").ToString), d) Then
            ret = d.ToShortDateString & " " & d.ToShortTimeString
        End If
        Return ret
    End Function
    Public Function GetInsituSampleCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' This Static local keeps its value between calls on the same handler instance. It is the
        ' cached answer for the row held in _lastSampleDataRow.
        Static _LastSampleCode As String = Nothing
        ' When eddRow is the same object as _lastSampleDataRow, the cached code is returned and no
        ' search runs. Otherwise the cache is cleared first, so a failed lookup yields Nothing
        ' rather than the previous row's code.
        If _lastSampleDataRow IsNot eddRow Then
            _LastSampleCode = Nothing
            Dim d As DateTime = DateTime.MinValue
            ' The search runs only if both Date and Time are present, the target DataSet contains
            ' a dt_sample table and the combined text parses.
            If Not (eddRow.IsNull("Date")) AndAlso Not (eddRow.IsNull("Time")) AndAlso targetRow.Table.DataSet.Tables.Contains("dt_sample") AndAlso DateTime.TryParse(String.Format("{0} {1}", eddRow("Date").ToString, eddRow("Time").ToString), d) Then
                Dim sampleDt = targetRow.Table.DataSet.Tables("dt_sample")
                ' The filter selects samples at the same location whose sample_date falls from the
                ' reading's own time up to midnight at the start of the next day. For a reading at
                ' 09:30, that window is 09:30 to the next midnight. Quotes in sys_loc_code are
                ' doubled so they survive inside the filter string. Both dates are written with
                ' the invariant culture inside # literals, so the filter text does not depend on
                ' the machine's culture.
                Dim s = String.Format("sys_loc_code = '{0}' and sample_date >= #{1}# and sample_date < #{2}#", eddRow("sys_loc_code").ToString.Replace("'", "''"), d.ToString("g", System.Globalization.CultureInfo.InvariantCulture), d.AddDays(1).ToString("MM/dd/yy", System.Globalization.CultureInfo.InvariantCulture))
                ' Results are sorted by sample_date, so a(0) is the earliest sample at or after
                ' the reading's time.
                Dim a = sampleDt.Select(s, "sample_date")
                If a.Length > 0 Then
                    _LastSampleCode = a(0)("sys_sample_code")
                End If
            End If
        End If
        Return _LastSampleCode
    End Function
    Public Function GetInsituSampleId(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' Starting at String.Empty means the first call always differs from the code it is given
        ' and performs a lookup.
        Static _LastSampleCode As String = String.Empty
        Static _LastSampleId As Integer
        ' Every call first goes through GetInsituSampleCode, so this function inherits that
        ' function's row-level caching.
        Dim targetSampleCode = GetInsituSampleCode(eddRow, targetRow)
        ' The dt_sample search is repeated only when the resolved code changes. Rows that share a
        ' sample code reuse the cached id.
        If _LastSampleCode Is Nothing OrElse Not _LastSampleCode.Equals(targetSampleCode) Then
            _LastSampleCode = targetSampleCode
            If _LastSampleCode Is Nothing Then
                ' -1 marks a row with no sample; InSituSampleExists tests for this value in its
                ' text form.
                _LastSampleId = -1
            Else
                Dim sampleId As DataRow()
                ' The code is looked up again in dt_sample to read its sample_id, with quotes
                ' doubled for the filter string.
                sampleId = targetRow.Table.DataSet.Tables("dt_sample").Select(String.Format("sys_sample_code = '{0}'", _LastSampleCode.Replace("'", "''")))
                If sampleId.Count > 0 Then
                    ' sample_id is converted to Integer on assignment, and the function's String
                    ' return turns it into text.
                    _LastSampleId = sampleId(0)("sample_id")
                Else
                    _LastSampleId = -1
                End If
            End If
        End If
        Return _LastSampleId
    End Function
    ''' <summary>
    ''' The cache is keyed by the formatted test date and the sample id, and the lookup runs only when
    ''' either changes. Consecutive rows with the same date text and sample id therefore reuse the
    ''' earlier test id. -1 is returned when no dt_test row matches.
    ''' </summary>
    Public Function GetInsituTestId(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Static _LastAnalysisDate As String = String.Empty
        Static _LastTestSampleId As String = String.Empty
        Static _LastTestId As Integer

        ' Both helpers run on every call, and each checks its own cache. The pair (date text,
        ' sample id) is the key compared below.
        Dim analysisDate = GetInsituTestDate(eddRow, targetRow)
        Dim sampleId = GetInsituSampleId(eddRow, targetRow)
        If _LastAnalysisDate Is Nothing OrElse Not _LastAnalysisDate.Equals(analysisDate) OrElse Not String.Equals(_LastTestSampleId, sampleId) Then
            _LastAnalysisDate = analysisDate
            _LastTestSampleId = sampleId
            ' sample_id is compared as quoted text, and analysis_date is compared with the exact
            ' text GetInsituTestDate produced. A test is found only if that formatted text matches
            ' how the filter reads analysis_date. When no sample was found, sampleId is "-1" and
            ' the search normally returns nothing.
            Dim v = targetRow.Table.DataSet.Tables("dt_test").Select(String.Format("sample_id = '{0}' and analysis_date = '{1}'", sampleId.Replace("'", "''"), _LastAnalysisDate))
            If v.Length > 0 Then
                _LastTestId = v(0)("test_id")
            Else
                _LastTestId = -1
            End If
        End If
        Return _LastTestId
    End Function
    Public Function InSituSampleExists(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Dim sample = GetInsituSampleId(eddRow, targetRow)
        ' GetInsituSampleId returns its Integer as text, so a missing sample shows up as "-1". Any
        ' other id counts as an existing sample.
        Return sample IsNot Nothing AndAlso sample <> "-1"
    End Function

    ''' <summary>
    ''' Loads units for the fixed list of in-situ columns once per handler, guarded by
    ''' _inSituUnistStored.
    ''' </summary>
    Private Sub ProcessInSituUnits(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        If _inSituUnistStored = False Then
            Try
                ' The units dictionary is replaced here, so any units stored earlier by
                ' Has…Reading calls are discarded at this point.
                units = New Dictionary(Of String, String)
                StoreUnits(targetRow.Table.DataSet, eddRow, New List(Of String) From
                           {"ph", "Temperature", "DO", "pressure", "ORP", "EC", "conductivity"})
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
            End Try
            ' The flag is set even when loading threw, so a failed load is not retried on later
            ' rows.
            _inSituUnistStored = True
        End If
    End Sub
    ''' <summary>
    ''' Of the in-situ checks in this file, only this one triggers ProcessInSituUnits. The unit
    ''' getters for temperature, DO, pressure and ORP therefore depend on this check having run for
    ''' the handler first.
    ''' </summary>
    Public Function IsPopulatedInsituPH(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ProcessInSituUnits(eddRow, targetRow)
        Return InSituSampleExists(eddRow, targetRow) AndAlso (Not (eddRow.IsNull("ph")))
    End Function
    ''' <summary>
    ''' The CAS number comes from the remap entry for the "ph" column of this row's table and the
    ''' current package; the row values themselves are not used.
    ''' </summary>
    Public Function GetInsituPHCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "ph", Efd.package)
    End Function
    Public Function GetInsituPHUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ph")
    End Function
    ''' <summary>
    ''' The check passes only when the row resolves to an existing sample and its Temperature column
    ''' is not null. Unlike the pH check, it does not load units.
    ''' </summary>
    Public Function IsPopulatedInsituTemp(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return InSituSampleExists(eddRow, targetRow) AndAlso (Not (eddRow.IsNull("Temperature")))
    End Function
    Public Function GetInsituTempCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "Temperature", Efd.package)
    End Function
    Public Function GetInsituTempUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("Temperature")
    End Function
    ''' <summary>
    ''' DO follows the same rule as temperature: an existing sample plus a non-null column.
    ''' </summary>
    Public Function IsPopulatedInsituDO(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return InSituSampleExists(eddRow, targetRow) AndAlso (Not (eddRow.IsNull("DO")))
    End Function
    Public Function GetInsituDOCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "DO", Efd.package)
    End Function
    Public Function GetInsituDOUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("DO")
    End Function
    ''' <summary>
    ''' Pressure follows the same rule as temperature: an existing sample plus a non-null column.
    ''' </summary>
    Public Function IsPopulatedInsituPressure(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return InSituSampleExists(eddRow, targetRow) AndAlso (Not (eddRow.IsNull("pressure")))
    End Function
    Public Function GetInsituPressureCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "pressure", Efd.package)
    End Function
    Public Function GetInsituPressureUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("pressure")
    End Function
    ''' <summary>
    ''' ORP follows the same rule as temperature: an existing sample plus a non-null column. Its
    ''' unit comes from the set that the pH check loads.
    ''' </summary>
    Public Function IsPopulatedInsituORP(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Return InSituSampleExists(eddRow, targetRow) AndAlso (Not (eddRow.IsNull("ORP")))
    End Function
    Public Function GetInsituORPCasRN(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetRemapInternal(eddRow.Table.TableName, "cas_rn", "ORP", Efd.package)
    End Function
    Public Function GetInsituORPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ORP")
    End Function
End Class
