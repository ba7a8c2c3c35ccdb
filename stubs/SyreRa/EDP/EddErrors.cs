// Stand-in for the host's EDD error codes: the codes the parts raise, disable or name; the numbers
// written in a name (ERR13, ..._63) are its value.
namespace SyreRa.EDP
{
    public enum EddErrors
    {
        Required = 1, DataError, Warning, NotMatch, RequiredField, EmptyRequiredField, UnitOfMeasureRequired,
        InappropriateNullValue = 8, DataValueInvalid = 9, DataRangeOutOfRange = 10, IncorrectValue, UnexpectedValue,
        ERR13 = 13, ERR16 = 16, Date01 = 19, InvalidDate, InvalidDateTimeFormat, DateNotWithinRange, DateSampleDateDumbFail,
        N_01 = 31, N_07 = 37, ValueOutsideOfRange_13 = 40, CalculatedWLWarning_63 = 63,
        DuplicateEntryError = 70, ExpectedValueMismatch, ValueMustBeAboveStartDepth, ValueNotSpecified, OutOfBounds,
        Need_All_items, SubmitValueUnvalid, CommentRequired, FLD_QUALIFIER_NOT_IN_RECORD, NSTShouldNotBeReported,
        ActionLevelsFieldError, MissingMeasureDatum, MissingOffset, NoLinkedLevelSeries, FACILITY_CODE_ERR03,
        DataLoggerMissingConstantValues, DataLoggerMissingWaterConstantValues, EDGE_SPECIES_ERR03, EDGE_SPECIES_ERR04,
        EDGE_SPECIES_ERR06, EDGE_SPECIES_ERR07, HydraulicGradientError_109 = 109,
        ERR137 = 137,
        InconsistantUnitsOnSameRecordInFile = 201, ParameterAliasesPartialDuplicatesParameterName, DuplicateTestType,
        InvalidTestType, MissingEQuISLocationName, MultipleOrEmptyMasterTaskCode, EdgeLocationIDNotUniqueGenMode,
        ExtraneousRodElevations, SampleLocTypeNotAssociatedwithGroupCode, MismatchingGroupNameAndCode, MissingGroupCode,
        SubLocationNotUnderLocation, MismatchingSubLocationParentNames, DuplicateCoordinateResult, InvalidCoordinateResult,
        InvalidCoordinateDictionary, CorruptionInSampleHeaderData, EmptyResultField, EmptyResultField2,
        CicorrectedCoordinateResult, NonNDCoordinateResult, ResultsFieldExceeded, DuplicateDepthResult, InvalidDepthResult,
        DuplicateSampleDate, NonNumericData, InvalidFieldParameterMapping, FieldingParameterNotPresentInEDGE,
        InvalidFieldMapping, SampleDurationLessThanZero, InvalidSysLocationCode, MissingDefaultSampleTypeCode,
        MissingOrIncompleteSystemSamplecode, SampleIDNotFound, SystemSampleCodeNotFound, DuplicateSampleID,
        InvalidSampleDateTime, InvalidSysSampleCode, GenerateSysSampleCode, EquipmentBinaryTypeMissing,
        WellMeasureDepthNotPopulated, WeatherParametersToBePopulated, MissingBlankParameterName, MissingLogicalFieldName,
        InvalidLogicalFieldName, InvalidSystemSamplecode, DataLoggerDataNotMatching, ElevationSplittingError,
        LnaplAmountOfProduct, SystemSampleNotFound, EqIdNAError, EquipmentMissingDateInstalled,
        EquipmentActivityDateRequired, MissingUnits, InvalidStartEndDepths
    }
}
