' Predicates and value builders that decide which water-source survey fields of an EDD row are
' mapped, plus DataSet event handlers that fill in fields as rows change or are created. Most Has*
' predicates only test that a named column is not null. Some also require IsLocationParameter or
' IsLocationParameter_Sub, which compare the shared mapLocationParameter string, and the
' field-measurement ones also require HasSysSampleCode. Every reading getter goes through
' GetReading, which turns a reading_N_loc value into a lower-case, underscored name and numbers
' repeats of the same location and type. GetSurveyInfo2TestID filters the shared dt_test default
' view, restores its previous RowFilter afterwards, and keeps the result in the ai field.
#Region "Imports statements"

Imports SyreRa.EDGE.DataAccessLayer
Imports Infragistics.Win.UltraWinPrintPreviewDialog
Imports System.Data.Common
Imports System.Text
Imports SyreRa.EDP
Imports SyreRa.EDGE.Extra.DisplayFilters
Imports SyreRa.Common.Commons

#End Region

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

#Region "EDD Handler Functions"


    ''' <summary>
    ''' True only when the mapping target is the location-parameter table and at least one of the
    ''' four water-use columns is non-null. The non-short-circuit And evaluates both sides every
    ''' time; both are Boolean, so the result is still a logical AND. GetWaterUse reads the same
    ''' four columns but ignores flags other than "y", so a row whose only water-use value is "N"
    ''' passes here yet builds an empty string there.
    ''' </summary>
    Public Function HasWaterUse(ByVal eddRow As DataRow) As Boolean

        Return (IsLocationParameter() And ((Not eddRow.IsNull("water_use_domestic")) OrElse _
                                           (Not eddRow.IsNull("water_use_other")) OrElse _
                                           (Not eddRow.IsNull("water_use_husbandry")) OrElse _
                                           (Not eddRow.IsNull("water_use_irrigation"))))

    End Function

    ''' <summary>
    ''' Most predicates from here on are bare presence tests: any non-null value, an empty string
    ''' included, counts as present. DataRow.IsNull throws when the named column is not in the
    ''' table, so every name tested must exist in the EDD format.
    ''' </summary>
    Public Function HasWaterSourceDry(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_source_dry"))

    End Function


    ''' <summary>
    ''' Not binds tighter than And, so this reads (column not null) And IsLocationParameter(). The
    ''' _Sub twin below swaps in IsLocationParameter_Sub. Both compare the same field to different
    ''' strings, so at most one of a pair is true for a given mapping.
    ''' </summary>
    Public Function HasWaterSourceType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_source_type") And IsLocationParameter())

    End Function
    Public Function HasWaterSourceType_Sub(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_source_type") And IsLocationParameter_Sub())

    End Function
    Public Function HasWellConstruction(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("well_construction"))

    End Function

    Public Function HasOtherWell(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("other_well"))

    End Function

    ''' <summary>
    ''' Split by target in the same way as water_source_type: the plain form accepts the
    ''' location-parameter target and the _Sub form accepts the baseline target.
    ''' </summary>
    Public Function HasTotalWellDepth(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("total_well_depth") And IsLocationParameter())

    End Function
    Public Function HasTotalWellDepth_Sub(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("total_well_depth") And IsLocationParameter_Sub())

    End Function

    Public Function HasBadAdaptor(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("bad_adaptor"))

    End Function

    ''' <summary>
    ''' Ungated presence test; HasWaterLevelDepth_lp below is the same test restricted to the
    ''' location-parameter target.
    ''' </summary>
    Public Function HasWaterLevelDepth(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_level_depth"))

    End Function
    Public Function HasWaterLevelDepth_lp(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_level_depth") And IsLocationParameter())

    End Function
    Public Function HasPumpDepth(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("pump_depth"))

    End Function

    Public Function HasDrillersName(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("drillers_name"))

    End Function

    Public Function HasWellLocation(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("well_location"))

    End Function

    Public Function HasOtherLocation(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("other_location"))

    End Function

    Public Function HasDrillerLog(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("driller_log"))

    End Function

    Public Function HasDischargePipe(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("discharge_pipe"))

    End Function

    Public Function HasSeep(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("seep"))

    End Function

    Public Function HasSpringHouse(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("spring_house"))

    End Function

    Public Function HasVault(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("vault"))

    End Function

    Public Function HasCisternSize(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("cistern_size"))

    End Function


    Public Function HasCisternActualSize(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("cistern_actual_size"))

    End Function


    Public Function HasCisternSource(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("cistern_source"))

    End Function

    Public Function HasBadCover(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("bad_cover"))

    End Function

    Public Function HasEvidence(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("evidence"))

    End Function

    Public Function HasBadCasing(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("bad_casing"))

    End Function

    Public Function HasOpenToSw(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("open_to_sw"))

    End Function

    Public Function HasAdditionalTank(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("additional_tank"))

    End Function

    Public Function HasCoverFlush(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("cover_flush"))

    End Function

    Public Function HasErosion(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("erosion"))

    End Function

    Public Function HasSecured(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("secured"))

    End Function

    Public Function HasBuried(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("buried"))

    End Function

    Public Function HasLocationUnknown(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("location_unknown"))

    End Function


    ''' <summary>
    ''' Gated like water_source_type but with no _Sub twin, so this predicate is false under the
    ''' baseline target even when other_description holds a value.
    ''' </summary>
    Public Function HasOtherDescription(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("other_description")) And IsLocationParameter()

    End Function

    Public Function HasGroundSloping(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("ground_sloping"))

    End Function

    Public Function HasDowngradientSeptic(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("downgradient_septic"))

    End Function

    Public Function HasFailingSeptic(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("failing_septic"))

    End Function

    Public Function HasSoggyGround(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("soggy_ground"))

    End Function

    Public Function HasFoulOdor(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("foul_odor"))

    End Function

    Public Function HasCloseToGarden(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_garden"))

    End Function

    Public Function HasCloseToOrchard(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_orchard"))

    End Function

    Public Function HasCloseToGreenhouse(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_greenhouse"))

    End Function

    Public Function HasCloseToDump(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_dump"))

    End Function

    Public Function HasCloseToJunkyard(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_junkyard"))

    End Function

    Public Function HasCloseToLandfill(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_landfill"))

    End Function

    Public Function HasCloseToGarage(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_garage"))

    End Function

    Public Function HasCloseToEqpStorage(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_eqp_storage"))

    End Function

    Public Function HasCloseToFuel(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_fuel"))

    End Function

    Public Function HasInsideBarn(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("inside_barn"))

    End Function

    Public Function HasCloseToLivestock(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_livestock"))

    End Function

    Public Function HasCloseToBarnyard(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_barnyard"))

    End Function

    Public Function HasCloseToOutBuild(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_out_build"))

    End Function

    Public Function HasCloseToSalt(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("close_to_salt"))

    End Function

    Public Function HasWaterSourceRemarks(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_source_remarks"))

    End Function


    ''' <summary>
    ''' Sample point location is split by target like the other gated columns.
    ''' </summary>
    Public Function HasSamplePointLoc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("sample_point_loc") And IsLocationParameter())

    End Function
    Public Function HasSamplePointLoc_Sub(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("sample_point_loc") And IsLocationParameter_Sub())

    End Function

    ''' <summary>
    ''' Only the location-parameter form exists here, so under the baseline target this returns
    ''' False even when sample_point_other is filled. GetSampleLoc still reads the column whatever
    ''' the target.
    ''' </summary>
    Public Function HasSamplePointOther(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("sample_point_other") And IsLocationParameter())

    End Function

    ''' <summary>
    ''' purged and purge_time are ungated presence tests, while purge_volume below is split by
    ''' target.
    ''' </summary>
    Public Function HasPurged(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("purged"))

    End Function

    Public Function HasPurgeVolume(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("purge_volume") And IsLocationParameter())

    End Function
    Public Function HasPurgeVolume_Sub(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("purge_volume") And IsLocationParameter_Sub())

    End Function

    Public Function HasPurgeTime(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("purge_time"))

    End Function

    Public Function HasRunWater(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("run_water"))

    End Function

    Public Function HasRunWaterExplanation(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("run_water_explanation"))

    End Function

    Public Function HasWaterUsage(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("water_usage"))

    End Function

    ''' <summary>
    ''' A field measurement needs both a value and a true HasSysSampleCode for the row. AndAlso
    ''' skips that call entirely when the value column is null.
    ''' </summary>
    Public Function HasTurbidity(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("turbidity") AndAlso HasSysSampleCode(eddRow))

    End Function

    ''' <summary>
    ''' Unit columns are tested alone, so a unit can count as present while its measurement is
    ''' rejected for lacking a sample code.
    ''' </summary>
    Public Function HasTurbidityUnit(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("turbidity_unit"))

    End Function

    Public Function HasDissolvedOxygen(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("dissolved_oxygen") AndAlso HasSysSampleCode(eddRow))

    End Function

    Public Function HasTDS(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("tds") AndAlso HasSysSampleCode(eddRow))

    End Function

    Public Function HasORP(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("orp") AndAlso HasSysSampleCode(eddRow))

    End Function

    Public Function HasPh(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("ph") AndAlso HasSysSampleCode(eddRow))

    End Function
    Public Function HasPhUnit(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("ph_unit"))

    End Function

    Public Function HasConductivity(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("conductivity") AndAlso HasSysSampleCode(eddRow))

    End Function

    Public Function HasCondUnit(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("cond_unit"))

    End Function

    Public Function HasTemperature(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("temperature") AndAlso HasSysSampleCode(eddRow))

    End Function
    Public Function HasTempUnit(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("temp_unit"))

    End Function

    ''' <summary>
    ''' The location and the ppm, LEL and gas type columns of slots 1 to 5 and of the wellhead are
    ''' plain presence tests with no target gating. The value predicates further down add the
    ''' location requirement.
    ''' </summary>
    Public Function HasReading1Loc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_1_loc"))

    End Function
    Public Function HasWellheadPpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_ppm_type"))

    End Function
    Public Function HasWellheadGasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_gas_type"))

    End Function

    Public Function HasWellheadLelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_lel_type"))

    End Function

    Public Function HasReading1PpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_1_ppm_type"))

    End Function

    Public Function HasReading1LelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_1_lel_type"))

    End Function
    Public Function HasReading1GasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_1_gas_type"))

    End Function
    Public Function HasReading2Loc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_2_loc"))

    End Function
    Public Function HasReading2PpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_2_ppm_type"))

    End Function

    Public Function HasReading2LelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_2_lel_type"))

    End Function
    Public Function HasReading2GasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_2_gas_type"))

    End Function

    Public Function HasReading3Loc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_3_loc"))

    End Function

    Public Function HasReading3PpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_3_ppm_type"))

    End Function
    Public Function HasReading3LelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_3_lel_type"))

    End Function

    Public Function HasReading3GasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_3_gas_type"))

    End Function
    Public Function HasReading4Loc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_4_loc"))

    End Function
    Public Function HasReading4PpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_4_ppm_type"))

    End Function
    Public Function HasReading4LelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_4_lel_type"))

    End Function

    Public Function HasReading4GasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_4_gas_type"))

    End Function
    Public Function HasReading5Loc(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_5_loc"))

    End Function

    Public Function HasReading5PpmType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_5_ppm_type"))

    End Function
    Public Function HasReading5LelType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_5_lel_type"))

    End Function

    Public Function HasReading5GasType(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("reading_5_gas_type"))

    End Function

    ''' <summary>
    ''' Wellhead values need no location column, unlike the numbered slots below.
    ''' </summary>
    Public Function HasWellheadPpm(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_ppm"))

    End Function

    Public Function HasWellheadLel(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_lel"))

    End Function

    Public Function HasWellheadGas(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("wellhead_gas"))

    End Function

    Public Function HasReading1Ppm(ByVal eddRow As DataRow) As Boolean
        ' A numbered reading counts as present only when both its value and its reading_N_loc are
        ' non-null. This matches GetReading, which returns an empty name whenever the location is
        ' null.
        Return ((Not eddRow.IsNull("reading_1_ppm")) AndAlso _
                (Not eddRow.IsNull("reading_1_loc")))
    End Function

    Public Function GetReading1Ppm(ByVal eddRow As DataRow) As String
        ' Each getter passes its slot number and an upper-case type. GetReading lower-cases the
        ' type for the built name, but also uses it as given in a column name such as
        ' reading_1_PPM, which resolves to reading_1_ppm through the DataTable column lookup's
        ' case-insensitive fallback.
        Return GetReading(eddRow, 1, "PPM")
    End Function

    Public Function HasReading1Lel(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_1_lel")) AndAlso _
                (Not eddRow.IsNull("reading_1_loc")))
    End Function

    Public Function GetReading1Lel(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 1, "LEL")
    End Function

    Public Function HasReading1Gas(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_1_gas")) AndAlso _
                (Not eddRow.IsNull("reading_1_loc")))
    End Function

    Public Function GetReading1Gas(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 1, "GAS")
    End Function

    Public Function HasReading2Ppm(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_2_ppm")) AndAlso _
                (Not eddRow.IsNull("reading_2_loc")))
    End Function

    ''' <summary>
    ''' Slot 2 gets the suffix _2 when slot 1 has the same normalised location and a non-null
    ''' reading_1_ppm.
    ''' </summary>
    Public Function GetReading2Ppm(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 2, "PPM")
    End Function

    Public Function HasReading2Lel(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_2_lel")) AndAlso _
                (Not eddRow.IsNull("reading_2_loc")))
    End Function

    Public Function GetReading2Lel(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 2, "LEL")
    End Function

    Public Function HasReading2Gas(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_2_gas")) AndAlso _
                (Not eddRow.IsNull("reading_2_loc")))
    End Function

    Public Function GetReading2Gas(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 2, "GAS")
    End Function

    Public Function HasReading3Ppm(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_3_ppm")) AndAlso _
                (Not eddRow.IsNull("reading_3_loc")))
    End Function

    Public Function GetReading3Ppm(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 3, "PPM")
    End Function

    Public Function HasReading3Lel(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_3_lel")) AndAlso _
                (Not eddRow.IsNull("reading_3_loc")))
    End Function

    Public Function GetReading3Lel(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 3, "LEL")
    End Function

    Public Function HasReading3Gas(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_3_gas")) AndAlso _
                (Not eddRow.IsNull("reading_3_loc")))
    End Function

    Public Function GetReading3Gas(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 3, "GAS")
    End Function

    Public Function HasReading4Ppm(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_4_ppm")) AndAlso _
                (Not eddRow.IsNull("reading_4_loc")))
    End Function

    Public Function GetReading4Ppm(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 4, "PPM")
    End Function

    Public Function HasReading4Lel(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_4_lel")) AndAlso _
                (Not eddRow.IsNull("reading_4_loc")))
    End Function

    Public Function GetReading4Lel(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 4, "LEL")
    End Function

    Public Function HasReading4Gas(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_4_gas")) AndAlso _
                (Not eddRow.IsNull("reading_4_loc")))
    End Function

    Public Function GetReading4Gas(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 4, "GAS")
    End Function

    Public Function HasReading5Ppm(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_5_ppm")) AndAlso _
                (Not eddRow.IsNull("reading_5_loc")))
    End Function

    ''' <summary>
    ''' Slot 5 scans slots 4 down to 1, so its name can carry a suffix as high as _5 when all five
    ''' slots share a location and type; a wellhead location adds one more.
    ''' </summary>
    Public Function GetReading5Ppm(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 5, "PPM")
    End Function

    Public Function HasReading5Lel(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_5_lel")) AndAlso _
                (Not eddRow.IsNull("reading_5_loc")))
    End Function

    Public Function GetReading5Lel(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 5, "LEL")
    End Function

    Public Function HasReading5Gas(ByVal eddRow As DataRow) As Boolean
        Return ((Not eddRow.IsNull("reading_5_gas")) AndAlso _
                (Not eddRow.IsNull("reading_5_loc")))
    End Function

    Public Function GetReading5Gas(ByVal eddRow As DataRow) As String
        Return GetReading(eddRow, 5, "GAS")
    End Function

    'Depending on the EDDs library mapping, sometimes duplicate reading names can exist for both
    'the PPM and LEL columns for a given location (i.e. SITE_PERIMETER_AIR_PPM & SITE_PERIMETER_AIR_LEL)
    'Therefore this function distinguishes such readings later in the export by adding a suffix
    'to the end of the reading name on the location parameter
    Public Function GetReading(ByVal eddRow As DataRow, ByVal position As Integer, ByVal readingType As String) As String

        'Return a blank string if the location_loc field is completely blank. If it is blank
        'then we cannot get a reading.
        Dim currentLocation As String = String.Empty
        ' Only DBNull counts as missing here; an empty string passes and yields a name such as
        ' "_ppm". The location is normalised by turning spaces into underscores and lower-casing
        ' it, so "Site Perimeter" becomes "site_perimeter".
        If eddRow.IsNull("reading_" + position.ToString + "_loc") Then
            Return currentLocation
        Else : currentLocation = eddRow.Item("reading_" + position.ToString + "_loc").ToString.Replace(" "c, "_"c).ToLower
        End If

        ' Starts at 1, meaning no suffix. Each earlier slot that shares the normalised location
        ' and has a non-null value of the same reading type adds one.
        Dim readingNameSuffix As Integer = 1

        ' Only lower-numbered slots are scanned, so the first slot using a location keeps the bare
        ' name and later ones get _2, _3 and so on. Example: slot 1 "Site Perimeter" with
        ' reading_1_ppm set, slot 2 null, slot 3 "site perimeter". For slot 3 PPM the scan skips
        ' slot 2, matches slot 1, and the result is site_perimeter_ppm_2.
        For i As Integer = position - 1 To 1 Step -1
            If Not eddRow.IsNull("reading_" + i.ToString + "_loc") Then
                Dim otherLocation As String = eddRow.Item("reading_" + i.ToString + "_loc").ToString.Replace(" "c, "_"c).ToLower
                If currentLocation.Equals(otherLocation) Then
                    ' An earlier slot at the same location counts only if it carries this reading
                    ' type, so a slot-1 LEL value does not push a slot-3 PPM name to _2.
                    If Not eddRow.IsNull("reading_" + i.ToString + "_" + readingType.ToString) Then
                        readingNameSuffix += 1
                    End If
                End If
            End If
        Next

        currentLocation += "_" + readingType.ToString.ToLower

        'If this reading is a wellhead reading, determine whether there are any readings for 
        'readings 1-5 that exist with the same location type and increment the counter, if any are found.
        'This is to compensate for wellhead readings existing in more than one property (i.e. wellhead_ppm, and wellhead_ppm_type)
        If currentLocation.StartsWith("wellhead") AndAlso (Not eddRow.IsNull(currentLocation)) Then
            ' The test reads the column whose name equals the built reading name, such as
            ' wellhead_ppm, and IsNull throws if no such column exists. Example: slots 1 and 2
            ' both at "Wellhead" with PPM values, and wellhead_ppm populated. Slot 1 gets
            ' wellhead_ppm_2; slot 2 gets wellhead_ppm_3.
            readingNameSuffix += 1
        End If


        'If a duplicate exists with a suffix appended to it, create a new mapping with the 
        'suffix value appended to the end
        If readingNameSuffix > 1 Then
            ' The suffix is added only when above 1, so an unrepeated reading keeps the plain
            ' location_type name.
            currentLocation += "_" + readingNameSuffix.ToString
        End If

        Return currentLocation

    End Function

    'Subfacilities are a child record of parcel.  They have to have name in either the parcel_number or 
    'subfacility_type field but if neither of these fields are populated in the EDD then we need to 
    'supply them.  Since both fields could be populated, this subfacility name function will check for an 
    'no null value in the parcel_number, then a non-null to the subfacility_type field and combines the 
    'two.  
    'If there is no value in the parcel_number field then we need a new reference field to enter. 
    'The new reference value could be based on the incoming data field or some other string or count.
    'This function then appends either the subfacility_type or an integer to the end of the parcel_number 
    'in order to create a unique value 
    Public Function GetSubfacilityCode(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        ' The parcel part comes from the EDD row, but the subfacility type comes from the target
        ' row, so the type must already be set on targetRow before this is called. A missing or
        ' null parcel leaves only the suffix, such as "-W" or "-3".
        Dim subfacilityCode As String = String.Empty
        If eddRow.Table.Columns.Contains("parcel_number") AndAlso _
            eddRow.Item("parcel_number") IsNot DBNull.Value Then
            subfacilityCode = eddRow.Item("parcel_number").ToString

        End If

        If targetRow.Table.Columns.Contains("subfacility_type") AndAlso _
            targetRow.Item("subfacility_type") IsNot DBNull.Value AndAlso _
            targetRow.Item("subfacility_type").ToString.Length > 0 Then
            Dim reference As String = targetRow.Item("subfacility_type").ToString
            ' With a type, the parcel is cut to 18 characters so the added dash and initial keep
            ' the code within 20. Example: parcel "ABCDEFGHIJKLMNOPQRSTUV" with type "well" gives
            ' "ABCDEFGHIJKLMNOPQR-W". Only the first letter of the type is used, so types that
            ' share an initial give the same code for one parcel.
            If subfacilityCode.Length > 18 Then
                subfacilityCode = subfacilityCode.Substring(0, 18)
            End If
            subfacilityCode += "-" + reference.Substring(0, 1).ToUpper

        Else

            ' Without a subfacility type, the target table's current row count becomes the suffix,
            ' and the parcel is cut to 19 minus that count. Example: 3 rows and the 22-character
            ' parcel "PARCEL-0001-ABCDEFGHIJ" give "PARCEL-0001-ABCD-3". From 19 rows on the parcel
            ' is left out, so 20 rows give "-20".
            Dim rowCount As Integer = targetRow.Table.Rows.Count
            ' Math.Max keeps the Substring length at zero or more once rowCount passes 19. Past
            ' that point 19 - rowCount would be negative, and Substring throws on a negative
            ' length.
            If subfacilityCode.Length > Math.Max(0, 19 - rowCount) Then
                subfacilityCode = subfacilityCode.Substring(0, Math.Max(0, 19 - rowCount))
            End If
            ' DataTable.Rows.Count includes rows marked Deleted until changes are accepted.
            ' Whether targetRow itself is counted depends on whether it has been added to its
            ' table yet.
            subfacilityCode += "-" + rowCount.ToString

        End If

        Return subfacilityCode

    End Function

    ''' <summary>
    ''' Holds the test id from the most recent GetSurveyInfo2TestID call. It is instance state, so
    ''' it stays on the handler between calls and is overwritten by each call.
    ''' </summary>
    Dim ai As Integer
    Public Function GetSurveyInfo2TestID(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As Integer


        Dim dv As DataView
        Dim testIdFilter As New StringBuilder(255)

        ' The filter uses DataView RowFilter expression syntax; doubling single quotes in the
        ' sample id keeps it inside the quoted literal. Together with the clauses below, a match
        ' must be a FIELD MEASURE test with fraction N, test type INITIAL and column number NA.
        testIdFilter.Append("sample_id = '" & Replace(CStr(MyBase.GetSampleId(eddRow, targetRow)), "'", "''") & "' " & _
                                            "AND analytic_method = 'FIELD MEASURE' ")

        ' The analysis date clause is added only for a non-null sample_date that is not
        ' Date.MinValue. Without it any analysis date matches and the first matching row is used.
        ' CDate throws if the value cannot be converted to a date.
        If (Not (eddRow.IsNull("sample_date"))) Then
            Dim sampleDate As Date = CDate(eddRow.Item("sample_date"))
            If Not sampleDate.Equals(Date.MinValue) Then
                ' The date goes between # delimiters in yyyy-MM-dd HH:mm:ss form, so the stored
                ' analysis_date must equal the sample date to the second.
                testIdFilter.Append(" AND analysis_date = #" & sampleDate.ToString("yyyy-MM-dd HH:mm:ss") & "# ")
            End If
        End If

        'append remaining fields to this test ID filter
        testIdFilter.Append(" AND fraction = 'N' ")
        testIdFilter.Append(" AND test_type = 'INITIAL' ")
        testIdFilter.Append(" AND column_number = 'NA' ")

        ' The shared DefaultView of dt_test is filtered in place, so its previous RowFilter is
        ' saved and put back in the Finally block, even if reading test_id throws. Without that,
        ' other users of the view would keep seeing only this filter.
        dv = targetRow.Table.DataSet.Tables("dt_test").DefaultView
        Dim prevRowFilter As String = dv.RowFilter
        dv.RowFilter = testIdFilter.ToString

        Try
            ' When several rows match, the first row in the view's current sort order wins; -1
            ' means no matching test exists.
            If dv.Count > 0 Then
                'use the existing test id
                ai = CInt(dv.Item(0).Item("test_id"))
            Else : ai = -1
            End If
        Finally
            dv.RowFilter = prevRowFilter
        End Try

        Return ai
    End Function
    'get the sample location value for the sample.
    Public Function GetSampleLoc(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String
        ' The match on "other" ignores case, so "OTHER" with sample_point_other "Kitchen tap"
        ' yields "Kitchen tap". A null or empty sample_point_other yields the literal "Other", and
        ' a null or empty sample_point_loc yields an empty string.
        Dim samplePointLoc As New StringBuilder
        'if the sample_point_loc is 'Other', use the sample_point_other value, 
        'or 'Other' when that value is blank
        If Not eddRow.IsNull("sample_point_loc") AndAlso _
        eddRow.Item("sample_point_loc").ToString.ToLower.Equals("other") Then
            If (Not eddRow.IsNull("sample_point_other")) AndAlso _
                eddRow.Item("sample_point_other").ToString.Length > 0 Then
                'if the sample_point_other value is populated then use the value 
                samplePointLoc.Append(eddRow.Item("sample_point_other").ToString)
            Else
                'Otherwise, set the sample_point location value to 'Other'
                samplePointLoc.Append("Other")
            End If
        ElseIf Not eddRow.IsNull("sample_point_loc") AndAlso _
        eddRow.Item("sample_point_loc").ToString.Length > 0 Then
            'Otherwise use the sample_point_loc EDD value
            samplePointLoc.Append(eddRow.Item("sample_point_loc").ToString)

        End If

        Return samplePointLoc.ToString
    End Function

    'use EDD fields in water_source table to set the water_use_loc_purpose field value
    Public Function GetWaterUse(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        ' Uses are appended in a fixed order (domestic, husbandry, irrigation, then the free text
        ' of water_use_other), joined by ", ". A flag counts only if it equals "y" in any case.
        ' Example: domestic "Y", husbandry "N", irrigation "y" and other "pond" give "domestic,
        ' irrigation, pond"; no qualifying values give an empty string.
        Dim water_use_loc_purpose As New StringBuilder

        If (Not eddRow.IsNull("water_use_domestic")) AndAlso eddRow.Item("water_use_domestic").ToString.ToLower.Equals("y") Then
            water_use_loc_purpose.Append("domestic")
        End If

        If Not eddRow.IsNull("water_use_husbandry") AndAlso eddRow.Item("water_use_husbandry").ToString.ToLower.Equals("y") Then
            ' The separator is added only after something has been written, so no leading ", "
            ' appears.
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append("husbandry")
        End If

        If Not eddRow.IsNull("water_use_irrigation") AndAlso eddRow.Item("water_use_irrigation").ToString.ToLower.Equals("y") Then
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append("irrigation")
        End If

        If (Not eddRow.IsNull("water_use_other")) AndAlso eddRow.Item("water_use_other").ToString.Length > 0 Then
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append(eddRow.Item("water_use_other").ToString)
        End If
        Return water_use_loc_purpose.ToString
    End Function

    'use EDD fields in water_source table to set the water_use_loc_purpose field value,
    'cut to at most 20 characters
    Public Function GetWaterUseLocPurpose(ByVal eddRow As DataRow, ByVal targetRow As DataRow) As String

        ' Builds the same string as GetWaterUse, with the same order, separators and "y" test, and
        ' then cuts it.
        Dim water_use_loc_purpose As New StringBuilder
        Dim water_use_loc_purpose_out As String = String.Empty
        If (Not eddRow.IsNull("water_use_domestic")) AndAlso eddRow.Item("water_use_domestic").ToString.ToLower.Equals("y") Then
            water_use_loc_purpose.Append("domestic")
        End If

        If Not eddRow.IsNull("water_use_husbandry") AndAlso eddRow.Item("water_use_husbandry").ToString.ToLower.Equals("y") Then
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append("husbandry")
        End If

        If Not eddRow.IsNull("water_use_irrigation") AndAlso eddRow.Item("water_use_irrigation").ToString.ToLower.Equals("y") Then
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append("irrigation")
        End If

        If (Not eddRow.IsNull("water_use_other")) AndAlso eddRow.Item("water_use_other").ToString.Length > 0 Then
            If water_use_loc_purpose.Length > 0 Then
                water_use_loc_purpose.Append(", ")
            End If
            water_use_loc_purpose.Append(eddRow.Item("water_use_other").ToString)
        End If
        water_use_loc_purpose_out = water_use_loc_purpose.ToString
        ' Left keeps the first 20 characters with no regard for word boundaries. Example:
        ' domestic, husbandry and irrigation together give "domestic, husbandry, irrigation" (31
        ' characters), which is returned as "domestic, husbandry,".
        If Len(water_use_loc_purpose_out) > 20 Then
            water_use_loc_purpose_out = Left(water_use_loc_purpose_out, 20)
        End If
        Return water_use_loc_purpose_out
    End Function

    Public Function HasTreatmentSampLoc(ByVal eddRow As DataRow) As Boolean

        ' Same target split as the other _Sub pairs. The parentheses around IsNull give the same
        ' precedence the unparenthesised forms above already have.
        Return (Not eddRow.IsNull("treatment_samp_loc")) And IsLocationParameter()
    End Function
    Public Function HasTreatmentSampLoc_Sub(ByVal eddRow As DataRow) As Boolean

        Return (Not eddRow.IsNull("treatment_samp_loc")) And IsLocationParameter_Sub()
    End Function

    Public Function HasWaterSourceDate(ByVal eddRow As DataRow) As Boolean
        Return (Not eddRow.IsNull("water_source_date"))
    End Function

    ''' <summary>
    ''' Both target checks use an exact, case-sensitive String.Equals on mapLocationParameter, so a
    ''' value that differs only in case matches neither.
    ''' </summary>
    Public Function IsLocationParameter() As Boolean

        Return mapLocationParameter.Equals("dt_location_parameter")
    End Function
    Public Function IsLocationParameter_Sub() As Boolean
        Return mapLocationParameter.Equals("baseline mapping")
    End Function

    ''' <summary>
    ''' Turns a county code into a lookup description by selecting rt_lookup rows whose remark
    ''' equals the state code and whose lookup_code equals the county code, with single quotes
    ''' doubled for the Select expression. The first matching row's lookup_desc is returned. A null
    ''' county code or no match gives an empty string. The result is returned by assigning to the
    ''' function name.
    ''' </summary>
    Public Function GetCountyCHK(ByVal eddrow As DataRow) As String
        Dim custLookupValue As String

        With eddrow
            If .IsNull("county_code") Then
                GetCountyCHK = String.Empty
            Else
                Dim code As String = .Item("county_code").ToString.Replace("'", "''")
                ' state_code is read without a null check; a null state becomes an empty string,
                ' so the filter then looks for remark=''.
                Dim state As String = .Item("state_code").ToString.Replace("'", "''")

                Dim possibleValues() As DataRow
                possibleValues = CType(Efd.package, DataSet).Tables("rt_lookup").Select(String.Format("remark='{0}' and lookup_code='{1}'", state, code))
                If possibleValues.Length > 0 Then
                    custLookupValue = CStr(possibleValues(0)("lookup_desc"))
                Else
                    custLookupValue = String.Empty
                End If
                GetCountyCHK = custLookupValue
            End If
        End With

    End Function

#End Region

#Region " EDD DataSet Event Handlers "

    'Populate the "facility_name" field of the EDD.
    '  - After edd is imported, facility_name field may not be populated.
    '  - This is needed by format definitions with a required facility_name field.
    Private Sub AutoPopulateFacilityName(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' Column-change handler. When the EDD has no facility_name column it falls back to
        ' facility_code, and that name is then used both to read the facility sheet row and to
        ' write the changed row.
        Dim fieldName As String = "facility_name"

        If Not e.Column.Table.Columns.Contains(fieldName) Then
            'Relaxed EDD, handles EDD without facility_name field.
            fieldName = "facility_code"
        End If

        ' Only a DBNull value is replaced, so a value already entered stays. Writing the field
        ' raises the column-change event again, but the value is no longer DBNull by then, so that
        ' second pass does nothing.
        If e.Row.Item(fieldName).Equals(DBNull.Value) Then
            'must have to use physical table here, since I have to get the actual column
            ' position for the new row, when using default view, have to take deleted rows
            ' into account.
            Dim safetyRows As DataRowCollection = CType(Facility_ReadOnly, DataTable).Rows

            'Use the second row of facility sheet if 1st row is comment row.
            Dim facRow As DataRow = Nothing
            ' With two or more rows, a leading comment row is skipped in favour of row 2. A single
            ' row is used only if it is not a comment. With no rows, or a lone comment row,
            ' nothing is filled.
            If safetyRows.Count > 1 Then
                If Efd.IsCommentRow(safetyRows(0)) Then
                    facRow = safetyRows(1)
                Else
                    facRow = safetyRows(0)
                End If
            ElseIf safetyRows.Count > 0 Then
                If Not Efd.IsCommentRow(safetyRows(0)) Then
                    facRow = safetyRows(0)
                End If
            End If

            If facRow IsNot Nothing Then
                Dim facilityName As String = facRow.Item(fieldName).ToString()
                ' An empty name falls back to that row's facility_code; when fieldName is already
                ' facility_code, this reads the same column again.
                If facilityName.Equals(String.Empty) Then
                    'If facilityName is empty, then use facility_code.
                    facilityName = facRow.Item("facility_code").ToString()
                End If

                e.Row.Item(fieldName) = facilityName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column-change handler that copies the enumerated fields topics, topics2 and attendee into
    ''' their text columns. Names are compared lower-cased, so the column name's case does not
    ''' matter.
    ''' </summary>
    Private Sub SafetyTopicPopulate(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)

        Dim row As DataRow = e.Row

        If row Is Nothing Then
            Return
        End If

        Select Case e.Column.ColumnName.ToLower()
            Case "topics", "topics2", "attendee"
                Dim eddCol As EddColumn = TryCast(e.Column, EddColumn)

                Select Case e.Column.ColumnName.ToLower()
                    Case "topics"
                        ' The destination names differ in form: topic_text for topics, but
                        ' topics2_text and attendee_text for the other two.
                        SafetyTopicPopulateField(row, eddCol, "topics", "topic_text")
                    Case "topics2"
                        SafetyTopicPopulateField(row, eddCol, "topics2", "topics2_text")
                    Case "attendee"
                        SafetyTopicPopulateField(row, eddCol, "attendee", "attendee_text")
                End Select
        End Select
    End Sub


    Private Sub SafetyTopicPopulateField(ByVal row As DataRow, ByVal eddCol As EddColumn, ByVal sourceField As String, ByVal destColumn As String)


        ' A null source leaves the text column as it was rather than clearing it. When the
        ' column's enumeration defines a non-empty separator that appears in the value, each
        ' separator becomes Environment.NewLine. For example, separator ";" and "Heat;Noise" put
        ' "Heat" and "Noise" on separate lines; otherwise the value is copied as text.
        If Not row.IsNull(sourceField) Then
            If eddCol.Enumeration IsNot Nothing AndAlso _
                Not String.IsNullOrEmpty(eddCol.Enumeration.Separator) AndAlso _
                row.Item(sourceField).ToString().Contains(eddCol.Enumeration.Separator) Then
                ' Writing destColumn raises a column-change event for that column, which
                ' SafetyTopicPopulate passes over because its name is not one of the three source
                ' names.
                row.Item(destColumn) = row.Item(sourceField).ToString().Replace(eddCol.Enumeration.Separator, Environment.NewLine)
            Else
                row.Item(destColumn) = row.Item(sourceField).ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for a new sample row. e.Row is created but not yet added to the table when this
    ''' runs, so Rows.Count below counts only earlier rows.
    ''' </summary>
    Private Sub NewSampleRecord(ByVal sender As Object, ByVal e As DataTableNewRowEventArgs)
        'Populate sampler
        If CType(Efd, DataSet).Tables.Contains("General_Info") Then
            ' The sampler is filled only when the new row has none. It comes from the first
            ' non-comment General_Info row whose sampler_1 is non-null, and the search stops at
            ' that row.
            If e.Row.IsNull("sampler") Then
                Dim gi As DataRow() = CType(DirectCast(CType(Efd, DataSet).Tables("General_Info"), EddTable), DataTable).Select
                For Each row As DataRow In gi
                    If Efd.IsCommentRow(row) Then
                        Continue For
                    End If

                    If Not row.IsNull("sampler_1") Then
                        e.Row.Item("sampler") = row.Item("sampler_1")
                        Exit For
                    End If
                Next
            End If
        End If

        'Populate start_depth from latest <sample_date, end_depth>
        If e.Row.Table.Rows.Count > 0 Then
            Dim sys_loc_code As String = e.Row.Item("sys_loc_code").ToString()
            ' When the new row has no sys_loc_code, it takes the last location selected in the
            ' main form's location chooser, if the form and chooser exist and something is
            ' selected; otherwise it stays empty.
            If String.IsNullOrEmpty(sys_loc_code) _
                AndAlso SyreRa.EDGE.Forms.Main.GetInstance IsNot Nothing _
                AndAlso SyreRa.EDGE.Forms.Main.GetInstance.GetLocationChooser IsNot Nothing Then
                Dim locSelected As List(Of DataRow) = SyreRa.EDGE.Forms.Main.GetInstance.GetLocationChooser.GetSelectedLocations()
                If locSelected.Count > 0 Then
                    sys_loc_code = locSelected.Item(locSelected.Count - 1).Item("sys_loc_code").ToString()
                End If
            End If
            Dim prevSample As DataRow = SyreRa.EDGE.Extra.Helpers.EDPHelper.ReturnLatestRecord(e.Row.Table, "sample_date", sys_loc_code)
            ' start_depth is copied from the returned row's end_depth only when the new row has
            ' none, so the new interval begins where that sample ended unless a depth is already
            ' set.
            If prevSample IsNot Nothing AndAlso e.Row.IsNull("start_depth") Then
                e.Row.Item("start_depth") = prevSample.Item("end_depth")
            End If
        End If
    End Sub
#End Region

End Class
