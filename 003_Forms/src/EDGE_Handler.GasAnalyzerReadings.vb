Imports SyreRa.EDGE, SyreRa.EDP, SyreRa.Common

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler


    ' Variables...


#Region "Methods"
    ''' <summary>Gets the unit for the CH4 %LEL param</summary>
    Public Function GetCH4LELUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' No method in this class passes "CH4 %LEL" to StoreUnit, so this returns whatever GetUnit
        ' yields for a key that this class itself never fills.
        Return GetUnit("CH4 %LEL")
    End Function

    ''' <summary>Does the selected row have a PEAKCH4 reading?</summary>
    Public Function HasPEAKCH4Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ' StoreUnit runs only while units has no "PEAKCH4" key, and it runs before the reading
        ' test, so a row that reports no reading can still supply the unit. If StoreUnit records
        ' an entry under this key, the unit taken from the first row checked holds for every later
        ' row, and a row with a different unit does not replace it. units must already hold a
        ' Dictionary here or ContainsKey throws NullReferenceException.
        If units.ContainsKey("PEAKCH4") = False Then StoreUnit(eddRow, "PEAKCH4")
        ' A reading counts only when all four tests pass, left to right with short-circuit.
        ' "CHOSEN 1" must be null, the "PEAKCH4" column must not be DBNull, its text must be
        ' non-empty, and GetParamCode must return a non-empty code. Any value at all in "CHOSEN 1"
        ' makes this and every other Has method here except HasCHOSEN1Reading report no reading for
        ' that row.
        ' Whitespace-only text passes the length test while an empty string fails it. GetParamCode
        ' is called only for rows that already carry a value.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("PEAKCH4") = False AndAlso eddRow("PEAKCH4").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "PEAKCH4").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the PEAKCH4 reading</summary>
    Public Function GetPEAKCH4ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' Unlike HasPEAKCH4Reading, this does not test "CHOSEN 1" or the column value, so it can
        ' return a code for a row that reports no reading. Call the Has method first when the two
        ' must agree.
        Return GetParamCode(eddRow, targetRow, "PEAKCH4")
    End Function

    ''' <summary>Gets the unit for the PEAKCH4 param</summary>
    Public Function GetPEAKCH4Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' This only reads the units cache and never calls StoreUnit, so HasPEAKCH4Reading has to
        ' run before it for the cache to have had a chance to receive this key. eddRow and
        ' targetRow are not used.
        Return GetUnit("PEAKCH4")
    End Function

    ''' <summary>Does the selected row have a PEAKCO2 reading?</summary>
    Public Function HasPEAKCO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ' As with every item, the unit is fetched once per key for the life of this handler
        ' instance, not once per row.
        If units.ContainsKey("PEAKCO2") = False Then StoreUnit(eddRow, "PEAKCO2")
        ' Both "PEAKCO2" and "CHOSEN 1" must be columns of eddRow's table, because DataRow.IsNull
        ' and the indexer throw ArgumentException for an unknown column name.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("PEAKCO2") = False AndAlso eddRow("PEAKCO2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "PEAKCO2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the PEAKCO2 reading</summary>
    Public Function GetPEAKCO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "PEAKCO2")
    End Function

    ''' <summary>Gets the unit for the PEAKCO2 param</summary>
    Public Function GetPEAKCO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("PEAKCO2")
    End Function

    ''' <summary>Does the selected row have a MIN O2 reading?</summary>
    Public Function HasMINO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("MIN O2") = False Then StoreUnit(eddRow, "MIN O2")
        ' The key and column name "MIN O2" contain a space. The same literal is used for the unit
        ' key, the column lookup and the parameter code, so all of them must change together.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("MIN O2") = False AndAlso eddRow("MIN O2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "MIN O2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the MIN O2 reading</summary>
    Public Function GetMINO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "MIN O2")
    End Function

    ''' <summary>Gets the unit for the MIN O2 param</summary>
    Public Function GetMINO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("MIN O2")
    End Function

    ''' <summary>Does the selected row have a BARO reading?</summary>
    Public Function HasBAROReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("BARO") = False Then StoreUnit(eddRow, "BARO")
        ' The literal "BARO" appears four times here and once in each getter below. Renaming the
        ' column means changing all of them, or the unit and the code will be looked up under
        ' different names.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("BARO") = False AndAlso eddRow("BARO").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "BARO").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the BARO reading</summary>
    Public Function GetBAROParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "BARO")
    End Function

    ''' <summary>Gets the unit for the BARO param</summary>
    Public Function GetBAROUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("BARO")
    End Function

    ''' <summary>Does the selected row have a TEMPERATURE reading?</summary>
    Public Function HasTEMPERATUREReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("TEMPERATURE") = False Then StoreUnit(eddRow, "TEMPERATURE")
        ' "TEMPERATURE" is separate from "ADJ-TEMP" and "INI-TEMP". Each has its own column, unit
        ' entry and parameter code, so a value in one does not count for the others.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("TEMPERATURE") = False AndAlso eddRow("TEMPERATURE").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "TEMPERATURE").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the TEMPERATURE reading</summary>
    Public Function GetTEMPERATUREParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "TEMPERATURE")
    End Function

    ''' <summary>Gets the unit for the TEMPERATURE param</summary>
    Public Function GetTEMPERATUREUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("TEMPERATURE")
    End Function

    ''' <summary>Does the selected row have a REL.PRESSURE reading?</summary>
    Public Function HasRELPRESSUREReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("REL.PRESSURE") = False Then StoreUnit(eddRow, "REL.PRESSURE")
        ' The dot in "REL.PRESSURE" is part of the column name and the units key. The method names
        ' drop it, so search for the literal, not the method name, when tracing this item.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("REL.PRESSURE") = False AndAlso eddRow("REL.PRESSURE").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "REL.PRESSURE").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the REL.PRESSURE reading</summary>
    Public Function GetRELPRESSUREParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "REL.PRESSURE")
    End Function

    ''' <summary>Gets the unit for the REL.PRESSURE param</summary>
    Public Function GetRELPRESSUREUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("REL.PRESSURE")
    End Function

    ''' <summary>Does the selected row have a DIPMETER reading?</summary>
    Public Function HasDIPMETERReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("DIPMETER") = False Then StoreUnit(eddRow, "DIPMETER")
        ' Rows without a "DIPMETER" value, or whose value has no parameter code, report false here
        ' even when the row has other readings.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("DIPMETER") = False AndAlso eddRow("DIPMETER").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "DIPMETER").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the DIPMETER reading</summary>
    Public Function GetDIPMETERParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "DIPMETER")
    End Function

    ''' <summary>Gets the unit for the DIPMETER param</summary>
    Public Function GetDIPMETERUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("DIPMETER")
    End Function

    ''' <summary>Does the selected row have a ANEMOMETER reading?</summary>
    Public Function HasANEMOMETERReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ANEMOMETER") = False Then StoreUnit(eddRow, "ANEMOMETER")
        ' The result depends on GetParamCode for the current row, so the same column can report
        ' true on one row and false on another.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ANEMOMETER") = False AndAlso eddRow("ANEMOMETER").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ANEMOMETER").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ANEMOMETER reading</summary>
    Public Function GetANEMOMETERParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ANEMOMETER")
    End Function

    ''' <summary>Gets the unit for the ANEMOMETER param</summary>
    Public Function GetANEMOMETERUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ANEMOMETER")
    End Function

    ''' <summary>Does the selected row have a CO reading?</summary>
    Public Function HasCOReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CO") = False Then StoreUnit(eddRow, "CO")
        ' "CO" and "CO POD" are independent columns and keys, so a row can report either, both or
        ' neither.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CO") = False AndAlso eddRow("CO").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CO").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CO reading</summary>
    Public Function GetCOParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CO")
    End Function

    ''' <summary>Gets the unit for the CO param</summary>
    Public Function GetCOUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CO")
    End Function

    ''' <summary>Does the selected row have a H2S reading?</summary>
    Public Function HasH2SReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("H2S") = False Then StoreUnit(eddRow, "H2S")
        ' "H2S" has no link to "H2S POD". Each is gated only by "CHOSEN 1" and its own column.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("H2S") = False AndAlso eddRow("H2S").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "H2S").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the H2S reading</summary>
    Public Function GetH2SParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "H2S")
    End Function

    ''' <summary>Gets the unit for the H2S param</summary>
    Public Function GetH2SUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("H2S")
    End Function

    ''' <summary>Does the selected row have a SO2 reading?</summary>
    Public Function HasSO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("SO2") = False Then StoreUnit(eddRow, "SO2")
        ' The unit cached for "SO2" comes from the first row that reached StoreUnit, even if that
        ' row's "SO2" cell was empty.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("SO2") = False AndAlso eddRow("SO2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "SO2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the SO2 reading</summary>
    Public Function GetSO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SO2")
    End Function

    ''' <summary>Gets the unit for the SO2 param</summary>
    Public Function GetSO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("SO2")
    End Function

    ''' <summary>Does the selected row have a NO2 reading?</summary>
    Public Function HasNO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("NO2") = False Then StoreUnit(eddRow, "NO2")
        ' A filled "NO2" cell with no matching parameter code is treated exactly like an empty
        ' cell.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("NO2") = False AndAlso eddRow("NO2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "NO2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the NO2 reading</summary>
    Public Function GetNO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "NO2")
    End Function

    ''' <summary>Gets the unit for the NO2 param</summary>
    Public Function GetNO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("NO2")
    End Function

    ''' <summary>Does the selected row have a CL2 reading?</summary>
    Public Function HasCL2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CL2") = False Then StoreUnit(eddRow, "CL2")
        ' "CL2" must exist as a column on every row checked, not only on rows that carry a
        ' chlorine value, because IsNull is called regardless.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CL2") = False AndAlso eddRow("CL2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CL2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CL2 reading</summary>
    Public Function GetCL2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CL2")
    End Function

    ''' <summary>Gets the unit for the CL2 param</summary>
    Public Function GetCL2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CL2")
    End Function

    ''' <summary>Does the selected row have a H2 reading?</summary>
    Public Function HasH2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("H2") = False Then StoreUnit(eddRow, "H2")
        ' "H2" and "H2S" are distinct keys. The exact-string lookup in units keeps them apart.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("H2") = False AndAlso eddRow("H2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "H2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the H2 reading</summary>
    Public Function GetH2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "H2")
    End Function

    ''' <summary>Gets the unit for the H2 param</summary>
    Public Function GetH2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("H2")
    End Function

    ''' <summary>Does the selected row have a HCN reading?</summary>
    Public Function HasHCNReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("HCN") = False Then StoreUnit(eddRow, "HCN")
        ' "HCN" follows the same four-part test as the other items. Only the column name differs.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("HCN") = False AndAlso eddRow("HCN").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "HCN").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the HCN reading</summary>
    Public Function GetHCNParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "HCN")
    End Function

    ''' <summary>Gets the unit for the HCN param</summary>
    Public Function GetHCNUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("HCN")
    End Function

    ''' <summary>Does the selected row have a NH3 reading?</summary>
    Public Function HasNH3Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("NH3") = False Then StoreUnit(eddRow, "NH3")
        ' "NH3" is separate from "NH3 POD". Each has its own unit entry and parameter code.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("NH3") = False AndAlso eddRow("NH3").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "NH3").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the NH3 reading</summary>
    Public Function GetNH3ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "NH3")
    End Function

    ''' <summary>Gets the unit for the NH3 param</summary>
    Public Function GetNH3Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("NH3")
    End Function

    ''' <summary>Does the selected row have a CO POD reading?</summary>
    Public Function HasCOPODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CO POD") = False Then StoreUnit(eddRow, "CO POD")
        ' The POD columns are tested independently of their plain counterparts and carry their own
        ' units.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CO POD") = False AndAlso eddRow("CO POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CO POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CO POD reading</summary>
    Public Function GetCOPODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CO POD")
    End Function

    ''' <summary>Gets the unit for the CO POD param</summary>
    Public Function GetCOPODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CO POD")
    End Function

    ''' <summary>Does the selected row have a H2S POD reading?</summary>
    Public Function HasH2SPODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("H2S POD") = False Then StoreUnit(eddRow, "H2S POD")
        ' "H2S POD" caches its own unit, separate from the one stored for "H2S".
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("H2S POD") = False AndAlso eddRow("H2S POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "H2S POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the H2S POD reading</summary>
    Public Function GetH2SPODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "H2S POD")
    End Function

    ''' <summary>Gets the unit for the H2S POD param</summary>
    Public Function GetH2SPODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("H2S POD")
    End Function

    ''' <summary>Does the selected row have a SO2 POD reading?</summary>
    Public Function HasSO2PODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("SO2 POD") = False Then StoreUnit(eddRow, "SO2 POD")
        ' "SO2 POD" needs its own column in the table, or IsNull throws ArgumentException.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("SO2 POD") = False AndAlso eddRow("SO2 POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "SO2 POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the SO2 POD reading</summary>
    Public Function GetSO2PODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SO2 POD")
    End Function

    ''' <summary>Gets the unit for the SO2 POD param</summary>
    Public Function GetSO2PODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("SO2 POD")
    End Function

    ''' <summary>Does the selected row have a NO2 POD reading?</summary>
    Public Function HasNO2PODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("NO2 POD") = False Then StoreUnit(eddRow, "NO2 POD")
        ' "NO2 POD" reports no reading whenever "CHOSEN 1" holds any value, like the other items.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("NO2 POD") = False AndAlso eddRow("NO2 POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "NO2 POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the NO2 POD reading</summary>
    Public Function GetNO2PODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "NO2 POD")
    End Function

    ''' <summary>Gets the unit for the NO2 POD param</summary>
    Public Function GetNO2PODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("NO2 POD")
    End Function

    ''' <summary>Does the selected row have a CL2 POD reading?</summary>
    Public Function HasCL2PODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CL2 POD") = False Then StoreUnit(eddRow, "CL2 POD")
        ' "CL2 POD" uses the same gate as the plain "CL2" item but is checked on its own column.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CL2 POD") = False AndAlso eddRow("CL2 POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CL2 POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CL2 POD reading</summary>
    Public Function GetCL2PODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CL2 POD")
    End Function

    ''' <summary>Gets the unit for the CL2 POD param</summary>
    Public Function GetCL2PODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CL2 POD")
    End Function

    ''' <summary>Does the selected row have a H2 POD reading?</summary>
    Public Function HasH2PODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("H2 POD") = False Then StoreUnit(eddRow, "H2 POD")
        ' "H2 POD" is distinct from "H2S POD" through the exact key string.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("H2 POD") = False AndAlso eddRow("H2 POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "H2 POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the H2 POD reading</summary>
    Public Function GetH2PODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "H2 POD")
    End Function

    ''' <summary>Gets the unit for the H2 POD param</summary>
    Public Function GetH2PODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("H2 POD")
    End Function

    ''' <summary>Does the selected row have a HCN POD reading?</summary>
    Public Function HasHCNPODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("HCN POD") = False Then StoreUnit(eddRow, "HCN POD")
        ' A non-empty "HCN POD" cell still reports false unless GetParamCode finds a code for it.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("HCN POD") = False AndAlso eddRow("HCN POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "HCN POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the HCN POD reading</summary>
    Public Function GetHCNPODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "HCN POD")
    End Function

    ''' <summary>Gets the unit for the HCN POD param</summary>
    Public Function GetHCNPODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("HCN POD")
    End Function

    ''' <summary>Does the selected row have a NH3 POD reading?</summary>
    Public Function HasNH3PODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("NH3 POD") = False Then StoreUnit(eddRow, "NH3 POD")
        ' "NH3 POD" caches its unit from the first row seen, as every item here does.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("NH3 POD") = False AndAlso eddRow("NH3 POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "NH3 POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the NH3 POD reading</summary>
    Public Function GetNH3PODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "NH3 POD")
    End Function

    ''' <summary>Gets the unit for the NH3 POD param</summary>
    Public Function GetNH3PODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("NH3 POD")
    End Function

    ''' <summary>Does the selected row have a FLOW POD reading?</summary>
    Public Function HasFLOWPODReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("FLOW POD") = False Then StoreUnit(eddRow, "FLOW POD")
        ' "FLOW POD" is distinct from "ADJ-FLOW" and "INI-FLOW". Each has its own column and unit
        ' entry.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("FLOW POD") = False AndAlso eddRow("FLOW POD").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "FLOW POD").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the FLOW POD reading</summary>
    Public Function GetFLOWPODParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "FLOW POD")
    End Function

    ''' <summary>Gets the unit for the FLOW POD param</summary>
    Public Function GetFLOWPODUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("FLOW POD")
    End Function

    ''' <summary>Does the selected row have a SYS-P reading?</summary>
    Public Function HasSYSPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("SYS-P") = False Then StoreUnit(eddRow, "SYS-P")
        ' The hyphen in "SYS-P" is part of the column name and the key, while the method name
        ' drops it.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("SYS-P") = False AndAlso eddRow("SYS-P").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "SYS-P").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the SYS-P reading</summary>
    Public Function GetSYSPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "SYS-P")
    End Function

    ''' <summary>Gets the unit for the SYS-P param</summary>
    Public Function GetSYSPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("SYS-P")
    End Function

    ''' <summary>Does the selected row have a ADJ-SP reading?</summary>
    Public Function HasADJSPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ADJ-SP") = False Then StoreUnit(eddRow, "ADJ-SP")
        ' "ADJ-SP" and "INI-SP" are separate columns, so a row may report one, both or neither.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ADJ-SP") = False AndAlso eddRow("ADJ-SP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ADJ-SP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ADJ-SP reading</summary>
    Public Function GetADJSPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ADJ-SP")
    End Function

    ''' <summary>Gets the unit for the ADJ-SP param</summary>
    Public Function GetADJSPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ADJ-SP")
    End Function

    ''' <summary>Does the selected row have a ADJ-DP reading?</summary>
    Public Function HasADJDPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ADJ-DP") = False Then StoreUnit(eddRow, "ADJ-DP")
        ' "ADJ-DP" has no link to "INI-DP". Each is checked only against "CHOSEN 1" and its own
        ' cell.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ADJ-DP") = False AndAlso eddRow("ADJ-DP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ADJ-DP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ADJ-DP reading</summary>
    Public Function GetADJDPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ADJ-DP")
    End Function

    ''' <summary>Gets the unit for the ADJ-DP param</summary>
    Public Function GetADJDPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ADJ-DP")
    End Function

    ''' <summary>Does the selected row have a ADJ-TEMP reading?</summary>
    Public Function HasADJTEMPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ADJ-TEMP") = False Then StoreUnit(eddRow, "ADJ-TEMP")
        ' "ADJ-TEMP" keeps its own unit, separate from "TEMPERATURE" and "INI-TEMP".
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ADJ-TEMP") = False AndAlso eddRow("ADJ-TEMP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ADJ-TEMP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ADJ-TEMP reading</summary>
    Public Function GetADJTEMPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ADJ-TEMP")
    End Function

    ''' <summary>Gets the unit for the ADJ-TEMP param</summary>
    Public Function GetADJTEMPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ADJ-TEMP")
    End Function

    ''' <summary>Does the selected row have a ADJ-FLOW reading?</summary>
    Public Function HasADJFLOWReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ADJ-FLOW") = False Then StoreUnit(eddRow, "ADJ-FLOW")
        ' "ADJ-FLOW" is gated like the other items, with its own column, unit entry and parameter
        ' code.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ADJ-FLOW") = False AndAlso eddRow("ADJ-FLOW").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ADJ-FLOW").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ADJ-FLOW reading</summary>
    Public Function GetADJFLOWParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ADJ-FLOW")
    End Function

    ''' <summary>Gets the unit for the ADJ-FLOW param</summary>
    Public Function GetADJFLOWUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ADJ-FLOW")
    End Function

    ''' <summary>Does the selected row have a ADJ-POWER reading?</summary>
    Public Function HasADJPOWERReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("ADJ-POWER") = False Then StoreUnit(eddRow, "ADJ-POWER")
        ' A filled "ADJ-POWER" cell still counts only when GetParamCode returns a non-empty code.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("ADJ-POWER") = False AndAlso eddRow("ADJ-POWER").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "ADJ-POWER").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the ADJ-POWER reading</summary>
    Public Function GetADJPOWERParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "ADJ-POWER")
    End Function

    ''' <summary>Gets the unit for the ADJ-POWER param</summary>
    Public Function GetADJPOWERUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("ADJ-POWER")
    End Function

    ''' <summary>Does the selected row have a INI-SP reading?</summary>
    Public Function HasINISPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("INI-SP") = False Then StoreUnit(eddRow, "INI-SP")
        ' "INI-SP" must exist in the table on every row checked, because IsNull runs before any
        ' value test.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("INI-SP") = False AndAlso eddRow("INI-SP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "INI-SP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the INI-SP reading</summary>
    Public Function GetINISPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INI-SP")
    End Function

    ''' <summary>Gets the unit for the INI-SP param</summary>
    Public Function GetINISPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("INI-SP")
    End Function

    ''' <summary>Does the selected row have a INI-DP reading?</summary>
    Public Function HasINIDPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("INI-DP") = False Then StoreUnit(eddRow, "INI-DP")
        ' "INI-DP" follows the same gate as "ADJ-DP" but reads its own column.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("INI-DP") = False AndAlso eddRow("INI-DP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "INI-DP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the INI-DP reading</summary>
    Public Function GetINIDPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INI-DP")
    End Function

    ''' <summary>Gets the unit for the INI-DP param</summary>
    Public Function GetINIDPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("INI-DP")
    End Function

    ''' <summary>Does the selected row have a INI-TEMP reading?</summary>
    Public Function HasINITEMPReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("INI-TEMP") = False Then StoreUnit(eddRow, "INI-TEMP")
        ' "INI-TEMP" caches its unit separately from the other temperature columns.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("INI-TEMP") = False AndAlso eddRow("INI-TEMP").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "INI-TEMP").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the INI-TEMP reading</summary>
    Public Function GetINITEMPParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INI-TEMP")
    End Function

    ''' <summary>Gets the unit for the INI-TEMP param</summary>
    Public Function GetINITEMPUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("INI-TEMP")
    End Function

    ''' <summary>Does the selected row have a INI-FLOW reading?</summary>
    Public Function HasINIFLOWReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("INI-FLOW") = False Then StoreUnit(eddRow, "INI-FLOW")
        ' "INI-FLOW" is separate from "ADJ-FLOW" and "FLOW POD".
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("INI-FLOW") = False AndAlso eddRow("INI-FLOW").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "INI-FLOW").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the INI-FLOW reading</summary>
    Public Function GetINIFLOWParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INI-FLOW")
    End Function

    ''' <summary>Gets the unit for the INI-FLOW param</summary>
    Public Function GetINIFLOWUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("INI-FLOW")
    End Function

    ''' <summary>Does the selected row have a INI-POWER reading?</summary>
    Public Function HasINIPOWERReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("INI-POWER") = False Then StoreUnit(eddRow, "INI-POWER")
        ' "INI-POWER" caches its unit from the first row checked, even when that row reports no
        ' reading.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("INI-POWER") = False AndAlso eddRow("INI-POWER").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "INI-POWER").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the INI-POWER reading</summary>
    Public Function GetINIPOWERParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "INI-POWER")
    End Function

    ''' <summary>Gets the unit for the INI-POWER param</summary>
    Public Function GetINIPOWERUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("INI-POWER")
    End Function

    ''' <summary>Does the selected row have a CHOSEN 1 reading?</summary>
    Public Function HasCHOSEN1Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ' "CHOSEN 1" is both this item's key and the column every Has method tests, so its unit is
        ' cached under the same name as the gate column.
        If units.ContainsKey("CHOSEN 1") = False Then StoreUnit(eddRow, "CHOSEN 1")
        Return eddRow.IsNull("CHOSEN 1") = False AndAlso eddRow("CHOSEN 1").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CHOSEN 1").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CHOSEN 1 reading</summary>
    Public Function GetCHOSEN1ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' This returns a code for "CHOSEN 1" whatever the row holds, because there is no reading
        ' gate here.
        Return GetParamCode(eddRow, targetRow, "CHOSEN 1")
    End Function

    ''' <summary>Gets the unit for the CHOSEN 1 param</summary>
    Public Function GetCHOSEN1Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' This returns the unit cached for the "CHOSEN 1" key, which HasCHOSEN1Reading may have
        ' stored.
        Return GetUnit("CHOSEN 1")
    End Function

    ''' <summary>Does the selected row have a CHOSEN 2 reading?</summary>
    Public Function HasCHOSEN2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CHOSEN 2") = False Then StoreUnit(eddRow, "CHOSEN 2")
        ' "CHOSEN 2" is considered only when "CHOSEN 1" is null, through the same gate the other
        ' items here use, so a row can never report both.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CHOSEN 2") = False AndAlso eddRow("CHOSEN 2").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CHOSEN 2").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CHOSEN 2 reading</summary>
    Public Function GetCHOSEN2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 2")
    End Function

    ''' <summary>Gets the unit for the CHOSEN 2 param</summary>
    Public Function GetCHOSEN2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CHOSEN 2")
    End Function

    ''' <summary>Does the selected row have a CHOSEN 3 reading?</summary>
    Public Function HasCHOSEN3Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CHOSEN 3") = False Then StoreUnit(eddRow, "CHOSEN 3")
        ' Same gate as "CHOSEN 2": a value in "CHOSEN 1" suppresses this column even when "CHOSEN
        ' 3" is filled.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CHOSEN 3") = False AndAlso eddRow("CHOSEN 3").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CHOSEN 3").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CHOSEN 3 reading</summary>
    Public Function GetCHOSEN3ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 3")
    End Function

    ''' <summary>Gets the unit for the CHOSEN 3 param</summary>
    Public Function GetCHOSEN3Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CHOSEN 3")
    End Function

    ''' <summary>Does the selected row have a CHOSEN 4 reading?</summary>
    Public Function HasCHOSEN4Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If units.ContainsKey("CHOSEN 4") = False Then StoreUnit(eddRow, "CHOSEN 4")
        ' Same gate again: "CHOSEN 4" counts only on rows whose "CHOSEN 1" is null.
        Return eddRow.IsNull("CHOSEN 1") AndAlso eddRow.IsNull("CHOSEN 4") = False AndAlso eddRow("CHOSEN 4").ToString.Length > 0 AndAlso GetParamCode(eddRow, targetRow, "CHOSEN 4").Length > 0
    End Function

    ''' <summary>Gets the parameter code for the CHOSEN 4 reading</summary>
    Public Function GetCHOSEN4ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CHOSEN 4")
    End Function

    ''' <summary>Gets the unit for the CHOSEN 4 param</summary>
    Public Function GetCHOSEN4Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CHOSEN 4")
    End Function

#End Region


End Class
