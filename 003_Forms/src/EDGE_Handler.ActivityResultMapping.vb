' Maps fields of one incoming source row onto columns of target table rows. Each public function
' takes the source DataRow, and sometimes the target row being filled, and returns either the
' value for one target column or a Boolean that says whether a target row or section is produced.
' Most functions read only the row they are given. GetCountyCode, Populate_dt_biological_result
' and GetSysLocCode instead search tables already held in Efd.package (rt_county,
' dt_biological_sample, dt_sample), so those tables must be filled before these lookups run.
' PopulateDepthValues and MapLimits also write extra columns into targetRow, and MapResultValue
' may do so, so the target row must define those columns. Missing values mostly become empty
' strings, DBNull, DateTime.MinValue or False.
Imports SyreRa.Common.Data
Imports SyreRa.EDGE
Imports SyreRa.EDGE.DataAccess
Imports SyreRa.EDGE.DataAccess.Objects
Imports SyreRa.EDGE.Extra
Imports SyreRa.EDP
Imports SyreRa.EDP.EventArguments.Processing
Imports SyreRa.EDP.EventArguments.Validation

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

    Private w As String

    'dt_result mappings
    Public Function GetTransparency60Max2(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        ' Returns ">" only when Transparency60 has text and Transparency60Max is "Yes". A null
        ' Transparency60 turns into "" through ToString, so it is treated as empty. For example,
        ' Transparency60 = "45" with Transparency60Max = "No" gives "".
        If (String.IsNullOrEmpty(eddrow("Transparency60").ToString()) OrElse eddrow.IsNull("Transparency60Max")) Then
            retVal = String.Empty
        Else
            If (eddrow.Item("Transparency60Max").ToString() = "Yes") Then
                retVal = ">"
            Else
                retVal = String.Empty
            End If
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Pairs with GetTransparency100Max2. Both apply the same test to Transparency100 and
    ''' Transparency100Max; this one returns the word "Minimum" and that one returns "&gt;".
    ''' </summary>
    Public Function GetTransparency100Max(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        If (String.IsNullOrEmpty(eddrow("Transparency100").ToString()) OrElse eddrow.IsNull("Transparency100Max")) Then
            retVal = String.Empty
        Else
            ' Any Transparency100Max value other than "Yes", including "No", falls to the empty
            ' result, just as a missing measurement does.
            If (eddrow.Item("Transparency100Max").ToString() = "Yes") Then
                retVal = "Minimum"
            Else
                retVal = String.Empty
            End If
        End If

        Return retVal

    End Function

    Public Function GetTransparency100Max2(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        ' Same two-field test as GetTransparency100Max. Only the returned text differs, so the two
        ' functions always agree on which rows are flagged.
        If (String.IsNullOrEmpty(eddrow("Transparency100").ToString()) OrElse eddrow.IsNull("Transparency100Max")) Then
            retVal = String.Empty
        Else
            If (eddrow.Item("Transparency100Max").ToString() = "Yes") Then
                retVal = ">"
            Else
                retVal = String.Empty
            End If
        End If

        Return retVal

    End Function

    Public Function GetTransparencySecchiMax(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        ' Secchi variant of the same rule. The flag is honoured only when a Secchi reading is
        ' present, so "Yes" with an empty TransparencySecchi still gives "".
        If (String.IsNullOrEmpty(eddrow("TransparencySecchi").ToString()) OrElse eddrow.IsNull("TransparencySecchiMax")) Then
            retVal = String.Empty
        Else
            If (eddrow.Item("TransparencySecchiMax").ToString() = "Yes") Then
                retVal = "Minimum"
            Else
                retVal = String.Empty
            End If
        End If

        Return retVal

    End Function

    Public Function GetTransparencySecchiMax2(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        ' Companion of GetTransparencySecchiMax over the same two fields, returning ">" where that
        ' one returns "Minimum".
        If (String.IsNullOrEmpty(eddrow("TransparencySecchi").ToString()) OrElse eddrow.IsNull("TransparencySecchiMax")) Then
            retVal = String.Empty
        Else
            If (eddrow.Item("TransparencySecchiMax").ToString() = "Yes") Then
                retVal = ">"
            Else
                retVal = String.Empty
            End If
        End If

        Return retVal

    End Function

    'dt_sample mappings
    Public Function GetSampleTypeLake(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        ' A null SampleInterval and an empty one both yield "". The null test comes first because
        ' indexing a DBNull field and converting it is not needed once the field is known to be
        ' null.
        If (eddrow.IsNull("SampleInterval")) Then
            retVal = String.Empty
        Else
            ' The field is handed over as Object and converted to String implicitly for this
            ' emptiness check.
            If (String.IsNullOrEmpty(eddrow("SampleInterval"))) Then
                retVal = String.Empty
            Else
                ' The interval text is lowercased before matching, so "Depth Sample" and "DEPTH
                ' SAMPLE" both map to WSKM. Any interval not listed gives "".
                Select Case (eddrow("SampleInterval").ToString().ToLower())
                    Case "surface grab sample"
                        retVal = "WSWB"
                    Case "integrated sample"
                        retVal = "WSVC"
                    Case "depth sample"
                        retVal = "WSKM"
                    Case Else
                        retVal = String.Empty
                End Select
            End If
        End If

        Return retVal

    End Function

    Public Function GetSampleMethodLake(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        If (eddrow.IsNull("SampleInterval")) Then
            retVal = String.Empty
        Else
            If (String.IsNullOrEmpty(eddrow("SampleInterval"))) Then
                retVal = String.Empty
            Else
                ' Uses the same three interval texts as GetSampleTypeLake, so one field yields
                ' both a type and a method. For example, "Integrated Sample" gives type WSVC here
                ' and method LKSURF2M.
                Select Case (eddrow("SampleInterval").ToString().ToLower())
                    Case "surface grab sample"
                        retVal = "G"
                    Case "integrated sample"
                        retVal = "LKSURF2M"
                    Case "depth sample"
                        retVal = "LKDEPTH"
                    Case Else
                        retVal = String.Empty
                End Select
            End If
        End If

        Return retVal

    End Function

    Public Function GetSampleDescLake(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        If (eddrow.IsNull("SampleInterval")) Then
            retVal = String.Empty
        Else
            If (String.IsNullOrEmpty(eddrow("SampleInterval"))) Then
                retVal = String.Empty
            Else
                ' Only integrated samples get a description. Surface grab and depth samples, and
                ' any other text, fall to the empty Else.
                Select Case (eddrow("SampleInterval").ToString().ToLower())
                    Case "integrated sample"
                        retVal = "Two-Meter PVC Pipe w/ Stopper"
                    Case Else
                        retVal = String.Empty
                End Select
            End If
        End If

        Return retVal

    End Function

    Public Function GetSampleType(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        If (eddrow.IsNull("SampleDevice")) Then
            retVal = String.Empty
        Else
            If (String.IsNullOrEmpty(eddrow("SampleDevice"))) Then
                retVal = String.Empty
            Else
                ' Device codes are uppercased, so "rod" matches "ROD". Several devices collapse
                ' onto one type: BOTTLE, ICE1 and ROD all give WSWB, and SIM and WB both give
                ' WSBK. Codes that are already target values (NONE, DI, WSOTH, WSKM, WSVD) pass
                ' through unchanged, and unknown devices give "".
                Select Case (eddrow("SampleDevice").ToString().ToUpper())
                    Case "NONE"
                        retVal = "NONE"
                    Case "BOTTLE", "ICE1", "ROD"
                        retVal = "WSWB"
                    Case "SIM", "WB"
                        retVal = "WSBK"
                    Case "DI"
                        retVal = "DI"
                    Case "AS", "WSOTH"
                        retVal = "WSOTH"
                    Case "WSKM"
                        retVal = "WSKM"
                    Case "WSVD"
                        retVal = "WSVD"
                    Case Else
                        retVal = String.Empty
                End Select
            End If
        End If

        Return retVal

    End Function

    Public Function GetSampleDesc(ByVal eddrow As DataRow) As String

        Dim retVal As String = String.Empty

        If (eddrow.IsNull("SampleDevice")) Then
            retVal = String.Empty
        Else
            If (String.IsNullOrEmpty(eddrow("SampleDevice"))) Then
                retVal = String.Empty
            Else
                ' Reads the same device codes as GetSampleType. Devices listed here as empty get
                ' no wording, while ROD, for example, gets WSWB from GetSampleType and
                ' "Telescoping Rod with Bottle" from here.
                Select Case (eddrow("SampleDevice").ToString().ToUpper())
                    Case "NONE", "BOTTLE", "WSVD", "WSKM", "WSOTH"
                        retVal = String.Empty
                    Case "ROD"
                        retVal = "Telescoping Rod with Bottle"
                    Case "SIM"
                        retVal = "Simple Open Plastic Bucket"
                    Case "WB"
                        retVal = "Weighted Bucket with Cover"
                    Case "DI"
                        retVal = "Depth Integrating (USGS type)"
                    Case "AS"
                        retVal = "Automatic Sampler"
                    Case "ICE1"
                        retVal = "Ice Conditions Water Sampler"
                    Case Else
                        retVal = String.Empty
                End Select
            End If
        End If

        Return retVal

    End Function
    ''' <summary>
    ''' Declared without an As clause, so it returns Object. That lets it hand back DBNull, a
    ''' looked-up county_code or the raw CountyCode value.
    ''' </summary>
    Public Function GetCountyCode(ByVal eddrow As DataRow)

        If (eddrow.IsNull("CountyCode")) Then
            Return System.DBNull.Value
        End If
        ' Single quotes are doubled because both codes are spliced into a DataTable.Select filter
        ' string, where an unescaped quote would end the literal. For example, O'X becomes O''X.
        Dim fips_code = eddrow.Item("CountyCode").ToString().Replace("'", "''")
        ' A null StateCode becomes "" through ToString, so the filter looks for state_code='' and
        ' then falls through to the raw CountyCode unless rt_county has rows with an empty state
        ' code.
        Dim state_code = eddrow.Item("StateCode").ToString().Replace("'", "''")

        ' Matches on both state and FIPS code together, so the same FIPS code under another state
        ' is not picked up. If several rows match, only the first is used.
        Dim county_rows As DataRow() = Me.Efd.package.Tables("rt_county").Select(String.Format("state_code='{0}' and fips_code='{1}'", state_code, fips_code))

        If county_rows.Length > 0 Then Return county_rows(0).Item("county_code")

        Return eddrow.Item("CountyCode") ' Better to return the true value and fail out then md as the original.
    End Function

    ''' <summary>
    ''' Activity &amp; Location Source Name/Lookup/Domain Value lookup
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAnalyticMethodLnS(ByVal eddRow As DataRow) As String
        ' Returns the identifier unchanged when present and otherwise the literal "NONE", so this
        ' mapping never yields a null.
        If Not eddRow.IsNull("ResultAnalyticalMethodIdentifier") Then
            Return eddRow.Item("ResultAnalyticalMethodIdentifier")
        Else
            Return "NONE"
        End If
    End Function

    Public Function GetActivityStartDateField(ByVal eddRow As DataRow) As DateTime
        ' Both date and time must be present. If either is null the function returns
        ' DateTime.MinValue, the empty marker used by all the date functions here.
        If eddRow.IsNull("DateTaken") OrElse eddRow.IsNull("TimeTaken") Then
            Return DateTime.MinValue
        End If

        ' Fallback time, so a valid date with an unparsable time still yields a timestamp at
        ' midnight.
        Dim tTime As String = "00:00"
        Dim time As DateTime
        ' Underscores are replaced by zeros before parsing, so "9:_5" parses as 9:05. The parsed
        ' time is reduced to its short time string, which drops any seconds.
        If DateTime.TryParse(eddRow.Item("TimeTaken").ToString().Replace("_", "0"), time) Then
            tTime = time.ToShortTimeString()
        End If

        Dim tDate As DateTime
        ' The raw date is parsed first only as a check. The final value is then built as
        ' "short-date short-time" text and parsed again under the current culture, so both parts
        ' must round-trip through that culture's formats.
        If DateTime.TryParse(eddRow.Item("DateTaken"), tDate) Then
            Dim moveDate As DateTime
            If DateTime.TryParse(String.Format("{0} {1}", CDate(eddRow.Item("DateTaken")).ToShortDateString(), tTime), moveDate) Then
                Return moveDate
            End If
        End If

        ' Reached when the date, or the combined date and time text, fails to parse.
        Return DateTime.MinValue
    End Function

    Public Function GetActivityStartDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("ActivityStartDate") Then
            Return DateTime.MinValue
        Else
            ' The time is appended only when the table defines the time column. A null time
            ' formats as empty text and gives midnight, but time text that will not parse makes
            ' DateTime.Parse throw, instead of falling back as GetActivityStartDateField does.
            If eddRow.Table.Columns.Contains("ActivityStartTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("ActivityStartDate")).ToShortDateString(), eddRow.Item("ActivityStartTime")))
            Else
                ' Without a time column, CDate keeps whatever time part the stored value already
                ' carries.
                Return CDate(eddRow.Item("ActivityStartDate"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Same date-plus-optional-time pattern as GetActivityStartDate, applied to the activity end
    ''' columns.
    ''' </summary>
    Public Function GetActivityEndDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("ActivityEndDate") Then
            Return DateTime.MinValue
        Else
            If eddRow.Table.Columns.Contains("ActivityEndTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("ActivityEndDate")).ToShortDateString(), eddRow.Item("ActivityEndTime")))
            Else
                Return CDate(eddRow.Item("ActivityEndDate"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Same pattern for the analysis start columns, with the same throwing behaviour on unparsable
    ''' time text.
    ''' </summary>
    Public Function GetAnalysisStartDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("AnalysisStartDate") Then
            Return DateTime.MinValue
        Else
            If eddRow.Table.Columns.Contains("AnalysisStartTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("AnalysisStartDate")).ToShortDateString(), eddRow.Item("AnalysisStartTime")))
            Else
                Return CDate(eddRow.Item("AnalysisStartDate"))
            End If
        End If
    End Function

    Public Function GetAnalysisEndDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("AnalysisEndDate") Then
            Return DateTime.MinValue
        Else
            If eddRow.Table.Columns.Contains("AnalysisEndTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("AnalysisEndDate")).ToShortDateString(), eddRow.Item("AnalysisEndTime")))
            Else
                Return CDate(eddRow.Item("AnalysisEndDate"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Same pattern again for the preparation start and end columns, here and in
    ''' GetPreparationEndDate.
    ''' </summary>
    Public Function GetPreparationStartDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("PreparationStartDate") Then
            Return DateTime.MinValue
        Else
            If eddRow.Table.Columns.Contains("PreparationStartTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("PreparationStartDate")).ToShortDateString(), eddRow.Item("PreparationStartTime")))
            Else
                Return CDate(eddRow.Item("PreparationStartDate"))
            End If
        End If
    End Function

    Public Function GetPreparationEndDate(ByVal eddRow As DataRow) As DateTime
        If eddRow.IsNull("PreparationEndDate") Then
            Return DateTime.MinValue
        Else
            If eddRow.Table.Columns.Contains("PreparationEndTime") Then
                Return DateTime.Parse(String.Format("{0} {1}", CDate(eddRow.Item("PreparationEndDate")).ToShortDateString(), eddRow.Item("PreparationEndTime")))
            Else
                Return CDate(eddRow.Item("PreparationEndDate"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the start depth for the mapped column and, as a side effect, writes depth_unit and
    ''' sometimes end_depth into targetRow, so targetRow must have those columns.
    ''' </summary>
    Public Function PopulateDepthValues(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        With eddRow
            ' A single depth value takes priority. Only when it is null is the top/bottom pair
            ' used: top 0 and bottom 2 return 0 and set end_depth to 2, with the unit taken from
            ' the top-depth unit field.
            If Not eddRow.IsNull("ActivityDepthHeightMeasureValue") Then
                targetRow.Item("depth_unit") = .Item("ActivityDepthHeightMeasureUnitCode")
                Return .Item("ActivityDepthHeightMeasureValue")
            Else
                targetRow.Item("depth_unit") = .Item("ActivityTopDepthHeightMeasureUnitCode")
                targetRow.Item("end_depth") = .Item("ActivityBottomDepthHeightMeasureValue")
                Return .Item("ActivityTopDepthHeightMeasureValue")
            End If
        End With
    End Function

    Public Function UpdateDtResult(ByVal eddRow As DataRow) As Boolean
        ' True only when a limit type name is present. MapLimits chooses its target column from
        ' this same field.
        Return Not eddRow.IsNull("DetectionQuantitationLimitTypeName")
    End Function

    Public Function MapLimits(ByVal eddRow As DataRow, ByVal targetRow As DataRow)
        With eddRow
            ' Each recognised limit type copies the value into one of three columns and always
            ' copies the unit. A long name and its abbreviation go to the same column, so "MDL"
            ' and "Method Detection Level (MDL)" both fill method_detection_limit. A null or
            ' unlisted type writes nothing.
            Select Case .Item("DetectionQuantitationLimitTypeName").ToString()
                Case "Lower Quantitation Limit", "Upper Quantitation Limit"
                    targetRow.Item("quantitation_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
                Case "Method Detection Level (MDL)"
                    targetRow.Item("method_detection_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
                Case "Lower Reporting Limit", "Upper Reporting Limit"
                    targetRow.Item("reporting_detection_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
                Case "LRL"
                    targetRow.Item("reporting_detection_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
                Case "MDL"
                    targetRow.Item("method_detection_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
                Case "LQL"
                    targetRow.Item("quantitation_limit") = .Item("DetectionQuantitationLimitMeasureValue")
                    targetRow.Item("detection_limit_unit") = .Item("DetectionQuantitationLimitMeasureUnitCode")
            End Select
        End With
        ' The return value is CAS_rn whatever the limit type. The limit columns are filled only as
        ' a side effect on targetRow.
        Return eddRow.Item("CAS_rn")
    End Function

    ''' <summary>
    ''' Check if the value in the wellTypeText is not null
    ''' </summary>
    ''' <param name="eddrow">The eddrow.</param>
    ''' <returns><c>true</c> if the WellTypeText Text is not null; otherwise, <c>false</c>.</returns>
    Public Function HasWellTypeText(ByVal eddrow As DataRow) As Boolean

        Return Not eddrow.IsNull("WellTypeText")

    End Function

    ''' <summary>
    ''' Check if the value in the SamplePreparationMethodIdentifier is not null
    ''' </summary>
    ''' <param name="eddrow">The eddrow.</param>
    ''' <returns><c>true</c> if the SamplePreparationMethodIdentifier Text is not null; otherwise, <c>false</c>.</returns>
    Public Function HasSamplePreparationMethodIdentifier(ByVal eddrow As DataRow) As Boolean

        ' Also true when only Sampler_Name is present, so a row with a sampler name but no
        ' preparation method still counts.
        Return Not eddrow.IsNull("SamplePreparationMethodIdentifier") Or Not eddrow.IsNull("Sampler_Name")

    End Function

    ''' <summary>
    ''' Checks if there is a DataLoggerLineName.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasDataLoggerLineName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("DataLoggerLineName")
    End Function

    Public Function HasResultParticleSizeBasisText(ByVal eddRow As DataRow) As Boolean
        ' Like the other Has functions, this tests only for DBNull, so a field holding an empty
        ' string still counts as present.
        Return Not eddRow.IsNull("ResultParticleSizeBasisText")
    End Function

    ''' <summary>
    ''' Checks if there is a PrecisionValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasPrecisionValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("PrecisionValue")
    End Function

    ''' <summary>
    ''' Checks if there is a BiasValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasBiasValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("BiasValue")
    End Function

    ''' <summary>
    ''' Checks if there is a ConfidenceIntervalValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasConfidenceIntervalValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("ConfidenceIntervalValue")
    End Function

    ''' <summary>
    ''' Checks if there is a UpperConfidenceLimitValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasUpperConfidenceLimitValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("UpperConfidenceLimitValue")
    End Function

    ''' <summary>
    ''' Checks if there is a LowerConfidenceLimitValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasLowerConfidenceLimitValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("LowerConfidenceLimitValue")
    End Function

    ''' <summary>
    ''' Checks if there is a ResultDepthHeightMeasureValue.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasResultDepthHeightMeasureValue(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("ResultDepthHeightMeasureValue")
    End Function

    ''' <summary>
    ''' Checks if there is a ResultSamplingPointName.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasResultSamplingPointName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("ResultSamplingPointName")
    End Function

    Public Function HasLaboratoryAccreditationIndicator(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("LaboratoryAccreditationIndicator")
    End Function

    Public Function HasTaxonomistAccreditationIndicator(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("TaxonomistAccreditationIndicator")
    End Function

    Public Function HasAlternateMonitoringLocationIdentifier(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("AlternateMonitoringLocationIdentifier")
    End Function

    Public Function HasResultFileName(ByVal eddRow As DataRow) As Boolean
        Return Not eddRow.IsNull("ResultFileName")
    End Function

    'BiologicMappings'

    Public Function Populate_dt_biological_sample(ByVal eddRow As DataRow) As Boolean
        Dim returnVal As Boolean

        ' The media name is lowercased, so "Biological" or "BIOLOGICAL" return True. A null media
        ' name becomes "" and returns False.
        If eddRow.Item("ActivityMediaName").ToString.ToLower = "biological" Then
            returnVal = True
        Else
            returnVal = False
        End If

        Return returnVal
    End Function

    Public Function Populate_dt_biological_result(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Boolean
        Dim returnVal As Boolean

        Dim tmpsampleid As Integer
        ' The sample id comes from the inherited GetSampleId. A negative id returns False before
        ' any table is searched.
        tmpsampleid = MyBase.GetSampleId(eddRow, targetRow)
        If tmpsampleid < 0 Then
            returnVal = False
            Return returnVal
        End If

        ' True only when a row with this sample id is already in dt_biological_sample. The id is
        ' an Integer, so it goes into the filter without quotes.
        Dim result() As DataRow = Efd.package.Tables("dt_biological_sample").Select(String.Format("sample_id = {0}", tmpsampleid))
        If result.Length > 0 Then
            returnVal = True
        Else
            returnVal = False
        End If

        Return returnVal

    End Function

    Public Function Populate_dt_file(ByVal eddRow As DataRow) As Boolean
        Dim returnVal As Boolean

        With eddRow
            ' True when any one of the six resource fields is non-null. OrElse stops at the first
            ' field that is present.
            If Not .IsNull("ResourceTitleName") OrElse Not .IsNull("ResourceCreatorName") OrElse Not .IsNull("ResourceSubjectText") OrElse Not .IsNull("ResourcePublisherName") OrElse Not .IsNull("ResourceDate") OrElse Not .IsNull("ResourceIdentifier") Then
                returnVal = True
            Else
                returnVal = False
            End If
        End With

        Return returnVal
    End Function

    Public Function CreateFileID(ByVal eddRow As DataRow) As Integer

        Try
            ' Asks the package connection for a new FileId, keeps it in FileID and returns it. Any
            ' exception stores and returns -1, so a negative value marks a failed request.
            FileID = Efd.package.Connection.NewId(SyreRa.Common.Data.Connection.Ids.FileId)

        Catch ex As Exception
            FileID = -1
        End Try

        Return FileID

    End Function

    Public Overrides Function RemapCode(ByVal sourceColumn As String, ByVal eddRow As DataRow, ByVal targetColumn As String, ByVal targetRow As DataRow) As String
        ' Ignores every argument and always returns the constant "WQX_MN", whatever the source
        ' column or value.
        Return "WQX_MN"
    End Function
    Public Function MapResultValue(ByVal eddrow As DataRow, ByVal targetRow As DataRow)
        ' Starts as DBNull, so a null ResultMeasureValue returns DBNull and leaves result_numeric
        ' untouched.
        Dim varResultValue As Object = System.DBNull.Value
        If Not eddrow.IsNull("ResultMeasureValue") Then
            ' The value returned from Remap becomes this function's result. result_numeric is set
            ' only when that value parses as a Double, so "12.5" fills both columns while "<0.1"
            ' fills only the mapped result.
            varResultValue = Remap(eddrow("ResultMeasureValue"), "ResultMeasureValue", eddrow, "result_text", targetRow)
            Dim result As Double
            If Double.TryParse(varResultValue.ToString(), result) Then
                targetRow.Item("result_numeric") = varResultValue
            End If
        End If
        Return varResultValue
    End Function
    Public Function MapDetectFlag(ByVal eddRow As DataRow)
        ' Returns "Y" only when the detection condition text is null or empty and a measured value
        ' exists. A value with condition "Not Detected" gives "N", as does a row with no value at
        ' all.
        If (eddRow.IsNull("ResultDetectionConditionText") OrElse String.IsNullOrEmpty(eddRow("ResultDetectionConditionText").ToString())) AndAlso Not eddRow.IsNull("ResultMeasureValue") Then
            Return "Y"
        Else
            Return "N"
        End If
    End Function

    ''' <summary>
    ''' Searches for the field location for
    ''' </summary>
    ''' <param name="eddRow">Source row being mapped. EDD row.</param>
    ''' <returns>Location code if found, otherwise DB NULL.</returns>
    Public Function GetSysLocCode(ByVal eddRow As DataRow)
        Try
            ' Finds the dt_sample row whose sys_sample_code equals ActivityIdentifier, so
            ' dt_sample must be filled first. When nothing matches, indexing (0) on the empty
            ' array throws, and the Catch turns that into DBNull.
            Dim sampleRow As DataRow = Efd.package.Tables("dt_sample").Select(String.Format("sys_sample_code='{0}'", eddRow("ActivityIdentifier").ToString().Replace("'", "''")))(0)
            If sampleRow IsNot Nothing Then
                Return sampleRow("sys_loc_code")
            End If
            Return System.DBNull.Value
        Catch ex As Exception
            Return System.DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' The same File_Place_Code is wanted for all samples sent for a particular test.
    ''' </summary>
    ''' <param name="eddRow"></param>
    ''' <param name="targetRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePlaceCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' Joins the inherited GetTestID result and CAS_rn with a dot, so test id 17 and CAS_rn X1
        ' give "17.X1". A null CAS_rn formats as empty text and leaves "17.".
        Return String.Format("{0}.{1}", GetTestID(eddRow, targetRow), eddRow("CAS_rn"))
    End Function

End Class
