' Checks data-logger pressure-transducer rows for calibration constants and turns readings into
' pressure, water depth and water elevation. It also maps gas-reading columns to parameter codes
' for a gas-logger import. GetConstants collects per-series constants, transducer depth and datum
' elevation. It tries the package database first, then in-memory tables, and caches each result
' per transducer until the logger id or code changes. The Has... predicates and the data-loaded
' validation routine use it to decide which rows can be converted and which get errors.
' GeneratePSI, GenerateWaterDepth and GenerateWaterElev pass results through shared fields, with
' Double.MinValue meaning "not computed", so for each row they must run in that order.
Imports System.IO
Imports SyreRa.Common
Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Helpers
Imports SyreRa.EDGE.Extra.DataLoggers.Import
Imports SyreRa.EDP

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    ''' <summary>
    ''' Returns the constants record for one transducer series, or Nothing when no source gives four
    ''' parseable constants or when any step throws. A Nothing result is cached as well, so a failed
    ''' lookup is not repeated for that transducer until the logger changes. Callers pass either an
    ''' id with an empty code or a code with an empty id, and the whole pair is compared against the
    ''' current one.
    ''' </summary>
    Private Function GetConstants(ByVal dataloggerId As String, ByVal transducer As String, ByVal dataloggerCode As String) As ConstanValues
        Dim c As ConstanValues = Nothing
        ' The cache is keyed only by transducer name, so it must be flushed when the logger
        ' changes. Otherwise TRANSDUCER_A for logger "8" would get logger "7"'s constants. The PSI
        ' and depth fields are reset too, so the Generate methods cannot carry a value over from
        ' the previous logger.
        If Not dataloggerId.Equals(Me.currentDataLoggerId) OrElse Not dataloggerCode.Equals(Me.currentDataLoggerCode) Then
            'New data logger id or code cleaned the hashtables
            Me.retrievedConstantValues.Clear()
            Me.currentPSIValue = Double.MinValue
            Me.currentWaterDepth = Double.MinValue
            Me.currentDataLoggerId = dataloggerId
            Me.currentDataLoggerCode = dataloggerCode
        End If
        ' A cache hit can be Nothing, meaning an earlier lookup for this transducer failed.
        If Me.retrievedConstantValues.ContainsKey(transducer) Then
            c = Me.retrievedConstantValues(transducer)
        Else
            Dim found As Boolean = False
            Dim siteLoc As String = String.Empty
            Dim transducerDepth As String = String.Empty
            Try
                ' The first source is the package database, queried with parameters by series name
                ' and logger id. The connection opened here stays open for the datum query below
                ' and is closed in Finally.
                Dim query = "select * from dt_logger_series where series_name=@series_name and logger_id= @logger_id"
                Me.Efd.package.Connection.Open()
                Dim queryCmd = Me.Efd.package.Connection.CreateCommand()
                queryCmd.CommandText = query
                Dim queryPrm = queryCmd.CreateParameter()
                queryPrm.DbType = DbType.String
                queryPrm.ParameterName = "@series_name"
                queryPrm.Value = transducer
                queryCmd.Parameters.Add(queryPrm)
                queryPrm = queryCmd.CreateParameter()
                queryPrm.DbType = DbType.String
                queryPrm.ParameterName = "@logger_id"
                queryPrm.Value = dataloggerId
                queryCmd.Parameters.Add(queryPrm)
                Using dr = queryCmd.ExecuteReader()
                    If dr.Read() Then
                        c = New ConstanValues
                        ' All four constants must parse before the row is accepted. AndAlso stops
                        ' at the first failure and leaves found False, so the next source is
                        ' tried. The half-filled record is dropped at the Not found check further
                        ' down.
                        If Double.TryParse(dr.GetValue(dr.GetOrdinal("custom_field_1")).ToString(), c.constandG) AndAlso
                            Double.TryParse(dr.GetValue(dr.GetOrdinal("custom_field_2")).ToString(), c.constandK) AndAlso
                            Double.TryParse(dr.GetValue(dr.GetOrdinal("custom_field_3")).ToString(), c.constandR) AndAlso
                            Double.TryParse(dr.GetValue(dr.GetOrdinal("custom_field_4")).ToString(), c.constandT) Then
                            ' The ratio in custom_field_5 is optional. A blank or non-numeric
                            ' value falls back to 2.31 and does not reject the row.
                            If Not Double.TryParse(dr.GetValue(dr.GetOrdinal("custom_field_5")).ToString(), c.conversionRatio) Then
                                c.conversionRatio = 2.31
                            End If
                            ' Depth is kept as text here and is parsed only together with the
                            ' datum value, so a bad depth affects the water constants but not the
                            ' pressure constants.
                            transducerDepth = dr.GetValue(dr.GetOrdinal("depth")).ToString()
                            siteLoc = If(dr.IsDBNull(dr.GetOrdinal("sys_loc_code")), String.Empty, dr.GetValue(dr.GetOrdinal("sys_loc_code")).ToString())
                            found = True
                        End If
                        dr.Close()
                    End If
                End Using
                ' The second source is the package's in-memory dt_logger_series, matched on series
                ' name and logger id. It is used when the database has no row or its constants do
                ' not parse. Only the first matching row is read.
                If Not found AndAlso Me.Efd.package.Tables.Contains("dt_logger_series") Then
                    Dim drs = Me.Efd.package.Tables("dt_logger_series").Select(String.Format("series_name='{0}' and logger_id= '{1}'", transducer, dataloggerId))
                    If drs.Length > 0 Then
                        c = New EDGE_Handler.ConstanValues
                        If Double.TryParse(drs(0)("custom_field_1").ToString(), c.constandG) AndAlso Double.TryParse(drs(0)("custom_field_2").ToString(), c.constandK) AndAlso Double.TryParse(drs(0)("custom_field_3").ToString(), c.constandR) AndAlso Double.TryParse(drs(0)("custom_field_4").ToString(), c.constandT) Then
                            If Not Double.TryParse(drs(0)("custom_field_5").ToString(), c.conversionRatio) Then
                                c.conversionRatio = 2.31
                            End If
                            transducerDepth = drs(0)("depth").ToString()
                            siteLoc = If(drs(0).IsNull("sys_loc_code"), String.Empty, drs(0)("sys_loc_code").ToString())
                            found = True
                        End If
                    End If
                End If
                If Not found Then
                    If Me.Efd.Tables.Contains("dt_logger_series") Then
                        ' The third source is the format definition's own dt_logger_series,
                        ' matched by logger_code instead of id. This is the source that can match
                        ' when a caller passes only a code and the id is empty.
                        Dim drs = Me.Efd.Tables("dt_logger_series").Select(String.Format("series_name='{0}' and logger_code= '{1}'", transducer, dataloggerCode))
                        If drs.Length > 0 Then
                            c = New EDGE_Handler.ConstanValues
                            If Double.TryParse(drs(0)("custom_field_1").ToString(), c.constandG) AndAlso Double.TryParse(drs(0)("custom_field_2").ToString(), c.constandK) AndAlso Double.TryParse(drs(0)("custom_field_3").ToString(), c.constandR) AndAlso Double.TryParse(drs(0)("custom_field_4").ToString(), c.constandT) Then
                                If Not Double.TryParse(drs(0)("custom_field_5").ToString(), c.conversionRatio) Then
                                    c.conversionRatio = 2.31
                                End If
                                transducerDepth = drs(0)("depth").ToString()
                                siteLoc = If(drs(0).IsNull("sys_loc_code"), String.Empty, drs(0)("sys_loc_code").ToString())
                                found = True
                            End If
                        End If
                    End If
                End If
                ' Clears a record created from a row whose constants did not all parse, so callers
                ' see Nothing rather than partial constants.
                If Not found Then
                    c = Nothing
                End If
                ' Water constants are looked up only when pressure constants exist and a site
                ' location code was read. Otherwise waterConstFound is not set in this method.
                If c IsNot Nothing AndAlso Not String.IsNullOrEmpty(siteLoc) Then
                    c.waterConstFound = False
                    Dim cmd = Me.Efd.package.Connection.CreateCommand()
                    ' ExecuteScalar returns the first column of the first row, so with this
                    ' ordering the datum with the earliest start_date wins. Convert.ToString turns
                    ' Nothing or DBNull into an empty string, which fails TryParse and leads to
                    ' the table fallbacks.
                    cmd.CommandText = "SELECT [datum_value] FROM [dt_measure_datum] where [dt_measure_datum].sys_loc_code = @sysloccode order by dt_measure_datum.start_date"
                    Dim prm = cmd.CreateParameter()
                    prm.DbType = DbType.String
                    prm.ParameterName = "@sysloccode"
                    prm.Value = siteLoc
                    cmd.Parameters.Add(prm)
                    Dim datumValue As String = Convert.ToString(cmd.ExecuteScalar())
                    ' Both transducer depth and collar elevation must parse. For example, depth
                    ' "100" and datum "500" set waterConstFound True with depthOfTransducer 100
                    ' and collarElev 500.
                    If Double.TryParse(transducerDepth, c.depthOfTransducer) AndAlso Double.TryParse(datumValue, c.collarElev) Then
                        c.waterConstFound = True
                    Else
                        ' Fallbacks try the package table first and then the format definition's
                        ' table, each taking the first row whose sys_loc_code matches. Unlike the
                        ' database query, they apply no start_date ordering.
                        If Me.Efd.package.Tables.Contains("dt_measure_datum") Then
                            Dim datumRows = Me.Efd.package.Tables("dt_measure_datum").Select(String.Format("sys_loc_code= '{0}'", siteLoc))
                            If datumRows.Length > 0 AndAlso Double.TryParse(transducerDepth, c.depthOfTransducer) AndAlso Double.TryParse(datumRows(0)("datum_value").ToString(), c.collarElev) Then
                                c.waterConstFound = True
                            End If
                        End If
                        If Not c.waterConstFound AndAlso Me.Efd.Tables.Contains("dt_measure_datum") Then
                            Dim datumRows = Me.Efd.Tables("dt_measure_datum").Select(String.Format("sys_loc_code= '{0}'", siteLoc))
                            If datumRows.Length > 0 AndAlso Double.TryParse(transducerDepth, c.depthOfTransducer) AndAlso Double.TryParse(datumRows(0)("datum_value").ToString(), c.collarElev) Then
                                c.waterConstFound = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception, such as a missing column in GetOrdinal or a failed Open, is
                ' logged and the result becomes Nothing, which is then cached below.
                _Log.Error(ex.Message, ex)
                c = Nothing
            Finally
                ' Runs on every path, so the connection opened for the first query is closed even
                ' after an error.
                Me.Efd.package.Connection.Close()
            End Try
            ' Add rather than the indexer, because the ContainsKey check above guarantees the key
            ' is absent. The entry is stored even when c is Nothing.
            Me.retrievedConstantValues.Add(transducer, c)
        End If
        Return c
    End Function

    ''' <summary>
    ''' Pressure is G × (reading − R) + K × (temp − T). For example, G=0.1, R=8000, K=0.05, T=20,
    ''' reading 8500 and temp 22 give 50 + 0.1 = 50.1. The value is also stored in currentPSIValue
    ''' for GenerateWaterDepth. The missing As clause makes the return type Object, so the method
    ''' can return either a Double or DBNull.Value.
    ''' </summary>
    Private Function GeneratePSI(ByVal constanValues As ConstanValues, ByVal dataValue As Double, ByVal tempValue As Double)
        Try
            Me.currentPSIValue = constanValues.constandG * (dataValue - constanValues.constandR) + constanValues.constandK * (tempValue - constanValues.constandT)
            Return Me.currentPSIValue
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Depth is depthOfTransducer − PSI × conversionRatio. With depth 100, PSI 20 and ratio 2.31
    ''' that is 100 − 46.2 = 53.8. When no PSI has been computed, or the calculation throws,
    ''' currentWaterDepth is reset to Double.MinValue so GenerateWaterElev also returns DBNull.
    ''' </summary>
    Private Function GenerateWaterDepth(ByVal constanValues As ConstanValues)
        Try
            If Not Me.currentPSIValue.Equals(Double.MinValue) Then
                Me.currentWaterDepth = constanValues.depthOfTransducer - (Me.currentPSIValue * constanValues.conversionRatio)
                Return Me.currentWaterDepth
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try
        Me.currentWaterDepth = Double.MinValue
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Elevation is collarElev − water depth, so with collarElev 500 and depth 53.8 it is 446.2. It
    ''' returns DBNull.Value when depth was not computed. It reads the shared depth but does not
    ''' change it.
    ''' </summary>
    Private Function GenerateWaterElev(ByVal constanValues As ConstanValues)
        Try
            If Not Me.currentWaterDepth.Equals(Double.MinValue) Then
                Return constanValues.collarElev - Me.currentWaterDepth
            End If
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        End Try
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' DataRow.IsNull throws when the column is missing from the table, so these checks assume the
    ''' format defines the named column.
    ''' </summary>
    Public Function HasBatteryVoltage(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("battery_voltage")
    End Function

    Public Function HasInternalTemperature(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("internal_temperature")
    End Function

    Public Function HasGeokonTransducerA(ByVal eddRow As DataRow) As Boolean
        ' A reading counts only when the logger also has a series row for this transducer. That
        ' check is cached per logger and series, so it costs one lookup per pair.
        Return Not eddRow.IsNull("pressure_transducer_a") AndAlso HasGeokonTransducerSeries(Me.GetLoggerId(eddRow).ToString(), "TRANSDUCER_A")
    End Function

    Public Function HasGeokonTransducerATemp(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_a_temp")
    End Function

    Public Function HasGeokonTransducerAPressure(ByVal eddRow As DataRow) As Boolean
        HasGeokonTransducerAPressure = HasGeokonTransducerA(eddRow) AndAlso HasGeokonTransducerATemp(eddRow) AndAlso PressureConstantsAvalaible(GetLoggerId(eddRow).ToString, "TRANSDUCER_A")
        ' Pressure can be converted only when the reading, its temperature and the calibration
        ' constants are all present. The constants check goes through GetConstants, so later calls
        ' for the same logger are cache hits.
        Return HasGeokonTransducerA(eddRow) AndAlso HasGeokonTransducerATemp(eddRow) AndAlso PressureConstantsAvalaible(GetLoggerId(eddRow).ToString, "TRANSDUCER_A")
    End Function

    Public Function HasGeokonTransducerAWater(ByVal eddRow As DataRow) As Boolean
        ' Water conversion also needs transducer depth and datum elevation. Because it requires
        ' the pressure check first, a row without constants never gets as far as asking for water
        ' constants.
        Return HasGeokonTransducerAPressure(eddRow) AndAlso WaterConstantsAvalaible(Me.GetLoggerId(eddRow).ToString, "TRANSDUCER_A")
    End Function

    Public Function HasGeokonTransducerB(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_b") AndAlso HasGeokonTransducerSeries(Me.GetLoggerId(eddRow).ToString(), "TRANSDUCER_B")
    End Function

    Public Function HasGeokonTransducerBTemp(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_b_temp")
    End Function

    Public Function HasGeokonTransducerBPressure(ByVal eddRow As DataRow) As Boolean
        Return HasGeokonTransducerB(eddRow) AndAlso HasGeokonTransducerBTemp(eddRow) AndAlso PressureConstantsAvalaible(GetLoggerId(eddRow).ToString, "TRANSDUCER_B")
    End Function

    Public Function HasGeokonTransducerBWater(ByVal eddRow As DataRow) As Boolean
        Return HasGeokonTransducerBPressure(eddRow) AndAlso WaterConstantsAvalaible(Me.GetLoggerId(eddRow).ToString, "TRANSDUCER_B")
    End Function

    Public Function HasGeokonTransducerC(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_c") AndAlso HasGeokonTransducerSeries(Me.GetLoggerId(eddRow).ToString(), "TRANSDUCER_C")
    End Function

    Public Function HasGeokonTransducerCTemp(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_c_temp")
    End Function

    Public Function HasGeokonTransducerCPressure(ByVal eddRow As DataRow) As Boolean
        ' Same rule as transducers A and B: reading, temperature and constants must all be
        ' present.
        If HasGeokonTransducerC(eddRow) AndAlso HasGeokonTransducerCTemp(eddRow) AndAlso PressureConstantsAvalaible(GetLoggerId(eddRow).ToString, "TRANSDUCER_C") Then Return True
        Return False
    End Function

    Public Function HasGeokonTransducerCWater(ByVal eddRow As DataRow) As Boolean
        ' When the condition is false, execution reaches End Function and the Boolean result keeps
        ' its default, False.
        If HasGeokonTransducerCPressure(eddRow) AndAlso WaterConstantsAvalaible(Me.GetLoggerId(eddRow).ToString, "TRANSDUCER_C") Then Return True
    End Function

    Public Function HasGeokonTransducerD(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_d") AndAlso HasGeokonTransducerSeries(Me.GetLoggerId(eddRow).ToString(), "TRANSDUCER_D")
    End Function

    Public Function HasGeokonTransducerDTemp(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_transducer_d_temp")
    End Function

    Public Function HasGeokonTransducerDPressure(ByVal eddRow As DataRow) As Boolean
        ' Same rule as the other transducers. If the condition is false, the function returns the
        ' Boolean default, False.
        If Me.HasGeokonTransducerD(eddRow) AndAlso Me.HasGeokonTransducerDTemp(eddRow) AndAlso
            PressureConstantsAvalaible(Me.GetLoggerId(eddRow).ToString, "TRANSDUCER_D") Then Return True
    End Function

    Public Function HasGeokonTransducerDWater(ByVal eddRow As DataRow) As Boolean
        Return HasGeokonTransducerDPressure(eddRow) AndAlso WaterConstantsAvalaible(Me.GetLoggerId(eddRow).ToString, "TRANSDUCER_D")
    End Function

    Private Function HasGeokonTransducerSeries(ByVal loggerId As String, ByVal seriesName As String) As Boolean
        ' The cache key joins logger id and series name, for example "12_TRANSDUCER_A". Both True
        ' and False results are stored, so each pair is checked only once until the dictionary is
        ' cleared elsewhere.
        If Me.transducerSeries.ContainsKey(loggerId & "_" & seriesName) Then
            Return Me.transducerSeries(loggerId & "_" & seriesName)
        End If
        Dim foundSerie As Boolean = False
        If Efd.package.Connection IsNot Nothing Then
            Efd.package.Connection.Open()
            Dim cmd = Efd.package.Connection.CreateCommand
            cmd.CommandText = "Select logger_series_id from dt_logger_series where series_name=@series_name and logger_id= @logger_id"
            Dim prm = cmd.CreateParameter
            ' The logger id is sent as an Int64 parameter, so the string passed in must be numeric
            ' for the database comparison to match.
            prm.DbType = DbType.Int64
            prm.ParameterName = "@logger_id"
            prm.Value = loggerId
            cmd.Parameters.Add(prm)
            prm = cmd.CreateParameter
            prm.DbType = DbType.String
            prm.ParameterName = "@series_name"
            prm.Value = seriesName.ToString
            cmd.Parameters.Add(prm)
            Dim val = cmd.ExecuteScalar()
            Efd.package.Connection.Close()
            ' ExecuteScalar gives Nothing when no row matches and DBNull when logger_series_id is
            ' null. Both count as "not found".
            foundSerie = Not (val Is Nothing OrElse val Is DBNull.Value)
        End If

        If Not foundSerie AndAlso Efd.package.Tables.Contains("dt_logger_series") Then
            ' The in-memory fallback compares logger_id without quotes, as a number, unlike the
            ' quoted comparison in GetConstants.
            Dim drs = Efd.package.Tables("dt_logger_series").Select(String.Format("series_name='{0}' and logger_id= {1}", seriesName, loggerId))
            If drs.Length > 0 Then foundSerie = True
        End If
        Me.transducerSeries.Add(loggerId & "_" & seriesName, foundSerie)
        ' Assigning to the function name sets the value that is returned when End Function is
        ' reached.
        HasGeokonTransducerSeries = foundSerie
    End Function

    Private Function PressureConstantsAvalaibleByCode(ByVal dataloggerCode As String, ByVal transducer As String) As Boolean
        ' An empty id makes GetConstants rely on the logger_code match in the format definition's
        ' table. Switching between id-based and code-based calls changes the id/code pair and
        ' therefore flushes the constants cache.
        Return GetConstants(String.Empty, transducer, dataloggerCode) IsNot Nothing
    End Function

    Private Function PressureConstantsAvalaible(ByVal dataloggerId As String, ByVal transducer As String) As Boolean
        Return GetConstants(dataloggerId, transducer, String.Empty) IsNot Nothing
    End Function

    Private Function WaterConstantsAvalaibleByCode(ByVal dataloggerCode As String, ByVal transducer As String) As Boolean
        Dim constantValues = GetConstants(String.Empty, transducer, dataloggerCode)
        ' Water availability needs both a constants record and waterConstFound. Called right after
        ' the pressure check with the same arguments, it is served from the cache.
        Return (constantValues IsNot Nothing AndAlso constantValues.waterConstFound)
    End Function

    Private Function WaterConstantsAvalaible(ByVal dataloggerId As String, ByVal transducer As String) As Boolean
        Dim constantValues = GetConstants(dataloggerId, transducer, String.Empty)
        Return (constantValues IsNot Nothing AndAlso constantValues.waterConstFound)
    End Function

    Private Sub GeokonEDPDataLoaded(ByVal eddTable As EddTable)
        ' Walks every imported row and attaches missing-constants and missing-water-constants
        ' errors to each transducer column that holds a reading. Availability flags are recomputed
        ' when a row has a datalogger_id and are carried over to following rows that have none.
        Dim currentLoggerCode As String = String.Empty
        Dim currentLoggerId As String = String.Empty
        Dim loggerId As String = String.Empty
        Dim ATransducerAvalaible As Boolean = False
        Dim BTransducerAvalaible As Boolean = False
        Dim CTransducerAvalaible As Boolean = False
        Dim DTransducerAvalaible As Boolean = False
        Dim AWaterAvalaible As Boolean = False
        Dim BWaterAvalaible As Boolean = False
        Dim CWaterAvalaible As Boolean = False
        Dim DWaterAvalaible As Boolean = False

        Dim dcTran_w_pressure As DataColumn = eddTable.Columns("pressure_transducer_a")
        Dim dcTran_w_pressure_b As DataColumn = eddTable.Columns("pressure_transducer_b")
        Dim dcTran_w_pressure_c As DataColumn = eddTable.Columns("pressure_transducer_c")
        Dim dcTran_w_pressure_d As DataColumn = eddTable.Columns("pressure_transducer_d")

        ' The caches are cleared before and after the pass, so a new load never reuses constants
        ' or ids from an earlier file or from lookup tables edited since then.
        loggerIds.Clear()
        seriesIds.Clear()
        retrievedConstantValues.Clear()
        For Each dr As DataRow In eddTable.Rows
            ' Comment rows carry no readings and are skipped before any lookup or error.
            If Efd.IsCommentRow(dr) Then Continue For
            If Not dr.IsNull("datalogger_id") AndAlso dr("datalogger_id").ToString <> currentLoggerCode Then
                'Check if constant values are available
                loggerId = GetGenericLoggerId(dr, "datalogger_id", String.Empty, True)
                If loggerId IsNot Nothing AndAlso Not String.IsNullOrEmpty(loggerId) Then
                    ATransducerAvalaible = PressureConstantsAvalaible(loggerId, "TRANSDUCER_A")
                    AWaterAvalaible = WaterConstantsAvalaible(loggerId, "TRANSDUCER_A")

                    BTransducerAvalaible = PressureConstantsAvalaible(loggerId, "TRANSDUCER_B")
                    BWaterAvalaible = WaterConstantsAvalaible(loggerId, "TRANSDUCER_B")

                    CTransducerAvalaible = PressureConstantsAvalaible(loggerId, "TRANSDUCER_C")
                    CWaterAvalaible = WaterConstantsAvalaible(loggerId, "TRANSDUCER_C")

                    DTransducerAvalaible = PressureConstantsAvalaible(loggerId, "TRANSDUCER_D")
                    DWaterAvalaible = WaterConstantsAvalaible(loggerId, "TRANSDUCER_D")
                Else
                    If Not dr.IsNull("datalogger_id") Then
                        ATransducerAvalaible = PressureConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_A")
                        AWaterAvalaible = WaterConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_A")

                        BTransducerAvalaible = PressureConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_B")
                        BWaterAvalaible = WaterConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_B")

                        CTransducerAvalaible = PressureConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_C")
                        CWaterAvalaible = WaterConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_C")

                        DTransducerAvalaible = PressureConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_D")
                        DWaterAvalaible = WaterConstantsAvalaibleByCode(dr("datalogger_id").ToString(), "TRANSDUCER_D")
                    Else
                        ATransducerAvalaible = Not (BTransducerAvalaible = CTransducerAvalaible = DTransducerAvalaible = AWaterAvalaible = BWaterAvalaible = CWaterAvalaible = DWaterAvalaible)
                    End If
                End If
            End If

            ' Errors are added only for columns that exist and hold a value in this row. Both
            ' errors can land on the same cell, and a missing-constants error always comes with
            ' the water error, because water availability requires constants.
            If dr.Table.Columns.Contains("pressure_transducer_a") AndAlso
                Not dr.IsNull("pressure_transducer_a") Then
                If Not ATransducerAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure, EddErrors.DataLoggerMissingConstantValues)
                End If
                If Not AWaterAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure, EddErrors.DataLoggerMissingWaterConstantValues)
                End If
            End If
            If dr.Table.Columns.Contains("pressure_transducer_b") AndAlso
                Not dr.IsNull("pressure_transducer_b") Then
                If Not BTransducerAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_b, EddErrors.DataLoggerMissingConstantValues)
                End If
                If Not BWaterAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_b, EddErrors.DataLoggerMissingWaterConstantValues)
                End If
            End If
            If dr.Table.Columns.Contains("pressure_transducer_c") AndAlso
                Not dr.IsNull("pressure_transducer_c") Then
                If Not CTransducerAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_c, EddErrors.DataLoggerMissingConstantValues)
                End If
                If Not CWaterAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_c, EddErrors.DataLoggerMissingWaterConstantValues)
                End If
            End If
            If dr.Table.Columns.Contains("pressure_transducer_d") AndAlso
                Not dr.IsNull("pressure_transducer_d") Then
                If Not DTransducerAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_d, EddErrors.DataLoggerMissingConstantValues)
                End If
                If Not DWaterAvalaible Then
                    MyBase.AddError(dr, dcTran_w_pressure_d, EddErrors.DataLoggerMissingWaterConstantValues)
                End If
            End If
        Next
        loggerIds.Clear()
        seriesIds.Clear()
        retrievedConstantValues.Clear()
    End Sub

    Private Function LoadGA2000(filename As String, efd As SyreRa.EDP.EddFormatDefinition) As Boolean
        ' The import runs only in EDGE mode. When the target table has a task_code column, the
        ' user must pick or create a task, and cancelling returns False before anything is
        ' imported.
        Dim ret = False
        If Not Me.IsEdge Then
            Return ret
        End If
        Dim t = CType(efd.Tables(TABLE_LANDTEC_GA2000), SyreRa.EDP.EddTable)
        Dim res As GA2000Result
        If t IsNot Nothing Then
            Dim task_code As String = String.Empty
            If t.Columns.Contains("task_code") Then
                Dim form = CType(SyreRa.EDGE.Forms.Main.GetInstance, SyreRa.EDGE.Forms.Main)
                If form IsNot Nothing Then
                    Dim t2 = TaskHelper.SelectOrCreate(
                        form.GetFormat(),
                        True,
                        My.Resources.Resources.CreateSelectTask,
                        True,
                        form.GetTaskChooser().GetTasks())
                    If t2 Is Nothing Then
                        Return ret
                    End If
                    task_code = CStr(t2.TaskCode)
                End If
            End If
            ' The chosen task code, or an empty string when the table has no task_code column, is
            ' passed to ImportGA2000.
            res = ImportGA2000(filename, efd, TABLE_LANDTEC_GA2000, task_code)
        End If
        ret = res.ImportResult
        ' Unit flags from the import result are reported to the user as notices and do not change
        ' the returned success value.
        If res.NewUnitSet Then
            SyreRa.EDGE.Forms.Main.GetInstance.GetIntelligentBar.AddLine("New units have been set from new file overriding previously unset units")
        End If
        If res.OldUnitExists Then
            SyreRa.EDGE.Forms.Main.GetInstance.GetIntelligentBar.AddLine("Some old units have been retained due to new file not having a unit in that position")
        End If

        Return ret
    End Function

    'Returning column indices for columns
    Private Function GA5000ImportColumns(columnNames As String()) As List(Of Integer)
        ' Returns the indexes of the input columns to keep: ID, DATE, any name listed in
        ' rt_soil_gas_param_type.logger_column, and INTERNAL FLOW when FLOW POD is configured. For
        ' example, ["ID","DATE","CH4","PRESSURE"] with only CH4 configured gives [0,1,2]. Name
        ' matching is exact and case-sensitive.
        Dim columns As New List(Of Integer)
        Dim paramColumns As New List(Of String) 'List of column names
        If Efd.package.Tables.Contains("rt_soil_gas_param_type") Then
            If Efd.package.Tables("rt_soil_gas_param_type").Columns.Contains("logger_column") Then
                For Each dr As DataRow In Efd.package.Tables("rt_soil_gas_param_type").Rows
                    If Not dr.IsNull("logger_column") AndAlso dr("logger_column").ToString.Length > 0 Then
                        paramColumns.Add(dr("logger_column").ToString)
                    End If
                Next
            End If
        End If

        For x As Integer = 0 To columnNames.Length - 1
            ' Or evaluates every operand, which is harmless here because each one is a
            ' side-effect-free comparison.
            If columnNames(x).Equals("ID") Or columnNames(x).Equals("DATE") Or paramColumns.Contains(columnNames(x)) Or
                (columnNames(x).Equals("INTERNAL FLOW") AndAlso paramColumns.Contains("FLOW POD")) Then
                columns.Add(x)
            End If
        Next
        Return columns
    End Function

    'Returning column indices for columns
    Private Function GA2000ImportColumns(columnNames As String()) As List(Of Integer)
        ' Same selection as the wider variant but without mapping INTERNAL FLOW to FLOW POD.
        ' Missing lookup tables leave only ID and DATE.
        Dim columns As New List(Of Integer)
        Dim paramColumns As New List(Of String) 'List of column names
        If Efd.package.Tables.Contains("rt_soil_gas_param_type") Then
            If Efd.package.Tables("rt_soil_gas_param_type").Columns.Contains("logger_column") Then
                For Each dr As DataRow In Efd.package.Tables("rt_soil_gas_param_type").Rows
                    If Not dr.IsNull("logger_column") AndAlso dr("logger_column").ToString.Length > 0 Then
                        paramColumns.Add(dr("logger_column").ToString)
                    End If
                Next
            End If
        End If

        For x As Integer = 0 To columnNames.Length - 1
            If columnNames(x).Equals("ID") Or columnNames(x).Equals("DATE") Or paramColumns.Contains(columnNames(x)) Then
                columns.Add(x)
            End If
        Next
        Return columns
    End Function

    Public Function GetDate(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim dt As DateTime
        ' DATE is parsed with the current culture. An unparseable or empty value becomes the
        ' current time, and "g" formats the result as a culture-dependent short date and time.
        If Not DateTime.TryParse(eddRow("DATE").ToString, dt) Then
            dt = DateTime.Now
        End If
        Return dt.ToString("g")
    End Function

    Public Function GetEquipmentSerialNumber(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Dim serial As String = String.Empty
        If Not eddRow.IsNull("Model_Serial") Then
            ' Model_Serial is expected to be comma-separated, with "Serial No" as the third field
            ' and the serial as the fourth. For example, "Model, X, Serial No, 12345" gives
            ' "12345". Any other layout gives an empty string.
            Dim a = eddRow("Model_Serial").ToString.Split(","c)
            If a.Length > 3 AndAlso a(2).Trim.Equals("Serial No") Then
                serial = a(3).Trim
            End If
        End If
        Return serial
    End Function


    Public Function GetParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal code As String) As String
        ' Only the most recent code is memoized, so repeated calls for the same code return
        ' lastValue without checking the row or targetRow again. Alternating codes, such as CH4
        ' then CO2, repeat the lookup each time.
        If lastCode.Equals(code) Then
            Return lastValue
        End If
        lastCode = code
        lastValue = String.Empty
        ' Lookups prefer the format definition's package tables. Without a definition, they fall
        ' back to the DataSet that owns targetRow, and they return an empty string when targetRow
        ' is Nothing.
        If Me.Efd IsNot Nothing Then
            If Efd.package.Tables.Contains("rt_soil_gas_param_type") Then
                If Efd.package.Tables("rt_soil_gas_param_type").Columns.Contains("logger_column") Then
                    ' Builds a filter such as "[logger_column] = 'CH4'" and takes param_code from
                    ' the first matching row.
                    Dim lrow() As DataRow = Efd.package.Tables("rt_soil_gas_param_type").Select(String.Format("[{0}] = '{1}'", "logger_column", code))
                    If lrow.Length > 0 Then lastValue = lrow(0)("param_code").ToString
                End If
            End If
        Else
            If targetRow IsNot Nothing Then
                If targetRow.Table.DataSet.Tables.Contains("rt_soil_gas_param_type") Then
                    If targetRow.Table.DataSet.Tables("rt_soil_gas_param_type").Columns.Contains("logger_column") Then
                        Dim lrow() = targetRow.Table.DataSet.Tables("rt_soil_gas_param_type").Select(String.Format("[{0}] = '{1}'", "logger_column", code))
                        If lrow.Length > 0 Then lastValue = lrow(0)("param_code").ToString
                    End If
                End If
            End If
        End If
        Return lastValue
    End Function

    Public Function HasCH4Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        ' The unit for a column is captured once, on the first call, and reused for every later
        ' row.
        If Not units.ContainsKey("CH4") Then
            StoreUnit(eddRow, "CH4")
        End If
        ' When CHOSEN 1 has a value, the CH4 cell is cleared in the row itself, and the answer
        ' depends only on whether CH4 maps to a parameter code. The other gas readings instead
        ' require CHOSEN 1 to be empty.
        If Not eddRow.IsNull("CHOSEN 1") Then
            eddRow("CH4") = DBNull.Value
            Return GetParamCode(eddRow, Nothing, "CH4").Length > 0
        End If
        Return (Not eddRow.IsNull("CH4") AndAlso eddRow("CH4").ToString.Length > 0 AndAlso
            GetParamCode(eddRow, targetRow, "CH4").Length > 0)
    End Function

    Public Function GetCH4ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CH4")
    End Function

    Public Function GetCH4Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' Returns the unit stored by StoreUnit when the matching Has...Reading ran, so this should
        ' follow that call.
        Return GetUnit("CH4")
    End Function

    Public Function HasCO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("CO2") Then
            StoreUnit(eddRow, "CO2")
        End If
        ' A CO2 reading counts only when CHOSEN 1 is empty, the cell is non-empty and CO2 maps to
        ' a parameter code.
        Return (eddRow.IsNull("CHOSEN 1") AndAlso Not eddRow.IsNull("CO2") AndAlso eddRow("CO2").ToString.Length > 0 AndAlso
            GetParamCode(eddRow, targetRow, "CO2").Length > 0)
    End Function

    Public Function GetCO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CO2")
    End Function

    Public Function GetCO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("CO2")
    End Function

    Public Function HasO2Reading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("O2") Then
            StoreUnit(eddRow, "O2")
        End If
        ' Same rule as CO2: CHOSEN 1 must be empty, the O2 cell non-empty, and O2 mapped to a
        ' parameter code.
        Return (eddRow.IsNull("CHOSEN 1") AndAlso Not eddRow.IsNull("O2") AndAlso eddRow("O2").ToString.Length > 0 AndAlso
            GetParamCode(eddRow, targetRow, "O2").Length > 0)
    End Function

    Public Function GetO2ParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "O2")
    End Function

    Public Function GetO2Unit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("O2")
    End Function

    Public Function HasBALANCEReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("BALANCE") Then
            StoreUnit(eddRow, "BALANCE")
        End If
        ' Same rule for BALANCE, looked up under its column name as logger_column.
        Return (eddRow.IsNull("CHOSEN 1") AndAlso Not eddRow.IsNull("BALANCE") AndAlso eddRow("BALANCE").ToString.Length > 0 AndAlso
            GetParamCode(eddRow, targetRow, "BALANCE").Length > 0)
    End Function

    Public Function GetBALANCEParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "BALANCE")
    End Function

    Public Function GetBALANCEUnit(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetUnit("BALANCE")
    End Function

    Public Function HasCH4LELReading(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        If Not units.ContainsKey("CH4 %LEL") Then
            StoreUnit(eddRow, "CH4 %LEL")
        End If
        ' The column name includes a space and a percent sign, and that exact text is the key used
        ' for the unit and the parameter-code lookup.
        Return (eddRow.IsNull("CHOSEN 1") AndAlso Not eddRow.IsNull("CH4 %LEL") AndAlso eddRow("CH4 %LEL").ToString.Length > 0 AndAlso
            GetParamCode(eddRow, targetRow, "CH4 %LEL").Length > 0)
    End Function

    Public Function GetCH4LELParamCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        Return GetParamCode(eddRow, targetRow, "CH4 %LEL")
    End Function

End Class
