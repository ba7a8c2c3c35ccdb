' Resolves and caches database ids for chain-of-custody (COC) records, their method analyte groups
' (MAG), MAG members and MAG containers while EDD dataset rows are processed, and supplies the
' field-presence predicates used by the survey forms. Two bulk loaders read the existing ids for
' the COC numbers already in the analysis and bottle tables into string-keyed dictionaries. The
' Get/Find/Create methods build keys of the same dash-joined shape from a row and check those
' dictionaries first, then the package tables, then the database, and allocate a new id only when
' asked to create. Lookups are chained: a MAG id needs the COC id and sample id, and member and
' container ids need the MAG id, so a -1 from an earlier miss is carried into the dependent keys.
' A column-change handler rebuilds sys_sample_code from survey fields, and the Has* functions
' report whether a column is filled, some also requiring IsLocationParameter or
' IsLocationParameter_Sub.
Imports System.Text
Imports SyreRa.Common.Collections
Imports Infragistics.Win
Imports System.Text.RegularExpressions
Imports SyreRa.Common
Imports SyreRa.Common.Data
Imports log4net
Imports SyreRa.EDGE
Imports SyreRa.EDP
Imports SyreRa.EDGE.GenericForms
Imports SyreRa.EDGE.Extra

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Replaces both caches with new empty dictionaries and then loads them from the database for
    ''' the distinct COC ids in COC_Analysis_v1. The key shapes match the ones GetCOCMagId and
    ''' CreateCOCMagMemberId build, so ids already stored can be found by key.
    ''' </summary>
    Public Sub GenerateCOCAnalysisDataCache()
        _cocMagIdsCache = New Dictionary(Of String, Integer)
        _cocMagMembersIdsCache = New Dictionary(Of String, Integer)

        Dim qrys As New Text.StringBuilder
        Dim cocIds As New List(Of Integer)

        ' GetCOCId is called without create, so a chain_of_custody value that is missing from both
        ' the package and the database is logged once and cached as -1, and the next line drops
        ' that -1.
        For Each cr As DataRow In CType(Efd, DataSet).Tables("COC_Analysis_v1").Rows
            Dim cocid As Integer = GetCOCId(cr)
            If cocid < 0 OrElse cocIds.Contains(cocid) Then
                Continue For
            End If
            cocIds.Add(cocid)
        Next

        If cocIds.Count > 0 Then
            ' With ids 5 and 9 the loop produces " and chain_of_custody_id IN (5, 9, ", and the
            ' Remove below strips the trailing ", " before ")" is appended.
            qrys.Append(" and chain_of_custody_id IN (")

            For Each id As Integer In cocIds
                qrys.Append(id.ToString & ", ")
            Next

            qrys.Remove(qrys.Length - 2, 2)
            qrys.Append(")")
        End If

        ' qrys is empty only when no COC id resolved. In that case no query runs and both caches
        ' stay empty, instead of loading every row for the facility.
        If qrys.Length > 0 Then
            Dim key As String = String.Empty
            Dim query As String = String.Empty

            'COC_MAG id cache 

            query = String.Format("select chain_of_custody_id, sample_id, method_analyte_group_code, spm_contract_mag_id, " & _
                                  "chain_of_custody_mag_id from dt_chain_of_custody_mag where facility_id={0} {1}", _
                                  Efd.package.Connection.FacilityId, qrys.ToString)
            Efd.package.Connection.Open()
            Using reader As IDataReader = Efd.package.Connection.OpenReader(query)
                If Not reader Is Nothing Then
                    While reader.Read
                        ' Builds the key as COC id, sample id, group code and contract MAG id,
                        ' with NULLs turned into empty text. For example 12, 34, NULL, NULL gives
                        ' "12-34--", which is also what GetCOCMagId produces, because
                        ' DBNull.ToString is empty there.
                        key = String.Format("{0}-{1}-{2}-{3}", reader.GetInt32(0).ToString, reader.GetInt32(1).ToString, _
                                            If(reader.IsDBNull(2), String.Empty, reader.GetString(2)), _
                                            If(reader.IsDBNull(3), String.Empty, reader.GetInt32(3)))

                        ' Dictionary.Add throws if two database rows produce the same key, so the
                        ' key columns must be unique per facility and COC.
                        _cocMagIdsCache.Add(key, reader.GetInt32(4))
                    End While
                End If

            End Using

            'COC_MAG_MEMBER id cache

            query = String.Format("select chain_of_custody_id, chain_of_custody_mag_id, cas_rn, analytic_method, total_or_dissolved, " & _
                                  "spm_contract_method_id, chain_of_custody_mag_member_id from dt_chain_of_custody_mag_member " & _
                                  "where facility_id={0} {1}", Efd.package.Connection.FacilityId, qrys.ToString)

            Connection.Open()
            Using reader As IDataReader = Connection.OpenReader(query)
                If Not reader Is Nothing Then
                    While reader.Read
                        ' The member key is COC id, MAG id, cas_rn, analytic_method,
                        ' total_or_dissolved and contract method id, in the order
                        ' CreateCOCMagMemberId uses. cas_rn is read with GetString without a null
                        ' check, so a NULL in that column makes the read throw.
                        key = String.Format("{0}-{1}-{2}-{3}-{4}-{5}", reader.GetInt32(0).ToString, reader.GetInt32(1).ToString, _
                                            reader.GetString(2), If(reader.IsDBNull(3), String.Empty, reader.GetString(3)), _
                                            If(reader.IsDBNull(4), String.Empty, reader.GetString(4)), _
                                            If(reader.IsDBNull(5), String.Empty, reader.GetInt32(5).ToString))
                        _cocMagMembersIdsCache.Add(key, reader.GetInt32(6))
                    End While
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the container cache for the distinct MAG ids found in the ContractMagSPM_Bottles
    ''' rows. Rows that Efd.IsCommentRow flags are skipped.
    ''' </summary>
    Public Sub GenerateCOCMagContCache()
        _cocMagContIdsCache = New Dictionary(Of String, Integer)
        Dim qrys As New Text.StringBuilder
        Dim cocMagIds As New List(Of Integer)

        For Each cr As DataRow In CType(Efd, DataSet).Tables("ContractMagSPM_Bottles").Rows
            If Efd.IsCommentRow(cr) Then
                Continue For
            End If

            ' This lookup runs without create, yet it can still open the database and cache -1
            ' entries in the COC, sample and MAG caches as a side effect.
            Dim cocMagid As Integer = GetCOCMagId(cr)

            If cocMagid < 0 OrElse cocMagIds.Contains(cocMagid) Then
                Continue For
            End If
            cocMagIds.Add(cocMagid)
        Next

        If cocMagIds.Count > 0 Then
            qrys.Append(" and chain_of_custody_mag_id IN (")

            For Each id As Integer In cocMagIds
                qrys.Append(id.ToString & ", ")
            Next

            qrys.Remove(qrys.Length - 2, 2)
            qrys.Append(")")
        End If

        If qrys.Length > 0 Then
            Dim query As String = String.Format("select chain_of_custody_mag_id, container_code, max_turnaround_days, " & _
                                                "filtered, preservative, chain_of_custody_mag_cont_id from dt_chain_of_custody_mag_cont " & _
                                                "where facility_id={0} {1}", Connection.FacilityId, qrys.ToString)

            Connection.Open()
            Using reader As IDataReader = Connection.OpenReader(query)
                If Not reader Is Nothing Then
                    While reader.Read

                        ' Builds the key as MAG id, container_code, max_turnaround_days, filtered
                        ' and preservative, matching CreateCOCMagContId. For example 501, "AG1L",
                        ' "14", "Y", "HCl" gives "501-AG1L-14-Y-HCl". container_code has no null
                        ' check, so it must be non-null.
                        Dim key As String = String.Format("{0}-{1}-{2}-{3}-{4}", reader.GetInt32(0).ToString(),
                                                          reader.GetString(1).ToString(),
                                                          If(reader.IsDBNull(2), String.Empty, reader.GetString(2)),
                                                          If(reader.IsDBNull(3), String.Empty, reader.GetString(3)),
                                                          If(reader.IsDBNull(4), String.Empty, reader.GetString(4)))

                        _cocMagContIdsCache.Add(key, reader.GetInt32(5))

                    End While
                End If
            End Using
        End If
    End Sub

    Function GetCreateCOCId(ByVal eddRow As DataRow) As Integer
        Return GetCOCId(eddRow, True)
    End Function

    Function GetCOCId(ByVal eddRow As DataRow) As Integer
        Return GetCOCId(eddRow, False)
    End Function

    ''' <summary>
    ''' Resolves a COC id from the chain_of_custody text in this order: the cache, the package's
    ''' dt_chain_of_custody table, a database query, and finally a new id when create is True. A
    ''' miss without create is remembered as -1.
    ''' </summary>
    Function GetCOCId(ByVal eddRow As DataRow, ByVal create As Boolean) As Integer
        Dim key As String = eddRow("chain_of_custody").ToString

        ' A cached -1 from an earlier failed lookup is removed only on the create path, so this
        ' call can search again and allocate an id. A real cached id is always kept.
        If create Then
            If _cocIdCache.ContainsKey(key) AndAlso _cocIdCache(key) = -1 Then
                _cocIdCache.Remove(key)
            End If
        End If

        If Not _cocIdCache.ContainsKey(key) Then
            ' Rows from the COC_v1 table skip the package table and go straight to the database.
            ' The Select filter doubles apostrophes, so O'Neil becomes 'O''Neil'.
            If eddRow.Table.TableName <> "COC_v1" Then
                Dim r() As DataRow = CType( _
                    Efd.package, DataSet).Tables("dt_chain_of_custody").Select( _
                    String.Format("facility_id={0} and chain_of_custody='{1}'", _
                    Efd.package.Connection.FacilityId, eddRow("chain_of_custody").ToString.Replace("'", "''")))

                If r.Length > 0 Then
                    _cocIdCache.Add(key, CInt(r(0)("chain_of_custody_id")))
                End If
            End If

            If Not _cocIdCache.ContainsKey(key) Then

                ' A parameterised scalar query, with the connection closed as soon as it returns.
                Efd.package.Connection.Open()
                Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand
                cmd.CommandText = "select chain_of_custody_id from dt_chain_of_custody where facility_id=@facility_id and chain_of_custody=@chain_of_custody"
                Dim p As IDbDataParameter = cmd.CreateParameter
                p.DbType = DbType.Int64
                p.ParameterName = "@facility_id"
                p.Value = Efd.package.Connection.FacilityId
                cmd.Parameters.Add(p)
                p = cmd.CreateParameter
                p.DbType = DbType.String
                p.ParameterName = "@chain_of_custody"
                p.Value = eddRow("chain_of_custody")
                cmd.Parameters.Add(p)
                Dim l As Object = cmd.ExecuteScalar
                Efd.package.Connection.Close()

                If Not l Is Nothing AndAlso l IsNot DBNull.Value Then
                    _cocIdCache.Add(key, CInt(l))
                ElseIf create Then
                    _cocIdCache.Add(key, Efd.package.Connection.NewId(Connection.Ids.CHAIN_OF_CUSTODY))
                Else
                    ' After this, every later non-create call for the same key returns -1 from the
                    ' cache, without querying again or logging again.
                    _cocIdCache.Add(key, -1)
                    _Log.Error("Unable to find chain_of_custody_id for " & key.ToString)
                End If
            End If
        End If

        Return _cocIdCache(key)

    End Function


    ''' <summary>
    ''' Finds the sample id based on "qc_sys_sample_code" from table "dt_sample"
    ''' </summary>
    ''' <param name="eddRow">row with Location and Parameter data</param>
    ''' <returns>sample id or -1 if no id found</returns>
    ''' <remarks>Does not need to be created; but used in "_sampleIdCache" dictionary</remarks>
    Public Function FindQCSampleId(ByVal eddRow As DataRow) As Integer
        ' The key comes from qc_sys_sample_code but is stored in _sampleIdCache, which
        ' FindSampleId also uses, so a QC code and a sys_sample_code with the same text share one
        ' entry. The lookup tries the database first and then the package table. It never creates
        ' an id.
        Dim key As String = eddRow("qc_sys_sample_code").ToString()

        If Not _sampleIdCache.ContainsKey(key) Then
            'Try a trip to the database file
            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand
            cmd.CommandText = "select sample_id from dt_sample where facility_id=@facility_id and sys_sample_code=@sys_sample_code"
            Dim p As IDbDataParameter = cmd.CreateParameter
            p.DbType = DbType.Int64
            p.ParameterName = "@facility_id"
            p.Value = Efd.package.Connection.FacilityId
            cmd.Parameters.Add(p)
            p = cmd.CreateParameter
            p.DbType = DbType.String
            p.ParameterName = "@sys_sample_code"
            p.Value = key
            cmd.Parameters.Add(p)
            Dim l As Object = cmd.ExecuteScalar
            Efd.package.Connection.Close()
            If Not l Is Nothing AndAlso l IsNot DBNull.Value Then
                _sampleIdCache.Add(key, CInt(l))
            Else
                ' The package table is searched only if it exists; otherwise the miss is cached as
                ' -1 directly.
                If (CType(Efd.package, DataSet).Tables.Contains("dt_sample")) Then
                    Dim r() As DataRow = CType( _
                            Efd.package, DataSet).Tables( _
                            "dt_sample").Select(String.Format("facility_id={0} and sys_sample_code='{1}'", _
                            Efd.package.Connection.FacilityId, key.ToString.Replace("'", "''")))

                    If r.Length > 0 Then
                        _sampleIdCache.Add(key, CInt(r(0)("sample_id")))
                    Else
                        _sampleIdCache.Add(key, -1)
                    End If
                Else
                    _sampleIdCache.Add(key, -1)
                End If

            End If
        End If

        Return _sampleIdCache(key)
    End Function

    ''' <summary>
    ''' Same lookup as FindQCSampleId, keyed on sys_sample_code: database first, then package
    ''' dt_sample, with -1 cached silently on a miss.
    ''' </summary>
    Public Function FindSampleId(ByVal eddRow As DataRow) As Integer
        Dim Key As String = eddRow("sys_sample_code").ToString()

        If Not _sampleIdCache.ContainsKey(Key) Then
            'Try a trip to the database file
            Efd.package.Connection.Open()
            Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand
            cmd.CommandText = "select sample_id from dt_sample where facility_id=@facility_id and sys_sample_code=@sys_sample_code"
            Dim p As IDbDataParameter = cmd.CreateParameter
            p.DbType = DbType.Int64
            p.ParameterName = "@facility_id"
            p.Value = Efd.package.Connection.FacilityId
            cmd.Parameters.Add(p)
            p = cmd.CreateParameter
            p.DbType = DbType.String
            p.ParameterName = "@sys_sample_code"
            p.Value = Key
            cmd.Parameters.Add(p)
            Dim l As Object = cmd.ExecuteScalar
            Efd.package.Connection.Close()
            If Not l Is Nothing AndAlso l IsNot DBNull.Value Then
                _sampleIdCache.Add(Key, CInt(l))
            Else
                If CType(Efd.package, DataSet).Tables.Contains("dt_sample") Then
                    Dim r() As DataRow = CType( _
                            Efd.package, DataSet).Tables( _
                            "dt_sample").Select(String.Format("facility_id={0} and sys_sample_code='{1}'", _
                            Efd.package.Connection.FacilityId, eddRow("sys_sample_code").ToString.Replace("'", "''")))

                    If r.Length > 0 Then
                        _sampleIdCache.Add(Key, CInt(r(0)("sample_id")))
                    Else
                        _sampleIdCache.Add(Key, -1)
                    End If
                Else
                    _sampleIdCache.Add(Key, -1)
                End If

            End If
        End If

        Return _sampleIdCache(Key)
    End Function

    Function GetCreateCOCMagId(ByVal eddRow As DataRow) As Integer
        Return GetCOCMagId(eddRow, True)
    End Function

    Function GetCOCMagId(ByVal eddRow As DataRow) As Integer
        Return GetCOCMagId(eddRow, False)
    End Function

    ''' <summary>
    ''' cocid and sampleid come from non-create lookups, so either can be -1 and still be used in
    ''' the key and the filters. For example COC 12, sample 34, group "VOC" and an empty contract id
    ''' give the key "12-34-VOC-".
    ''' </summary>
    Function GetCOCMagId(ByVal eddRow As DataRow, ByVal create As Boolean) As Integer
        Dim cocid As Integer = GetCOCId(eddRow)
        Dim sampleid As Integer = FindSampleId(eddRow)
        Dim method_analyte_group_code As String = eddRow("method_analyte_group_code").ToString
        Dim spm_contract_mag_id As String = eddRow("spm_contract_mag_id").ToString

        Dim key As String = String.Format("{0}-{1}-{2}-{3}", cocid, sampleid, method_analyte_group_code, spm_contract_mag_id)

        ' Same rule as GetCOCId: under create only a cached -1 is discarded, so the lookup and
        ' allocation run again.
        If create Then
            If CocMagIdsCache.ContainsKey(key) AndAlso CocMagIdsCache(key) = -1 Then
                CocMagIdsCache.Remove(key)
            End If
        End If

        If Not CocMagIdsCache.ContainsKey(key) Then
            'MagCodeString is used for "or method_analyte_group_code is null" clause on the select statement.
            'This allows search without the group to find the record is one exists
            Dim MagCodeString As String = If(String.IsNullOrEmpty(method_analyte_group_code), " or method_analyte_group_code is null", _
                                                                                              String.Empty)
            ' A non-empty contract MAG id is inserted unquoted, so the Select expression compares
            ' it as a number.
            Dim ContractMagString As String
            If String.IsNullOrEmpty(spm_contract_mag_id) Then
                ContractMagString = " and spm_contract_mag_id is null"
            Else
                ContractMagString = String.Format(" and spm_contract_mag_id={0}", spm_contract_mag_id)
            End If

            ' For example facility 3, COC 12, sample 34 and empty group and contract values give
            ' "facility_id=3 and chain_of_custody_id=12 and sample_id=34 and
            ' (method_analyte_group_code='' or method_analyte_group_code is null) and
            ' spm_contract_mag_id is null".
            Dim qry As String = String.Format("facility_id={0} and chain_of_custody_id={1} and sample_id={2} and (method_analyte_group_code='{3}'{4}){5}", _
                Efd.package.Connection.FacilityId, cocid, sampleid, method_analyte_group_code.Replace("'", "''"), MagCodeString, ContractMagString)

            Dim r() As DataRow = CType(Efd.package, DataSet).Tables("dt_chain_of_custody_mag").Select(qry)

            ' 0 marks "not found"; only a positive id from either source is accepted below.
            Dim cocMagid As Integer = 0

            If r.Length > 0 Then
                cocMagid = CInt(r(0)("chain_of_custody_mag_id"))
            Else
                Efd.package.Connection.Open()
                Dim cmd As IDbCommand = Efd.package.Connection.CreateCommand

                Dim contractMagString2 As String
                If String.IsNullOrEmpty(spm_contract_mag_id) Then
                    contractMagString2 = " and spm_contract_mag_id is null"
                Else
                    contractMagString2 = " and spm_contract_mag_id=@spm_contract_mag_id"
                End If

                ' The database fallback mirrors the package filter, but with parameters, including
                ' the optional null-group clause.
                cmd.CommandText = String.Format("select chain_of_custody_mag_id from dt_chain_of_custody_mag " & _
                    "where facility_id=@facility_id and sample_id=@sample_id and chain_of_custody_id=@chain_of_custody_id and (method_analyte_group_code=@group_code{0}){1}", MagCodeString, contractMagString2)
                Dim p As IDbDataParameter = cmd.CreateParameter
                p.DbType = DbType.Int64
                p.ParameterName = "@facility_id"
                p.Value = Efd.package.Connection.FacilityId.ToString
                cmd.Parameters.Add(p)
                p = cmd.CreateParameter
                p.DbType = DbType.Int64
                p.ParameterName = "@sample_id"
                p.Value = sampleid
                cmd.Parameters.Add(p)
                p = cmd.CreateParameter
                p.DbType = DbType.Int64
                p.ParameterName = "@chain_of_custody_id"
                p.Value = cocid
                cmd.Parameters.Add(p)
                p = cmd.CreateParameter
                p.DbType = DbType.String
                p.ParameterName = "@group_code"
                p.Value = method_analyte_group_code
                cmd.Parameters.Add(p)
                ' This parameter is added even when the command text uses "is null" instead.
                ' TryParse stores the parsed number, or 0 when the text isn't numeric.
                p = cmd.CreateParameter
                p.DbType = DbType.Int64
                p.ParameterName = "@spm_contract_mag_id"
                Long.TryParse(spm_contract_mag_id, p.Value)
                cmd.Parameters.Add(p)

                Dim res As Object = cmd.ExecuteScalar

                Efd.package.Connection.Close()
                If res > 0 Then
                    cocMagid = res
                End If
            End If

            ' With create, the new id is stored through the indexer because the key is absent.
            ' Without create, the miss is logged and cached as -1, like the COC lookup.
            If cocMagid > 0 Then
                CocMagIdsCache.Add(key, cocMagid)
            ElseIf create Then
                CocMagIdsCache(key) = Efd.package.Connection.NewId(Connection.Ids.CHAIN_OF_CUSTODY_MAG)
            Else
                _Log.Error("Unable to find coc_mag_id for: (COCId-SAMPLEID-MAG)" & key.ToString)
                CocMagIdsCache.Add(key, -1)
            End If
        End If

        Return CocMagIdsCache(key)

    End Function

    ''' <summary>
    ''' Returns the cached member id for the key or allocates a new one, so rows with identical key
    ''' fields share one id. The MAG part comes from a non-create lookup, so if the MAG was not
    ''' created or found first the key carries -1.
    ''' </summary>
    Function CreateCOCMagMemberId(ByVal eddRow As DataRow) As Integer
        Dim cocid As Integer = GetCOCId(eddRow)
        Dim cocMagId As Integer = GetCOCMagId(eddRow)
        Dim CAS As String = eddRow("cas_rn").ToString()
        Dim key As String = String.Format("{0}-{1}-{2}-{3}-{4}-{5}", cocid, cocMagId, CAS, eddRow("analytic_method").ToString, _
            eddRow("total_or_dissolved").ToString, eddRow("spm_contract_method_id").ToString)
        If Not CocMagMembersIdsCache.ContainsKey(key) Then
            CocMagMembersIdsCache.Add(key, Efd.package.Connection.NewId(Connection.Ids.CHAIN_OF_CUSTODY_MAG_MEMBER))
        End If
        Return CocMagMembersIdsCache(key)
    End Function

    ''' <summary>
    ''' The key matches the one GenerateCOCMagContCache loads, e.g. "501-AG1L-14-Y-HCl", so existing
    ''' containers reuse their database id. New ids come from NewId() called without an id type,
    ''' unlike the other Create methods.
    ''' </summary>
    Function CreateCOCMagContId(ByVal eddRow As DataRow) As Integer
        Dim container_code As String = eddRow("container_code").ToString
        Dim tat_days As String = eddRow("tat_days").ToString
        Dim filtered As String = eddRow("filtered").ToString
        Dim preserv As String = eddRow("preserv").ToString
        Dim cocMagId As Integer = GetCOCMagId(eddRow)
        Dim key As String = String.Format("{0}-{1}-{2}-{3}-{4}", cocMagId, container_code, tat_days, filtered, preserv)
        If Not CocMagContIdsCache.ContainsKey(key) Then
            CocMagContIdsCache.Add(key, Efd.package.Connection.NewId())
        End If
        Return CocMagContIdsCache(key)
    End Function


#Region "Survey_Info (Version 2)"
    ''' <summary>
    ''' Column names are lowercased before matching, so any casing of the listed columns triggers
    ''' the rebuild. sys_sample_code is not in the list, so the write the rebuild makes does not
    ''' trigger this handler again.
    ''' </summary>
    Private Sub CheckSurvey_Info_v2(sender As Object, e As DataColumnChangeEventArgs)
        'Extra check to support case-insensitive version of column calls
        Select Case e.Column.ColumnName.ToLower
            Case "operator_id", "state_code", "county_code", "sample_date", "sample_time", "sample_frequency", _
                    "water_sampler_id", "no_sample_taken"
                EDGE_buildSampleId(e)
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds sys_sample_code from the survey fields on the changed row. It does nothing while a
    ''' file is loading or when the handler is not in EDGE mode.
    ''' </summary>
    Private Sub EDGE_buildSampleId(e As DataColumnChangeEventArgs)
        'First we will check to see if we are currently loading/reading this file.
        'Reading, we do not need to worry about the defaults because they have already been saved
        If IsLoading OrElse Not IsEdge Then
            Return
        End If

        Dim eddRow As DataRow = e.Row
        ' The rebuild happens only when no_sample_taken is null or does not start with "Y" in any
        ' case.
        If eddRow.IsNull("no_sample_taken") OrElse Not eddRow("no_sample_taken").ToString.ToUpper.StartsWith("Y") Then
            Dim tempDate As Date
            ' All six fields must be non-null and sample_date must parse as a date. sample_time is
            ' not checked; the time part of the code is taken from the parsed sample_date. If any
            ' condition fails, the existing sys_sample_code is left unchanged.
            If Not eddRow.IsNull("water_sampler_id") AndAlso Not eddRow.IsNull("operator_id") AndAlso
                Not eddRow.IsNull("county_code") AndAlso Not eddRow.IsNull("state_code") AndAlso
                Not eddRow.IsNull("sample_date") AndAlso Not eddRow.IsNull("sample_frequency") AndAlso
                Date.TryParse(eddRow("sample_date").ToString, tempDate) Then
                ' The result is operator-state-county-MMddyy-HHmm-frequency-sampler. For example
                ' OP1, PA, 045, Q and W7 give "OP1-PA-045-<MMddyy-HHmm>-Q-W7".
                eddRow("sys_sample_code") = String.Format("{0}-{1}-{2}-{3}-{4}-{5}", eddRow("operator_id"), eddRow("state_code"), eddRow("county_code"), tempDate.ToString("MMddyy-HHmm"), eddRow("sample_frequency"), eddRow("water_sampler_id"))
            End If
        End If
        eddRow = Nothing
    End Sub

    ''' <summary>
    ''' The field check runs only when IsLocationParameter is True, because AndAlso short-circuits.
    ''' </summary>
    Function HasLocParamFieldCheck(ByVal eddRow As DataRow, ByVal targetRow As DataRow, ByVal field As String) As Boolean
        Return IsLocationParameter() AndAlso FieldCheck(eddRow, targetRow, field)
    End Function

    ''' <summary>
    ''' Unlike HasSysSampleCode, this ignores no_sample_taken.
    ''' </summary>
    Function HasSysSampleCode_Flow(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sys_sample_code")
    End Function

    ''' <summary>
    ''' no_sample_taken must be null or start with "n" in any case. A value starting with any other
    ''' letter, such as "Y", returns False even when a code is present.
    ''' </summary>
    Function HasSysSampleCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sys_sample_code") AndAlso _
         (eddRow.IsNull("no_sample_taken") OrElse eddRow("no_sample_taken").ToString.ToLower.StartsWith("n"))
    End Function

    ''' <summary>
    ''' Same test as HasSysSampleCode, plus a final IsLocationParameter_Sub check.
    ''' </summary>
    Function HasSysSampleCode_Sub(ByVal eddRow As DataRow) As Boolean
        If Not eddRow.IsNull("sys_sample_code") Then
            If eddRow.IsNull("no_sample_taken") OrElse eddRow("no_sample_taken").ToString.ToLower.StartsWith("n") Then
                Return IsLocationParameter_Sub()
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' And does not short-circuit, so IsLocationParameter runs even when the column is null. The
    ''' following Has* functions that pair a null check with IsLocationParameter or
    ''' IsLocationParameter_Sub behave the same way.
    ''' </summary>
    Function HasWellName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("well_name") And IsLocationParameter()
    End Function

    Function HasWellName_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("well_name") And IsLocationParameter_Sub()
    End Function

    Function HasPadName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pad_name") And IsLocationParameter()
    End Function

    Function HasPadName_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pad_name") And IsLocationParameter_Sub()
    End Function

    Function HasParcelNumber(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("parcel_number") And IsLocationParameter()
    End Function

    Function HasParcelNumber_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("parcel_number") And IsLocationParameter_Sub()
    End Function

    Function HasStateCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("state_code") And IsLocationParameter()
    End Function

    Function HasCountyCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("county_code") And IsLocationParameter()
    End Function

    Function HasSampler(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sampler") And IsLocationParameter()
    End Function

    Function HasSampleDate(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sample_date") And IsLocationParameter()
    End Function

    Function HasSampleDate_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sample_date") And IsLocationParameter_Sub()
    End Function

    Function HasSampleTime(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sample_time") And IsLocationParameter()
    End Function

    Function HasSampleTime_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sample_time") And IsLocationParameter_Sub()
    End Function

    ''' <summary>
    ''' These checks look only at the column itself, without any location-parameter condition.
    ''' </summary>
    Function HaSampleFrequency(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("sample_frequency")
    End Function

    Function HasWaterSamplerId(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("water_sampler_id")
    End Function

    Function HasNoSampleTaken(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("no_sample_taken")
    End Function

    Function HasNoSampleDetails(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("no_sample_details")
    End Function
    Function HasPersonInterviewed(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("person_interviewed")
    End Function
    Function HasPersonIntervOther(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("person_interv_other")
    End Function

#End Region
#Region "Owner_Info"
    ''' <summary>
    ''' Every owner field also requires IsLocationParameter.
    ''' </summary>
    Function HasName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("name") And IsLocationParameter()
    End Function

    Function HasAddress1(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("address1") And IsLocationParameter()
    End Function

    Function HasCity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("city") And IsLocationParameter()
    End Function

    Function HasState(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("state") And IsLocationParameter()
    End Function

    Function HasPostalCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("postal_code") And IsLocationParameter()
    End Function

    Function HasPhoneNumber(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("phone_number") And IsLocationParameter()
    End Function

#End Region
#Region "Other_Owner_Info"
    ''' <summary>
    ''' These mirror the owner checks on the other_-prefixed columns, each also requiring
    ''' IsLocationParameter.
    ''' </summary>
    Function HasOtherName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_name") And IsLocationParameter()
    End Function

    Function HasOtherAddress1(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_address1") And IsLocationParameter()
    End Function

    Function HasOtherCity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_city") And IsLocationParameter()
    End Function

    Function HasOtherState(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_state") And IsLocationParameter()
    End Function

    Function HasOtherPostalCode(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_postal_code") And IsLocationParameter()
    End Function

    Function HasOtherPhoneNumber(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_phone_number") And IsLocationParameter()
    End Function

#End Region
#Region "Observations"
    ''' <summary>
    ''' The reported_ and observed_ columns are checked independently, with no location condition.
    ''' </summary>
    Function HasReportedStaining(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("reported_staining")
    End Function

    Function HasReportedOdor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("reported_odor")
    End Function

    Function HasReportedCloudiness(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("reported_cloudiness")
    End Function

    Function HasReportedSheen(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("reported_sheen")
    End Function

    Function HasReportEffervescence(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("report_effervescence")
    End Function

    Function HasReportedTaste(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("reported_taste")
    End Function

    Function HasObservedStaining(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("observed_staining")
    End Function

    Function HasObservedOdor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("observed_odor")
    End Function

    Function HasObservedCloudiness(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("observed_cloudiness")
    End Function

    Function HasObservedSheen(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("observed_sheen")
    End Function

    Function HasObservEffervescence(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("observ_effervescence")
    End Function


#End Region
#Region "Water_Filter_Info"
    ''' <summary>
    ''' Each treatment column is checked on its own; filling one does not affect the result for
    ''' another.
    ''' </summary>
    Function HasTreatmentNone(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_none")
    End Function

    Function HasTreatmentSoftening(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_softening")
    End Function

    Function HasTreatmentChlor(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_chlor")
    End Function

    Function HasTreatmentIron(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_iron")
    End Function

    Function HasTreatmentSediment(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_sediment")
    End Function

    Function HasTreatmentCharcoal(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_charcoal")
    End Function

    Function HasTreatmentUvLight(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_uv_light")
    End Function

    Function HasTreatmentPhAdjust(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_ph_adjust")
    End Function

    Function HasTreatmentTypeOther(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_type_other")
    End Function

    Function HasTreatmentFunction(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("treatment_function")
    End Function


#End Region
#Region "Pump_System_Info"
    ''' <summary>
    ''' These are plain non-null checks on the pump columns.
    ''' </summary>
    Function HasPumpType(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pump_type")
    End Function

    Function HasPumpTypeOther(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pump_type_other")
    End Function

    Function HasPumpCapacity(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pump_capacity")
    End Function

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so the result is (water_comments present AndAlso
    ''' IsLocationParameter) OrElse (no_sample_taken starts with "y"). When no sample was taken, the
    ''' result is True even when water_comments is empty.
    ''' </summary>
    Function HasWaterComments(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("water_comments") AndAlso IsLocationParameter() OrElse _
            Not eddRow.IsNull("no_sample_taken") AndAlso eddRow("no_sample_taken").ToString.ToLower.StartsWith("y")
    End Function

    ''' <summary>
    ''' All three conditions must hold, and no_sample_taken must be null or start with "n", the
    ''' opposite case to HasWaterComments.
    ''' </summary>
    Function HasWaterComments_Sub(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("water_comments") AndAlso IsLocationParameter_Sub() AndAlso _
            (eddRow.IsNull("no_sample_taken") OrElse eddRow("no_sample_taken").ToString.ToLower.StartsWith("n"))
    End Function

    ''' <summary>
    ''' The yes/no column and its detail column (other_properties) are checked separately, so either
    ''' can report True alone.
    ''' </summary>
    Function HasOtherPropertiesYn(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_properties_yn")
    End Function

    Function HasOtherProperties(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("other_properties")
    End Function

    Function HasOnPropertyYn(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("on_property_yn")
    End Function

    Function HasOnPropExplination(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("on_prop_explination")
    End Function

    ''' <summary>
    ''' number_people and the gallon-per-day columns are independent non-null checks.
    ''' </summary>
    Function HasNumberPeople(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("number_people")
    End Function

    Function HasGalPerDay(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("gal_per_day")
    End Function

    Function HasGalPerDayActual(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("gal_per_day_actual")
    End Function

    ''' <summary>
    ''' HasTankSize and HasTankActualSize do not depend on pressure_tank being filled.
    ''' </summary>
    Function HasPressureTank(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("pressure_tank")
    End Function

    Function HasTankSize(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("tank_size")
    End Function

    Function HasTankActualSize(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("tank_actual_size")
    End Function

#End Region
#Region "Analysis_Method"

#End Region

End Class
