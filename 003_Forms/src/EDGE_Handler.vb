Imports SyreRa.Common.Data
Imports SyreRa.EDP
Imports SyreRa.EDP.Checks
Imports log4net

Partial Public Class EDGE_Handler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Logger
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _Log As ILog = SyreRa.Common.log4net.GetLogger(GetType(EDGE_Handler))

    ''' <summary>
    ''' Connection object
    ''' </summary>
    ''' <remarks></remarks>
    Private Connection As Connection

    ''' <summary>
    ''' Efd file being processed
    ''' </summary>
    Private Efd As EddFormatDefinition

    ''' <summary>
    '''  This script set contains IDATA sample type codes that will be excluded from processing during the ERR21 check
    ''' </summary>
    Private sampleTypeCode_for_ERR21 As System.Collections.Specialized.StringCollection

    ''' <summary>
    ''' curememt dbsamples
    ''' </summary>
    Private _dbSamples As New DataTable

    ''' <summary>
    ''' Stores the locations that currently exist within the db, as a named Dictionary
    ''' </summary>
    ''' <remarks></remarks>
    Private _dbLocations As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Data Provide
    ''' </summary>
    ''' <remarks></remarks>
    Private DataProvider As DataTable


    'Table references
    ''' <summary>
    ''' FieldResults_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private FieldResults_v1 As EddTable

    ''' <summary>
    ''' Location table
    ''' </summary>
    ''' <remarks></remarks>
    Private Location_v1 As EddTable

    ''' <summary>
    ''' LocationParameter table
    ''' </summary>
    ''' <remarks></remarks>
    Private LocationParameter_v1 As EddTable

    ''' <summary>
    ''' Equipment table
    ''' </summary>
    ''' <remarks></remarks>
    Private Equipment_v1 As EddTable

    ''' <summary>
    ''' EquipmentParameter table
    ''' </summary>
    ''' <remarks></remarks>
    Private EquipmentParameter_v1 As EddTable

    ''' <summary>
    ''' EDGE_Historical table
    ''' </summary>
    Private EDGE_Historical As EddTable

    ''' <summary>
    ''' contractMagSPM_Bottles table
    ''' </summary>
    ''' <remarks></remarks>
    Private contractMagSPM_Bottles As EddTable

    ''' <summary>
    ''' Well_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private Well_v1 As DataTable

    ''' <summary>
    ''' FieldSample_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private FieldSample_v1 As EddTable

    ''' <summary>
    ''' Facility_Parameter v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private Facility_Parameter As EddTable

    ''' <summary>
    ''' WaterLevel_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private WaterLevel_v1 As EddTable

    ''' <summary>
    ''' WellConstruction_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private WellConstruction_v1 As EddTable

    ''' <summary>
    ''' Files_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private Files_v1 As EddTable

    ''' <summary>
    ''' SoilGas table
    ''' </summary>
    ''' <remarks></remarks>
    Private SoilGas As EddTable

    ''' <summary>
    ''' WaterLevel_Purge table
    ''' </summary>
    ''' <remarks></remarks>
    Private WaterLevel_Purge As EddTable

    ''' <summary>
    ''' SampleCOCspm table
    ''' </summary>
    Private sampleCOCspm As EddTable

    ''' <summary>
    ''' Facility read only
    ''' </summary>
    Private Facility_ReadOnly As EddTable

    ''' <summary>
    ''' Lithology Field Geo
    ''' </summary>
    ''' <remarks></remarks>
    Private Lithology_field_geo As EddTable

    ''' <summary>
    ''' Lithology_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private Lithology_v1 As EddTable

    ''' <summary>
    ''' DrillActivity table
    ''' </summary>
    ''' <remarks></remarks>
    Private DrillActivity As EddTable

    ''' <summary>
    ''' Task_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private Task_v1 As EddTable

    ''' <summary>
    ''' SampleParameter_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private SampleParameter_v1 As EddTable

    ''' <summary>
    ''' TaskSPM_v1 table
    ''' </summary>
    ''' <remarks></remarks>
    Private TaskSPM_v1 As EddTable

    ''' <summary>
    ''' DrillParameter table
    ''' </summary>
    ''' <remarks></remarks>
    Private DrillParameter As EddTable

    ''' <summary>
    ''' Flow
    ''' </summary>
    ''' <remarks></remarks>
    Private Flow As EddTable

    ''' <summary>
    ''' FlowMeasurement
    ''' </summary>
    ''' <remarks></remarks>
    Private FlowMeasurement As EddTable


    ''' <summary>
    ''' GeoSample_V1
    ''' </summary>
    ''' <remarks></remarks>
    Private GeoSample_v1 As EddTable


    ''' <summary>
    ''' Equipment calibration table
    ''' </summary>
    Private Equip_Calibration As EddTable

    ''' <summary>
    ''' MyDateFormat
    ''' </summary>
    ''' <remarks></remarks>
    Private MyDateformat As String = "yyyy-MM-dd"

    ''' <summary>
    ''' Row represnets which sample row current
    ''' </summary>
    Private sampleRow As DataRow


    ''' <summary>
    ''' List that holds the action levels
    ''' </summary>
    Private actionLevelsList As New List(Of ActionLevel)

    ''' <summary>
    ''' SuStore EDGE User Settings
    ''' </summary>
    Private IsEdge As Boolean

    ''' <summary>
    ''' These four Strings are per-instance state and are Nothing until assigned.
    ''' </summary>
    Private analytic_method As String
    Private fraction As String
    Private test_type As String
    Private column_number As String

    ''' <summary>
    ''' Checks if currently sheets data on load pulling
    ''' </summary>
    Private IsLoading As Boolean

    ''' <summary>
    ''' This variable checks to see if it is EDGE or EDGE Text
    ''' </summary>
    ''' <remarks></remarks>
    Private IsEdgeText As Boolean

    ''' <summary>
    ''' Literal table name. Any lookup by this name depends on the text as written.
    ''' </summary>
    Private Const DNAPL_SAMPLING_NAME As String = "DNAPL_Sampling_v1"

    ''' <summary>
    ''' iGW
    ''' </summary>
    ''' <remarks></remarks>
    Private iGW As Integer

    ''' <summary>
    ''' SetReportableYN
    ''' </summary>
    ''' <remarks></remarks>
    Private setreportableyn As String

    ''' <summary>
    ''' Flag to store all weather data values rather than only last one 
    ''' </summary>
    ''' <remarks></remarks>
    Private PersistentWeatherData As Boolean

    ''' <summary>
    ''' Flag to check field observation result with inspection value
    ''' </summary>
    Private InspectionCheck As Boolean

    ''' <summary>
    ''' Flag to check for empty field results
    ''' </summary>
    Private CheckEmptyFieldResults As Boolean

    ''' <summary>
    ''' GW Segmemt Types
    ''' </summary>
    ''' <remarks></remarks>
    Private segment_END_CAP, segment_FILTER_PACK, segment_GROUTED_ANNULUS, segment_PROTECTIVE_COVER, _
    segment_SCREEN, segment_SUMP, segment_SEAL, segment_SOLID_WELL_RISER, segment_TOP_OF_CAP, segment_BASE_BACKFILL As String

    ''' <summary>
    ''' A new constant for schema SPM
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaSPM As String

    ''' <summary>
    ''' The normal sample type
    ''' </summary>
    ''' <remarks></remarks>
    Private normalType As String


    'Cache - Filtered ID Value 

    ''' <summary>
    ''' Store Filtered ID
    ''' </summary>
    ''' <remarks></remarks>
    Private filtered_id As String

    ''' <summary>
    ''' Compare Check
    ''' </summary>
    ''' <remarks></remarks>
    Private Comp_Check As String
    ''' <summary>
    ''' Schema id for GEO import
    ''' </summary>
    ''' <remarks></remarks>
    Private geoSchemaId As String

    'Cache - Flag to document if equipment should be generated

    ''' <summary>
    ''' Documents if equipment should be created
    ''' </summary>
    ''' <remarks></remarks>
    Private generateEquipment As Boolean

    ''' <summary>
    ''' Documents if solinst series should be created
    ''' </summary>
    Private solinstGoldCreateLevelSeries As Boolean

    'Cache - COC/Schema Values 

    ''' <summary>
    ''' For pulling specific columns from build tables
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaCOCId As String
    ''' <summary>
    ''' Pull Specific Columns from build tables
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaDate As String
    ''' <summary>
    ''' cocdate
    ''' </summary>
    Private cocDate As String
    ''' <summary>
    ''' Schema Date Value
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaDateToEnd As String
    ''' <summary>
    ''' Text characters for spliting
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaSep As String
    ''' <summary>
    ''' Schema id Value
    ''' </summary>
    ''' <remarks></remarks>
    Private schemaID As String
    ''' <summary>
    ''' Start and end depth
    ''' </summary>
    ''' <remarks></remarks>
    Private StartEndDepth As String

    ''' <summary>
    ''' Current Action Level matrix state
    ''' </summary>
    Private schemaActionLevelMatrixCheck As Boolean

    ''' <summary>
    ''' Sample Type codes triggering check for Equipment and Blanking
    ''' </summary>
    Private equipmentBlankingSampleTypes As New List(Of String)

    ''' <summary>
    ''' Document which field Schema value is for FieldWell processing
    ''' </summary>
    Private purgeSchemaField As String

    ''' <summary>
    ''' Document which field Well id value is for FieldWell processing
    ''' </summary>
    Private locationSchemaID As String

    ''' <summary>
    ''' Calculate water level elevation setting
    ''' </summary>
    Private calculateWLElev As String

    ''' <summary>
    ''' Document the locationtypes that EDGE handles
    ''' </summary>
    Private edgeLocTypes As New List(Of String)

    ''' <summary>
    ''' Drill Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private map_param As String

    ''' <summary>
    ''' Val
    ''' </summary>
    ''' <remarks></remarks>
    Private isPopulatedDrillParamBool As Boolean

    ''' <summary>
    ''' Val
    ''' </summary>
    ''' <remarks></remarks>
    Private isPopulateddownholeBool As Boolean

    ''' <summary>
    ''' SampleparamCheck
    ''' </summary>
    ''' <remarks></remarks>
    Private isPopulatedSampleParamBool As Boolean

    ''' <summary>
    ''' Url path
    ''' </summary>
    ''' <remarks></remarks>
    Private signSubmitURL As String

    'Counters that are used by the Publish action to count the successful copy or delete actions.
    Private publicCounter As Integer
    ''' <summary>
    ''' Integer fields start at 0 for each new instance. Counts only accumulate within one handler
    ''' and are not reset unless code assigns them.
    ''' </summary>
    Private copyCounter As Integer

    'Flag that is used to cancel the logic processing on change handlers, as these change handlers are used to complete required fields
    'such as MethodCode = LANDTEC

    ''' <summary>
    ''' Cancel handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private cancelColChangeHandler As Boolean


    'Cache - Flag for field checks

    ''' <summary>
    ''' fieldchecksflag
    ''' </summary>
    ''' <remarks></remarks>
    Private fieldChecks As Boolean

    ''' <summary>
    ''' Document the default value of waterLevelElevationClear
    ''' </summary>
    ''' <remarks></remarks>
    Private waterLevelElevationClear As Boolean

    ''' <summary>
    ''' UseCOC auto select column value
    ''' </summary>
    ''' <remarks></remarks>
    Private useCocAutoSelect As Boolean

    ''' <summary>
    ''' autopopulate coc data while copy sample
    ''' </summary>
    Private CopyResultCheck As Boolean

    ''' <summary>
    ''' purge calulation Method
    ''' </summary>
    Private purgecalcmethod As String

    ''' <summary>
    ''' Enum landtec_fac property
    ''' </summary>
    ''' <remarks></remarks>
    Private enum_landtec_fac As String

    ''' <summary>
    ''' A parameter which stores the COC enumeration
    ''' </summary>
    ''' <remarks></remarks>
    Private cocCreateEnum As String

    ''' <summary>
    ''' A parameter which maps location parameter with facility value
    ''' </summary>
    ''' <remarks></remarks>
    Private mapLocationParameter As String

    ''' <summary>
    ''' User Facility code 
    ''' </summary>
    Private UseFacilityCode As String = String.Empty

    ''' <summary>
    ''' create a sample code for processing
    ''' </summary>
    Private pDisableSampleCodeGeneration As Boolean

    ''' <summary>
    ''' Check performs
    ''' </summary>
    Private performSpmDateCheck As Boolean

    ''' <summary>
    ''' Check nonReportedResults
    ''' </summary>
    Private nonReportedResults As List(Of String)

    ''' <summary>
    ''' Check SysLocCode
    ''' </summary>
    ''' <remarks></remarks>
    Private qcUpdateSysLocCode As Boolean

    ''' <summary>
    ''' String settings like this one are Nothing until assigned, and Nothing differs from an empty
    ''' string in reference comparisons.
    ''' </summary>
    Private primaryorsecondary As String = "primary"

    ''' <summary>
    ''' The equipment activity fields below are plain instance Strings. Each holds Nothing until
    ''' assigned.
    ''' </summary>
    Private equipmentActivityType As String

    Private equipmentActivityTypeCheck As String

    Private equipmentActivityStatus As String

    Private equipmentActivityInstalled As String

    Private equipmentActivityInstalledDate As String

    Private equipmentActivityInuse As String

    Private equipmentActivityInstorage As String

    Private equipmentActivityTestname As String

    ''' <summary>
    ''' Check use advance Action Levels
    ''' </summary>
    ''' <remarks></remarks>
    Private useAdvanceActionLevels As String

    ''' <summary>
    ''' Nothing until assigned, like the other String fields.
    ''' </summary>
    Private fldQualifierValue As String
    Private fldQualifierWarning As String


    ''' <summary>
    ''' String which represent purge calculation Length of Water
    ''' </summary>
    Private purgeLengthOfWater As String

    ''' <summary>
    ''' ParentRowid
    ''' </summary>
    Private edgeParentRowId As String = "EDGE_parent_rowID"

    ''' <summary>
    ''' colSysSampleCod
    ''' </summary>
    Private colSysSampleCode As String

    ''' <summary>
    ''' Purge Start date
    ''' </summary>
    ''' <remarks></remarks>
    Private PurgeStartDate As String

    ''' <summary>
    ''' DoHydraulicContainmentCheck
    ''' </summary>
    ''' <remarks></remarks>
    Private DoHydraulicContainmentCheck As Boolean

    ''' <summary>
    ''' Display what has changed with the sample duration if we should change it. 
    ''' </summary>
    Private sampleDurationWarning As String = String.Empty

    ''' <summary>
    ''' Display what has changed with the sample type code if we should change it
    ''' </summary>
    Private sampleTypeCodeWarning As String = String.Empty

    ''' <summary>
    ''' Display what has changed with the sample matrix code if we should change it
    ''' </summary>
    Private sampleMatrixCodeWarning As String = String.Empty

    ''' <summary>
    ''' Display what has changed with the syslocCode if we should change it. 
    ''' </summary>
    Private sysLocCodeWarning As String = String.Empty

    ''' <summary>
    ''' Datum update
    ''' </summary>
    ''' <remarks></remarks>
    Private datumUpdate As String

    ''' <summary>
    ''' Last file ID checked during extra automatic check
    ''' </summary>
    ''' <remarks>
    ''' This variable is used to limit the need to copy a file back and forth from the facility side.
    ''' </remarks>
    Private lastFileID As Integer


    'Variable to drive the Url of the sign/submit form

    ''' <summary>
    ''' The setter stores the value as given, with no check. Nothing or an empty string passes
    ''' straight through to edpSubmit_Url.
    ''' </summary>
    Public Property Url As String
        Get
            Return Me._url
        End Get
        Set(ByVal value As String)
            Me._url = value
        End Set
    End Property
    ''' <summary>
    ''' Edp Url
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property edpSubmit_Url As String
        Get
            ' Reads the same backing field as Url, with no storage of its own. Assigning Url
            ' therefore changes what this override returns, and a Url that was never set makes
            ' this return Nothing.
            Return Me._url
        End Get
    End Property

    'This code will be the basis for the calibration for Orp and DO values, collected from a smart sensor units.


    'This data structure is the basis for storing the actual parameter codes and the closest pH values used to find the closest
    'two values for linear estimation

    Private ElrezoCalibrationParamCodes As List(Of List(Of String))

    'This dictionary takes a given ShortId, and will link each parameter acccording to the ParameterCodeIndex and the
    'pH point collected, and store the actual Adjustment values

    Private ElrezoCalibrationPHAdjustments As Dictionary(Of Short, Dictionary(Of Short, Double))

    ''' <summary>
    ''' Nothing until assigned. Check for Nothing before reading columns from it.
    ''' </summary>
    Private currentUpdatingLithologyRow As DataRow

    'This variable facilitates the No Task Rich Text field to not crash due to missing values.

    ''' <summary>
    ''' Held as a String, not a number, so arithmetic needs a parse. An empty or non-numeric value
    ''' fails that parse.
    ''' </summary>
    Private _volPurge As String

    ''' <summary>
    ''' Also a String. Convert it before doing time arithmetic, and expect the conversion to fail on
    ''' empty or malformed text.
    ''' </summary>
    Private _ElaspsedTime As String

    ''' <summary>
    ''' Nothing until created. The Dictionary indexer throws for an absent key, so use TryGetValue
    ''' where a name may be missing.
    ''' </summary>
    Private mappingChemNameToMethod As Dictionary(Of String, String)

    ''' <summary>
    ''' Nothing until assigned. Check for Nothing before reading rows from it.
    ''' </summary>
    Private SiteInspectionTable As EddTable

    Private SiteInspectionASTTable As EddTable

    Private SiteInspectionUSTTable As EddTable

    ''' <summary>
    ''' Held as a String, while FacilityID is an Integer. Comparing the two needs a conversion
    ''' first.
    ''' </summary>
    Private currentSiteInspectionFacilityId As String

#Region " EDGE Database Caching variables "

    ''' <summary>
    ''' Key = cocMag.name, value = cocmag.id
    ''' </summary>
    Private _cocMagIdsCache As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Key = cocMag.name + "|" + cocmagmember.name, value = cocmagmember.id
    ''' </summary>
    Private _cocMagMembersIdsCache As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Key = cocMag.name  + "|" + cocmagmember.name + "|" + cocbottles.name value = cocbottles.id
    ''' </summary>
    Private _cocMagContIdsCache As Dictionary(Of String, Integer)

#End Region

#Region "Caching for Solinst Logger Series"

    ''' <summary>
    ''' Psi from Pressure value retrieved from data logger
    ''' </summary>
    ''' <remarks></remarks>
    Private currentPSIValue As Double

    ''' <summary>
    ''' Depth from ght Retrieved from Datalogger
    ''' </summary>
    ''' <remarks></remarks>
    Private currentWaterDepth As Double

    ''' <summary>
    ''' Last datarows
    ''' </summary>
    ''' <remarks></remarks>
    Private _lastSampleDataRow As DataRow

#End Region

#Region "Units Caching"

#End Region

#Region "Caching for Field Logger Data"

    ''' <summary>
    ''' Field_logger_data table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TABLE_FIELD_LOGGER_DATA As String = "field_logger_data"

    ''' <summary>
    ''' Field_logger_data_header table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TABLE_FIELD_LOGGER_DATA_HEADER As String = "field_logger_data_header"

    ''' <summary>
    ''' To Store last datarows for datalogger samples
    ''' </summary>
    ''' <remarks></remarks>
    Private _lastDataLoggerSampleDataRow As DataRow

#End Region

#Region " Solinst Logger Preloading "

    ''' <summary>
    ''' Kept as a field rather than a local, so its value outlives the call that set it and is
    ''' shared by all code in this instance. Read it only right after the parse that fills it.
    ''' </summary>
    Private _tempParseDouble As Double

#End Region


    '----------------------------------------
    'Live Logger Constant Variables
    '----------------------------------------

    Private Const TABLE_LIVE_LOGGER_DATA As String = "Live_Logger_Data"

    'Live Log and General Comments
    Private Const TABLE_LIVE_LOGGER_DATA_HEADER As String = "Live_Logger_Data_Header"


#Region " Solinst Logger Constant Values "

    ''' <summary>
    ''' Series names kept as literal text. Anything located by these names depends on this exact
    ''' spelling.
    ''' </summary>
    Private Const SERIES_LEVEL As String = "Level"
    Private Const SERIES_ELEVATION As String = "Elevation"

    'Comment details
    Private Const COMMENT_NAME_POSITION As Integer = 0
    ''' <summary>
    ''' Zero-based positions: 0 picks the first element and 1 the second. COMMENT_NAME_POSITION must
    ''' stay different from this value, or both would read the same element.
    ''' </summary>
    Private Const COMMENT_DATA_POSITION As Integer = 1

    ''' <summary>
    ''' Same values as the comment positions, but kept as separate constants. Changing this pair
    ''' leaves the comment pair unchanged, and the reverse also holds.
    ''' </summary>
    Private Const COLUMN_DATE_POSITION As Integer = 0
    Private Const COLUMN_FIELD_POSITION As Integer = 1

    ''' <summary>
    ''' Table names as literal strings. Editing a value changes which table is addressed, while
    ''' renaming the constant does not.
    ''' </summary>
    Private Const TABLE_SOLINST_BAROLOGGER As String = "Solinst_Barologger"
    Private Const TABLE_SOLINST_GOLDLEVEL As String = "Solinst_GoldLevel"

    ''' <summary>
    ''' The hyphen in "In-Situ" is part of the name, so keep it when editing or comparing.
    ''' </summary>
    Private Const TABLE_INSITU_TROLL As String = "In-Situ_LevelTroll"
    Private Const TABLE_INSITU_LEVEL500 As String = "In-Situ_Level500"

    ''' <summary>
    ''' Literal table name. The same rule applies as for the logger tables above: the value matters,
    ''' not the constant name.
    ''' </summary>
    Private Const TABLE_LANDTEC_GA2000 As String = "Landtec_GEM2000_GA2000"

#End Region

#Region " Elevation "

    ''' <summary>
    ''' Current elevation value for the set Location
    ''' </summary>
    Private _elevationValue As Single?
    ''' <summary>
    ''' Transducer value retrieved from Location
    ''' </summary>
    ''' <remarks></remarks>
    Private _heightOfTransducer As Single?

#End Region

#Region " Data Retrieval Variables "

#End Region

#Region " Static Remarks for sample type results inserted into the database"

    ''' <summary>
    ''' When assigning remarks to the samples in the database, there is no need to add static remarks that are already
    ''' present in the database and have an expiration date into the future. So we will just reference this structure
    ''' once on initialization and add it into the database if it is not originally found.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared RemarkTiming As Dictionary(Of String, Tuple(Of DateTime, Integer))

#End Region

    ''' <summary>
    ''' Nothing until assigned, as is the stream table below.
    ''' </summary>
    Private LakeFieldObsrv As EddTable

    Private StreamFieldObsrv As EddTable

    ''' <summary>
    ''' Holds the dataLogger entries
    ''' </summary>
    ''' <remarks></remarks>
    Private dataLogger As DataTable

    ''' <summary>
    ''' Current File Id
    ''' </summary>
    ''' <remarks></remarks>
    Private FileID As Integer

    ''' <summary>
    ''' Document when updating a record via button
    ''' </summary>
    ''' <remarks></remarks>
    Private updatingRecord As Boolean
    ''' <summary>
    ''' Store current updating datarows
    ''' </summary>
    ''' <remarks></remarks>
    Private currentUpdatingRow As DataRow

#Region " Flow "

#End Region


    ''' <summary>
    ''' List storage of the handler objects used for the extra checks
    ''' </summary>
    ''' <remarks></remarks>
    Private _PluginHandlerObjects As List(Of Object)

    ''' <summary>
    ''' Typed as Object, so every member use needs a cast or late binding. A wrong type shows up at
    ''' run time, not compile time. It is Nothing until assigned.
    ''' </summary>
    Private _customSampleCodeObject As Object

#Region "Well Redevelopment EDD data"

    'Well Redevelop Columns

    Private Const COLUMN_WELL_DEV_TYPE As String = "development_type"
    ''' <summary>
    ''' The string values here, not the constant names, are the column names. Keep a value such as
    ''' "IntervVol" exactly as written, because changing the text changes which column is addressed.
    ''' The constant name can be renamed without that effect.
    ''' </summary>
    Private Const COLUMN_WELL_DEV_ITERVAL_VOL As String = "IntervVol"
    Private Const COLUMN_WELL_DEV_DATE As String = "redevelopment_date"
    Private Const COLUMN_WELL_DEV_START_TIME As String = "StartTime"
    Private Const COLUMN_WELL_DEV_STOP_TIME As String = "StopTime"
    Private Const COLUMN_WELL_DEV_TOTAL_TIME As String = "TotalTime"
    Private Const COLUMN_WELL_DEV_TOTAL_VOL As String = "TotalVol"
    Private Const COLUMN_WELL_DEV_TOTAL_VOL_DEV As String = "TotalVolDev"
    Private Const COLUMN_WELL_DEV_FLOW As String = "FlowRate"
    Private Const COLUMN_WELL_DEV_FLOW_DEV As String = "FlowRateDev"

    'Well Redevelop remap code

    Private Const REMAP_CODE_WELL_DEV As String = "EDGE_Well_Redevelop"
    ''' <summary>
    ''' Remap code values used together with REMAP_CODE_WELL_DEV. The text must match the stored
    ''' code exactly for a lookup by it to find anything.
    ''' </summary>
    Private Const REMAP_CODE_WELL_DEV_PARM As String = "DEV_PARAMETER"
    ''' <summary>
    ''' Same rule as the parameter remap code: the literal text is what gets compared, not the
    ''' constant name.
    ''' </summary>
    Private Const REMAP_CODE_WELL_DEV_UNIT As String = "DEV_PARAM_UNIT"

#End Region

    ''' <summary>
    ''' Shared, so one value serves every EDGE_Handler instance in the process. It starts False once
    ''' and is never reset just because a new handler is created; whatever sets it to True affects
    ''' all later instances too.
    ''' </summary>
    Private Shared HeaderRowProcessed As Boolean = False

End Class
