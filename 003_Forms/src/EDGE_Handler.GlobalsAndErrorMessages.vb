#Region "Imports"

Imports System.Data.SqlClient
Imports Vet = SyreRa.EDP.EddValidationErrorType
Imports ESI = SyreRa.EDP.TypeConverterHelper
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDP.Checks
Imports SyreRa.WellReading
Imports System.Web.Services.Protocols
Imports System.Text.RegularExpressions
Imports System.IO
Imports SyreRa.EDP
Imports SyreRa.EDGE.Common
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.EDGE.DatabaseManagement.EdgeObjects
Imports DRAREVAN
Imports SyreRa.EDP.Common.Utilities
Imports System.Reflection

#End Region

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler


    ''' <summary>
    ''' The comment indicator is read from the EDGE options only when running inside EDGE. Otherwise
    ''' the CommentIndicator getter falls back to Efd on the first read.
    ''' </summary>
    Sub New()

        If DetermineIsEdge Then
            SetCommentIndicator()
        End If

        ' "STRING".GetType() is System.String, the same as GetType(String).
        _dbSamples.Columns.Add("sys_sample_code", "STRING".GetType())
        ' This column accepts only DateTime values or DBNull.
        _dbSamples.Columns.Add("sample_date", GetType(DateTime))
        _dbSamples.Columns.Add("sys_loc_code", "STRING".GetType())
        ' With sys_sample_code as the primary key, adding a second row with the same code throws
        ' ConstraintException, and a row can be found by its code with Rows.Find.
        _dbSamples.PrimaryKey = {_dbSamples.Columns("sys_sample_code")}
    End Sub
    ''' <summary>
    ''' The members take the values 0, 1 and 2 in declaration order. Any stored or compared number
    ''' depends on that order, so new members belong at the end.
    ''' </summary>
    Public Enum ERR21OptEnum
        DenyEntry
        AllowChangeAndRetain
        AllowChangeAndDeleteOriginal
    End Enum
    ''' <summary>
    ''' When the base value is Nothing or empty, the first read copies it from Efd and keeps it. If
    ''' Efd is also Nothing, the empty or Nothing value is returned and the copy is tried again on
    ''' the next read. Once a non-empty array is assigned, the fallback is no longer used.
    ''' </summary>
    Public Property CommentIndicator() As String()
        Get
            If MyBase.CommentIndicator Is Nothing OrElse MyBase.CommentIndicator.Length = 0 Then
                If Not Efd Is Nothing Then
                    MyBase.CommentIndicator = Efd.CommentIndicator
                End If
            End If
            Return MyBase.CommentIndicator
        End Get
        Set(ByVal value As String())
            MyBase.CommentIndicator = value
        End Set
    End Property
    Public Sub SetCommentIndicator()
        ' Only the first indicator from the EDGE general options is kept. That list must hold at
        ' least one entry, or this line throws IndexOutOfRangeException.
        CommentIndicator() = New String() {SyreRa.EDGE.Forms.Main.GetInstance.GetEdpOptions().GeneralOptions.CommentIndicator(0)}

    End Sub


#Region "constructor"
    ''' <summary>
    ''' These statuses are applied to each EddError object at the moment it is assigned, so every
    ''' new error set starts with the same checks disabled or downgraded. Value must not be Nothing,
    ''' because SetStatus is called on it right away. A line added here changes that check for every
    ''' load that goes through this handler.
    ''' </summary>
    Public Overrides Property Err() As SyreRa.EDP.EddError
        Get
            Return MyBase.Err
        End Get
        Set(ByVal Value As SyreRa.EDP.EddError)

            _Err = Value
            _Err.SetStatus(EddErrors.MismatchingSubLocationParentNames, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.DuplicateCoordinateResult, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.CorruptionInSampleHeaderData, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidFieldParameterMapping, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.FieldingParameterNotPresentInEDGE, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.SampleDurationLessThanZero, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidSysLocationCode, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            ' This check, DataLoggerDataNotMatching, ElevationSplittingError and EqIdNAError are
            ' set to Warning. Every other status set in this block is Disabled.
            _Err.SetStatus(EddErrors.MissingDefaultSampleTypeCode, SyreRa.EDP.EddError.ErrorStatus.Warning)
            _Err.SetStatus(EddErrors.MissingOrIncompleteSystemSamplecode, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.SampleIDNotFound, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.SystemSampleCodeNotFound, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.DuplicateSampleID, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidSampleDateTime, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidSysSampleCode, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.GenerateSysSampleCode, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.EquipmentBinaryTypeMissing, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.WellMeasureDepthNotPopulated, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.WeatherParametersToBePopulated, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.MissingBlankParameterName, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.MissingLogicalFieldName, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidLogicalFieldName, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidSystemSamplecode, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.DataLoggerDataNotMatching, SyreRa.EDP.EddError.ErrorStatus.Warning)
            _Err.SetStatus(EddErrors.ElevationSplittingError, SyreRa.EDP.EddError.ErrorStatus.Warning)
            _Err.SetStatus(EddErrors.InvalidCoordinateDictionary, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InconsistantUnitsOnSameRecordInFile, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(CType(113, SyreRa.EDP.EddErrors), SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.SystemSampleNotFound, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.EqIdNAError, SyreRa.EDP.EddError.ErrorStatus.Warning)
            _Err.SetStatus(EddErrors.LnaplAmountOfProduct, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.EquipmentMissingDateInstalled, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.EquipmentActivityDateRequired, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.MissingUnits, SyreRa.EDP.EddError.ErrorStatus.Disabled)
            _Err.SetStatus(EddErrors.InvalidStartEndDepths, SyreRa.EDP.EddError.ErrorStatus.Disabled)

        End Set
    End Property

    ''' <summary>
    ''' gets the Error type message based on the error message code passed in
    ''' </summary>
    ''' <param name="err">integer representation of the Edd_Error Enumeration</param>
    ''' <returns>custom message for error or one of the base error messages</returns>
    Public Overrides Function ErrorMessage(ByVal err As SyreRa.EDP.EddErrors) As String
        ' The resource numbers do not follow the enum order and have gaps, so each pairing has to
        ' be kept by name rather than by position. Codes not listed here fall back to the base
        ' message.
        Select Case err
            Case EddErrors.InconsistantUnitsOnSameRecordInFile
                Return My.Resources.Resources.CustomError1
            Case EddErrors.ParameterAliasesPartialDuplicatesParameterName
                Return My.Resources.Resources.CustomError2
            Case EddErrors.DuplicateTestType
                Return My.Resources.Resources.CustomError3
            Case EddErrors.InvalidTestType
                Return My.Resources.Resources.CustomError4
            Case EddErrors.MissingEQuISLocationName
                Return My.Resources.Resources.CustomError5
            Case EddErrors.MultipleOrEmptyMasterTaskCode
                Return My.Resources.Resources.CustomError6
            Case EddErrors.EdgeLocationIDNotUniqueGenMode
                Return My.Resources.Resources.CustomError7
            Case EddErrors.ExtraneousRodElevations
                Return My.Resources.Resources.CustomError8
            Case EddErrors.SampleLocTypeNotAssociatedwithGroupCode
                Return My.Resources.Resources.CustomError9
            Case EddErrors.MismatchingGroupNameAndCode
                Return My.Resources.Resources.CustomError10
            Case EddErrors.MissingGroupCode
                Return My.Resources.Resources.CustomError11
            Case EddErrors.SubLocationNotUnderLocation
                Return My.Resources.Resources.CustomError12
            Case EddErrors.MismatchingSubLocationParentNames
                Return My.Resources.Resources.CustomError13
            Case EddErrors.DuplicateCoordinateResult
                Return My.Resources.Resources.CustomError14
            Case EddErrors.InvalidCoordinateResult
                Return My.Resources.Resources.CustomError15
            Case EddErrors.InvalidCoordinateDictionary
                Return My.Resources.Resources.CustomError16
            Case EddErrors.CorruptionInSampleHeaderData
                Return My.Resources.Resources.CustomError17
            Case EddErrors.EmptyResultField
                Return My.Resources.Resources.CustomError18
            Case EddErrors.EmptyResultField2
                Return My.Resources.Resources.CustomError19
            Case EddErrors.CicorrectedCoordinateResult
                Return My.Resources.Resources.CustomError20
            Case EddErrors.NonNDCoordinateResult
                Return My.Resources.Resources.CustomError21
            Case EddErrors.ResultsFieldExceeded
                Return My.Resources.Resources.CustomError22
            Case EddErrors.DuplicateDepthResult
                Return My.Resources.Resources.CustomError23
            Case EddErrors.InvalidDepthResult
                Return My.Resources.Resources.CustomError24
            Case EddErrors.DuplicateSampleDate
                Return My.Resources.Resources.CustomError25
            Case EddErrors.NonNumericData
                Return My.Resources.Resources.CustomError26
            Case EddErrors.InvalidFieldParameterMapping
                Return My.Resources.Resources.CustomError50
            Case EddErrors.FieldingParameterNotPresentInEDGE
                Return My.Resources.Resources.CustomError51
            Case EddErrors.InvalidFieldMapping
                Return My.Resources.Resources.CustomError52
            Case EddErrors.SampleDurationLessThanZero
                Return My.Resources.Resources.CustomError53
            Case EddErrors.InvalidSysLocationCode
                Return My.Resources.Resources.CustomError54
            Case EddErrors.MissingDefaultSampleTypeCode
                Return My.Resources.Resources.CustomError55
            Case EddErrors.MissingOrIncompleteSystemSamplecode
                Return My.Resources.Resources.CustomError56
            Case EddErrors.SampleIDNotFound
                Return My.Resources.Resources.CustomError57
            Case EddErrors.SystemSampleCodeNotFound
                Return My.Resources.Resources.CustomError58
            Case EddErrors.DuplicateSampleID
                Return My.Resources.Resources.CustomError59
            Case EddErrors.InvalidSampleDateTime
                Return My.Resources.Resources.CustomError60
            Case EddErrors.InvalidSysSampleCode
                Return My.Resources.Resources.CustomError61
            Case EddErrors.GenerateSysSampleCode
                Return My.Resources.Resources.CustomError63
            Case EddErrors.EquipmentBinaryTypeMissing
                Return My.Resources.Resources.CustomError64
            Case EddErrors.WellMeasureDepthNotPopulated
                Return My.Resources.Resources.CustomError65
            Case EddErrors.WeatherParametersToBePopulated
                Return My.Resources.Resources.CustomError66
            Case EddErrors.MissingBlankParameterName
                Return My.Resources.Resources.CustomError67
            Case EddErrors.MissingLogicalFieldName
                Return My.Resources.Resources.CustomError68
            Case EddErrors.InvalidLogicalFieldName
                Return My.Resources.Resources.CustomError69
            Case EddErrors.InvalidSystemSamplecode
                Return My.Resources.Resources.CustomError70
            Case EddErrors.DataLoggerDataNotMatching
                Return My.Resources.Resources.CustomError71
            Case EddErrors.ElevationSplittingError
                Return My.Resources.Resources.CustomError72
            Case EddErrors.DuplicateEntryError
                Return My.Resources.Resources.CustomError73
            Case EddErrors.LnaplAmountOfProduct
                Return My.Resources.Resources.CustomError112
            Case EddErrors.SystemSampleNotFound
                Return My.Resources.Resources.CustomError101
            Case EddErrors.EqIdNAError
                Return My.Resources.Resources.CustomError102
            Case EddErrors.EquipmentMissingDateInstalled
                Return My.Resources.Resources.CustomError113
            Case EddErrors.EquipmentActivityDateRequired
                Return My.Resources.Resources.CustomError114
            Case EddErrors.MissingUnits
                Return My.Resources.Resources.CustomError115
            Case EddErrors.InvalidStartEndDepths
                Return My.Resources.Resources.CustomError116
            Case Else
                Return MyBase.ErrorMessage(err)
        End Select
    End Function

#End Region

#Region "enumeration functions"
    ''' <summary>
    ''' used to call the other functions that are necessary for using this handler
    ''' </summary>
    ''' <param name="EnumName">name of the EDGE enumeration trying to be read</param>
    ''' <returns>boolean true = use this handler</returns>
    ''' <remarks>when a call is made to read an EDGE enimeration this is the part that figures out if you want to use this
    ''' handler.  For all those events that you do want to use you just always return true.</remarks>
    Public Function UseHandler(ByVal EnumName As String) As Boolean
        ' This always returns True, so every EDGE enumeration is read through this handler
        ' whatever EnumName holds.
        Return True
    End Function
#End Region


#Region "global variables"
    ''' <summary>
    ''' Holds the Group Codes for all fields
    ''' </summary>
    ''' <remarks></remarks>
    Public groupCodes As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Cache data
    ''' </summary>
    ''' <remarks></remarks>
    Public dicTempData As Dictionary(Of String, Dictionary(Of String, Object))

    ''' <summary>
    ''' Holds the Document Types for all artifacts
    ''' </summary>
    ''' <remarks></remarks>
    Public docTypes As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' List of folders for documents
    ''' </summary>
    ''' <remarks></remarks>
    Public folderList As New List(Of String)

    ''' <summary>
    ''' List of Group Members related to a well
    ''' </summary>
    ''' <remarks></remarks>
    Public groupMemberList As New List(Of String)

    ''' <summary>
    ''' List of QC Types
    ''' </summary>
    ''' <remarks></remarks>
    Public qctypelist As New List(Of String)

    ''' <summary>
    ''' List of Sample Qc Types
    ''' </summary>
    ''' <remarks></remarks>
    Public sampleQCTypes As New List(Of String)


    ''' <summary>
    ''' Name of the column containing the drill_date data, excluding this column from recorded activity evaluation
    ''' </summary>
    ''' <remarks></remarks>
    Public dtw_column As String = String.Empty

    ''' <summary>
    ''' offset of the barometric data
    ''' </summary>
    ''' <remarks></remarks>
    Public baroTimeOffset As String = String.Empty

    ''' <summary>
    ''' Comonents for COC Id
    ''' </summary>
    ''' <remarks></remarks>
    Public COCIdSettingsIndicators() As String = {"DATETIME", "SAMPLER", "LOC", "LAB"}

    ''' <summary>
    ''' Depth_tolerance for well measure
    ''' </summary>
    ''' <remarks></remarks>
    Public depthTolerance As String = String.Empty

    ''' <summary>
    ''' Sampler resource code
    ''' </summary>
    ''' <remarks></remarks>
    Public samplerResource As String = String.Empty

    ''' <summary>
    ''' URL for SignSubmit
    ''' </summary>
    ''' <remarks></remarks>
    Private _url As String = String.Empty

#End Region

#Region "Global Variables & Related Enumerations"
    ''' <summary>
    ''' Smart Calibration Module - METHODS SET UP AS COUNTER PAIRS
    ''' </summary>
    ''' <remarks></remarks>
    Public SmartCalibrationCodes As New List(Of List(Of String))() From {
        New List(Of String)() From {"cal_pH_bufTemp", "cal_pH7AD", "cal_pH4AF", "cal_pH10AD", "cal_pH7AF", "cal_pH4AD", "cal_pH10AF"},
        New List(Of String)() From {"specific conductance section", "cal_speccond_check", "cal_speccond1AF", "cal_speccond1AD", "cal_speccond2AF", "cal_speccond2AD"},
        New List(Of String)() From {"cal_ORP_Temp cal_ORP_method", "cal_ORP_CalibAF", "cal_ORP_CalibAD"},
        New List(Of String)() From {"temperature section", "cal_tempNIST", "cal_tempYSI"},
        New List(Of String)() From {"turbidity section", "cal_Turb1AF", "cal_Turb1AD", "cal_Turb2AF", "cal_Turb2AD", "cal_Turb3AF", "cal_Turb3AD"},
        New List(Of String)() From {"cal_DO_Temp cal_DO_BP cal_DO_COND", "cal_DO_100AF", "cal_DO_AfterAF", "cal_DO_LcsAF", "cal_DO_LcsdAF", "cal_DO_100AD", "cal_DO_AfterAD", "cal_DO_LcsAD", "cal_DO_LcsdAD"}
    }
    'Dictionary of Dictionaries. 1st dictionary is the pH matching up with the second dictionary. pH_Temp, Tempeature value.
    '<fuction>
    '=INDEX(A4:W27,1+IF(V3=0,0,1)+IF(Y3=0,0,1)+IF(C3=0,0,1)+IF(E3=0,0,1)+IF(G3=0,0,1)+IF(I3=0,0,1)+IF(N3=0,0,1)+IF(Q3=0,0,1)+IF(X3=0,0,1),MATCH(
    '    VLOOKUP(B3,$A$4:$B$27,2)-VLOOKUP(D3,$A$4:$B$27,2),
    '        VLOOKUP(AC3,$W$4:$X$27,2),0)
    '        )
    Public SmartCalibrationAdjustments As New Dictionary(Of Short, Dictionary(Of Short, Double))() From {
        {4, New Dictionary(Of Short, Double)() From {
            {0, 4.01}, {1, 4.01}, {2, 4}, {3, 4}, {4, 3.99}, {5, 3.99}, {6, 3.99}, {7, 3.99}, {8, 4}, {9, 4}, {10, 4}, {11, 4}, {12, 4}, {13, 3.99}, {14, 3.99}, {15, 3.99}, {16, 3.99}, {17, 3.99}, {18, 4},
            {19, 4}, {20, 4}, {21, 4}, {22, 4}, {23, 4}, {24, 4}, {25, 4}, {26, 4}, {27, 4}, {28, 4}, {29, 4.01}, {30, 4.01}, {31, 4.01}, {32, 4.01}, {33, 4.02}, {34, 4.02}, {35, 4.02}, {36, 4.02}, {37, 4.02},
            {38, 4.03}, {39, 4.03}, {40, 4.03}
        }},
        {7, New Dictionary(Of Short, Double)() From {
            {0, 7.13}, {1, 7.13}, {2, 7.12}, {3, 7.11}, {4, 7.1}, {5, 7.1}, {6, 7.1}, {7, 7.09}, {8, 7.08}, {9, 7.07}, {10, 7.07}, {11, 7.07}, {12, 7.06}, {13, 7.06}, {14, 7.05}, {15, 7.05}, {16, 7.05},
            {17, 7.04}, {18, 7.03}, {19, 7.02}, {20, 7.02}, {21, 7.02}, {22, 7.01}, {23, 7.01}, {24, 7}, {25, 7}, {26, 7}, {27, 7}, {28, 6.99}, {29, 6.99}, {30, 6.99}, {31, 6.99}, {32, 6.99}, {33, 6.98},
            {34, 6.98}, {35, 6.98}, {36, 6.98}, {37, 6.98}, {38, 6.97}, {39, 6.97}, {40, 6.97}
        }},
        {10, New Dictionary(Of Short, Double)() From {
            {0, 10.24}, {1, 10.24}, {2, 10.25}, {3, 10.25}, {4, 10.26}, {5, 10.26}, {6, 10.24}, {7, 10.22}, {8, 10.2}, {9, 10.19}, {10, 10.19}, {11, 10.18}, {12, 10.17}, {13, 10.15}, {14, 10.13},
            {15, 10.12}, {16, 10.1}, {17, 10.09}, {18, 10.08}, {19, 10.07}, {20, 10.06}, {21, 10.04}, {22, 10.03}, {23, 10.02}, {24, 10.01}, {25, 10}, {26, 9.99}, {27, 9.98}, {28, 9.96}, {29, 9.95},
            {30, 9.94}, {31, 9.93}, {32, 9.92}, {33, 9.92}, {34, 9.91}, {35, 9.9}, {36, 9.89}, {37, 9.88}, {38, 9.87}, {39, 9.86}, {40, 9.85}
        }}
    }

    ''' <summary>
    ''' These six groups follow the same order as SmartCalibrationCodes: pH, specific conductance,
    ''' ORP, temperature, turbidity and dissolved oxygen. The first entry of each group is a section
    ''' label or several codes joined by spaces, not a single parameter code, so it will not match
    ''' one parameter code directly.
    ''' </summary>
    Public DukeCalibrationParamCodes As New List(Of List(Of String))() From {
        New List(Of String)() From {"cal_pH_bufTemp", "cal_pH7_cal", "cal_pH4_cal", "cal_pH10_cal", "cal_pH7_cal2", "cal_pH4_cal2", "cal_pH10_cal2"},
        New List(Of String)() From {"specific conductance section", "cal_speccond_check", "cal_speccond_3", "cal_speccond_1", "cal_speccond_2", "cal_speccond_4", "cal_speccond_5"},
        New List(Of String)() From {"cal_ORP_Temp cal_ORP_method", "cal_ORP7_Calib", "cal_ORP7_Calib_2", "cal_ORP4_Calib", "cal_ORP4_Calib_2"},
        New List(Of String)() From {"temperature section", "cal_temp1", "cal_temp2", "cal_temp3", "cal_temp4", "cal_temp5", "cal_temp6"},
        New List(Of String)() From {"turbidity section", "cal_Turb", "cal_Turb2", "cal_Turb3", "cal_Turb4", "cal_Turb5", "cal_Turb6"},
        New List(Of String)() From {"cal_DO_Temp cal_DO_BP cal_DO_COND", "cal_DO_100", "cal_DO_Cal_After", "cal_DO_Lcs", "cal_DO_Lcsd", "cal_DO_100_2", "cal_DO_Cal_After_2", "cal_DO_Lcs_2", "cal_DO_Lcsd_2"}
    }
    ''' <summary>
    ''' The outer key is the nominal buffer pH (4, 7 or 10). The inner key is a whole-degree
    ''' temperature from 0 to 40, and the value is the expected buffer reading at that temperature.
    ''' For example, the pH 7 buffer reads 7.00 at 25 and 7.07 at 10, and the pH 10 buffer reads
    ''' 10.00 at 25. Another buffer, or a temperature outside 0 to 40 or not rounded to a whole
    ''' number, has no entry, so the indexer throws KeyNotFoundException. The values match
    ''' SmartCalibrationAdjustments, but the two are separate objects and a change to one does not
    ''' reach the other.
    ''' </summary>
    Public DukeCalibrationPHAdjustments As Dictionary(Of Short, Dictionary(Of Short, Double)) = New Dictionary(Of Short, Dictionary(Of Short, Double))() From {
        {4, New Dictionary(Of Short, Double)() From {
            {0, 4.01}, {1, 4.01}, {2, 4}, {3, 4}, {4, 3.99}, {5, 3.99}, {6, 3.99}, {7, 3.99}, {8, 4}, {9, 4}, {10, 4}, {11, 4}, {12, 4}, {13, 3.99}, {14, 3.99}, {15, 3.99}, {16, 3.99}, {17, 3.99}, {18, 4},
            {19, 4}, {20, 4}, {21, 4}, {22, 4}, {23, 4}, {24, 4}, {25, 4}, {26, 4}, {27, 4}, {28, 4}, {29, 4.01}, {30, 4.01}, {31, 4.01}, {32, 4.01}, {33, 4.02}, {34, 4.02}, {35, 4.02}, {36, 4.02}, {37, 4.02},
            {38, 4.03}, {39, 4.03}, {40, 4.03}
        }},
        {7, New Dictionary(Of Short, Double)() From {
            {0, 7.13}, {1, 7.13}, {2, 7.12}, {3, 7.11}, {4, 7.1}, {5, 7.1}, {6, 7.1}, {7, 7.09}, {8, 7.08}, {9, 7.07}, {10, 7.07}, {11, 7.07}, {12, 7.06}, {13, 7.06}, {14, 7.05}, {15, 7.05}, {16, 7.05},
            {17, 7.04}, {18, 7.03}, {19, 7.02}, {20, 7.02}, {21, 7.02}, {22, 7.01}, {23, 7.01}, {24, 7}, {25, 7}, {26, 7}, {27, 7}, {28, 6.99}, {29, 6.99}, {30, 6.99}, {31, 6.99}, {32, 6.99}, {33, 6.98},
            {34, 6.98}, {35, 6.98}, {36, 6.98}, {37, 6.98}, {38, 6.97}, {39, 6.97}, {40, 6.97}
        }},
        {10, New Dictionary(Of Short, Double)() From {
            {0, 10.24}, {1, 10.24}, {2, 10.25}, {3, 10.25}, {4, 10.26}, {5, 10.26}, {6, 10.24}, {7, 10.22}, {8, 10.2}, {9, 10.19}, {10, 10.19}, {11, 10.18}, {12, 10.17}, {13, 10.15}, {14, 10.13},
            {15, 10.12}, {16, 10.1}, {17, 10.09}, {18, 10.08}, {19, 10.07}, {20, 10.06}, {21, 10.04}, {22, 10.03}, {23, 10.02}, {24, 10.01}, {25, 10}, {26, 9.99}, {27, 9.98}, {28, 9.96}, {29, 9.95},
            {30, 9.94}, {31, 9.93}, {32, 9.92}, {33, 9.92}, {34, 9.91}, {35, 9.9}, {36, 9.89}, {37, 9.88}, {38, 9.87}, {39, 9.86}, {40, 9.85}
        }}
    }

    Public updatingLithology As Boolean = False

    ''' <summary>
    ''' Flag used to ignore any field checks
    ''' </summary>
    ''' <remarks></remarks>
    Public ignoreFieldResultChecks As Boolean = False

    ''' <summary>
    ''' group code used to identify lnapl locations
    ''' </summary>
    ''' <remarks></remarks>
    Public lnaplGroupCode As String = "lnapl_location"
#End Region


    ''' <summary>
    ''' Relationship between a field in the grid and the field in the validation test
    ''' </summary>
    ''' <remarks></remarks>
    Private _validationField As Dictionary(Of String, String)

#Region "public variables"

    ''' <summary>
    ''' Flag used to indicate a commit has been called while loading an EDD
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared EDDCommitFlag As Boolean

    ''' <summary>
    ''' List of task codes that are to be entered as Inactive.
    ''' </summary>
    ''' <remarks></remarks>
    Public taskCodes As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Group code used for the facility object
    ''' </summary>
    ''' <remarks></remarks>
    Public facilityGroupCode As String = String.Empty

    ''' <summary>
    ''' Flag used for the behavior when a facility record does not exist
    ''' </summary>
    ''' <remarks></remarks>
    Public createFacilityRecord As Boolean = True

    ''' <summary>
    ''' list of sample time zones
    ''' </summary>
    ''' <remarks></remarks>
    Public cachedTimes As Dictionary(Of String, Date)

    ''' <summary>
    ''' A flag for the equipment id check
    ''' </summary>
    ''' <remarks></remarks>
    Public genEQFlag As Boolean

#End Region

#Region "Query Fields"
    ''' <summary>
    ''' Cache of COC Ids
    ''' </summary>
    ''' <remarks></remarks>
    Public _cocIdCache As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Cache of sample Ids
    ''' </summary>
    ''' <remarks></remarks>
    Public _sampleIdCache As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Collects SeriesIds to be used loading data from Solinst data loggers
    ''' </summary>
    ''' <remarks></remarks>
    Public seriesIds As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    ''' <summary>
    ''' Stores LoggerIDs to be used loading data from Solinst data loggers
    ''' </summary>
    ''' <remarks></remarks>
    Public loggerIds As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    ''' <summary>
    ''' Current Logger Code, used when constant values are sent by probe handlers
    ''' </summary>
    ''' <remarks></remarks>
    Public currentDataLoggerId As String = String.Empty

    ''' <summary>
    ''' Current Logger Code, used when constant values are sent by probe handlers
    ''' </summary>
    ''' <remarks></remarks>
    Public currentDataLoggerCode As String = String.Empty

    ''' <summary>
    ''' stores the constant values for each logger
    ''' </summary>
    ''' <remarks></remarks>
    Public retrievedConstantValues As New Dictionary(Of String, ConstanValues)

#End Region

#Region "LNAPL Loca"
    ''' <summary>
    ''' Parameter Code used for Amount of Product during LNAPL Loca
    ''' </summary>
    ''' <remarks></remarks>
    Public amtOfProduct As String

    Public transducerSeries As New Dictionary(Of String, Boolean)
    Public lastCode As String = String.Empty
    Public lastValue As String = String.Empty

    Private _inSituUnistStored As Boolean = False
#End Region

#Region "units dictionary variables for DEP handler"
    'these variables added to handler to better facilitate file not needing to open each time
    Public units As New Dictionary(Of String, String)
#End Region

    Public lastDataRetrivalResult As Boolean = True



#Region "Data Store Variable for Contaminants"
    Private _labMatrixCodeStore As New Dictionary(Of String, String)
#End Region

    ''' <summary>
    ''' This starts at -1 until it is assigned, so a test for an unset facility must compare with
    ''' -1, not 0.
    ''' </summary>
    Public FacilityID As Integer = -1

#Region "Global"

    Private _waterLevelDataCheckReset As Boolean = False

    Public flowCoeff As New Dictionary(Of String, Coefficients)
#End Region

#Region "WELL REDEV VALUES"
    ''' <summary>
    ''' ExtendDepthFrom stores the custom field value: 494
    ''' </summary>
    Public ExtendDepthFrom As String

    Public VALUE_WELL_REDEV_SYSLOCCODE As String = ""
    Public VALUE_WELL_REDEV_DEVTYPE As String = ""
#End Region

    Public populate_measured_depth_of_well As Boolean = False

    ''' <summary>
    ''' Field initializers run before the rest of Sub New. This checker therefore receives the
    ''' handler before the sample table has its columns and primary key and before the comment
    ''' indicator is set. Anything the Result constructor reads from the handler will see that empty
    ''' state.
    ''' </summary>
    Friend resultChecker As SyreRa.EDP.Checks.Result = New SyreRa.EDP.Checks.Result(Me)

End Class
