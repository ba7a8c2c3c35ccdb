Imports System.Data.SqlClient
Imports SyreRa.Common.GIS
Imports SyreRa.Common.Data
Imports SyreRa.Common.WinForms
Imports SyreRa.Common.Data.EQUIS_Spatial
Imports System.Data.SqlDbType
Imports System.Drawing
Imports System.Data.Odbc
Imports SyreRa.EDP.EDD.Common
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports SyreRa.Registration
Imports XmlSchema = System.Xml.Schema

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler

#Region "Declarations"
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Wires this handler into one format definition. It caches the tables, lets plug-ins attach
    ''' first, attaches column, row and load handlers for the current mode, and then reads format
    ''' settings from the schema's enum includes and from st_config. After that it attaches the
    ''' handlers that depend on those settings and hands over to the plug-ins again. Several
    ''' handlers attached here read fields, such as the segment_* codes, that are only set further
    ''' down, and they read them when a load or edit runs, not when they are attached.
    ''' </summary>
    Public Overrides Sub AddDataHandlers(ByRef Efd As SyreRa.EDP.EddFormatDefinition)
        ' The connection comes from the package and can be Nothing. Every later block that runs a
        ' query first tests Efd.package.Connection for Nothing.
        Connection = Efd.package.Connection
        ' Stored before any handler is attached, because handlers such as AddFieldBatchPartner,
        ' CheckBelleVo and AfterDataLoad read Efd and Efd.package when they run.
        Me.Efd = Efd
        ' IsEdge must be known before any handler is attached, because many registrations below
        ' depend on it.
        IsEdge = DetermineIsEdge()

        ' Most of these tables get handlers below with no Nothing test, so the format must define
        ' them. Only Facility_Parameter, Facility_ReadOnly, Flow, Flow_Measurement and
        ' Equipment_Parameter_v1 are tested before use.
        DataProvider = Efd.Tables("DataProvider_v1")

        FieldResults_v1 = Efd.Tables("FieldResults_v1")
        Location_v1 = Efd.Tables("Location_v1")
        LocationParameter_v1 = Efd.Tables("LocationParameter_v1")
        Equipment_v1 = Efd.Tables("Equipment_v1")
        EquipmentParameter_v1 = Efd.Tables("Equipment_Parameter_v1")
        ' Outside EDGE, AfterDataLoad empties this table once its load ends, and the Files_v1 row
        ' named edge_historical.txt is dropped in the same pass.
        EDGE_Historical = Efd.Tables("EDGE_Historical")
        ' After a load this table gets the shared AfterDataLoad. Outside EDGE, unless coc_export
        ' is coc_analysis, it also gets BlankTable, and its Files_v1 row
        ' contractmagspm_bottles.txt is dropped.
        contractMagSPM_Bottles = Efd.Tables("ContractMagSPM_Bottles")
        Facility_Parameter = Efd.Tables("Facility_Parameter")
        ' FieldSample_v1 collects the most handlers, added at several points in this method: the
        ' checks, sample code generation, batch partners, COC auto-select, inspection, lake and
        ' stream, and the field data checks. Their run order on one edit follows the order in
        ' which they are added.
        FieldSample_v1 = Efd.Tables("FieldSample_v1")
        ' In this method SampleParameter_v1 is used only by InspectionCheck_SampleParameter_v1,
        ' which is attached in EDGE when the schema switches InspectionCheck on.
        SampleParameter_v1 = Efd.Tables("SampleParameter_v1")
        ' Task_v1 gets TaskCodeGeneration only in EDGE. It gets both shared load handlers in every
        ' mode.
        Task_v1 = Efd.Tables("Task_v1")

        ' SoilGas gets no load handlers here. It gets NewGenericRecord in EDGE and
        ' SoilGasDataCheck when field_checks_yn is on.
        SoilGas = Efd.Tables("SoilGas")
        ' Well_v1 gets only CheckWell_v1 in this method, in both modes.
        Well_v1 = Efd.Tables("Well_v1")
        ' WaterLevel_v1 gets CheckWaterLevel_v1 and AfterDataLoad in every mode, NewGenericRecord
        ' in EDGE, and WaterLevelDataCheck when field checks are on.
        WaterLevel_v1 = Efd.Tables("WaterLevel_v1")
        TaskSPM_v1 = Efd.Tables("TaskSPM_v1")

        ' WaterLevel_Purge gets CheckWaterLevel_Purge and the shared BeforeDataLoad and
        ' AfterDataLoad pair. AfterDataLoad has no branch for it, so for this table it only clears
        ' IsLoading.
        WaterLevel_Purge = Efd.Tables("WaterLevel_Purge")
        DrillActivity = Efd.Tables("DrillActivity_v1")
        ' Cached but given no handler in this method. After a Files_v1 load, its file row
        ' samplecocspm_v1.txt is removed.
        sampleCOCspm = Efd.Tables("SampleCOCSPM_v1")

        ' Files_v1 gets the shared load pair, whose AfterDataLoad branch drops the listed package
        ' file rows. At the very end of this method it also gets a CreateOrder extended property
        ' of 200.
        Files_v1 = Efd.Tables("Files_v1")

        ' Outside EDGE, AfterDataLoad rewrites this table's segment_type values with the segment_*
        ' fields resolved near the end of the Try below, and then normalises depths and diameters
        ' row by row.
        WellConstruction_v1 = Efd.Tables("WellConstruction_v1")
        Lithology_field_geo = Efd.Tables("lithology_field_geo")
        ' Both lithology tables share AfterDataLoad. Its branch fills a null end depth from
        ' GetEndDepth, using a different material and start-depth column name for each table.
        Lithology_v1 = Efd.Tables("Lithology_v1")

        ' Facility_ReadOnly can be missing. When it is present it gets FillFacility in EDGE,
        ' BeforeDataLoad in every mode, and AfterFacilityDataLoad once a load ends.
        Facility_ReadOnly = Efd.Tables("Facility_ReadOnly")
        ' Cached only. No handler is attached to DrillParameter in this method.
        DrillParameter = Efd.Tables("DrillParameter")
        Flow = Efd.Tables("Flow")
        FlowMeasurement = Efd.Tables("Flow_Measurement")
        ' Both observation tables must be present before any of their handlers, or the
        ' FieldSample_v1 lake and stream check, is attached.
        LakeFieldObsrv = Efd.Tables("LakeFieldObsrv")
        StreamFieldObsrv = Efd.Tables("StreamFieldObsrv")
        ' GeoSample_v1 gets only CheckGeoSample here, in both modes, and no load handlers.
        GeoSample_v1 = Efd.Tables("GeoSample_v1")

        ' Equip_Calibration gets its column check, both shared load handlers, and NewGenericRecord
        ' for new rows in EDGE.
        Equip_Calibration = Efd.Tables("Equip_Calibration")
        ' Plug-ins are found and get their BeforeAddDataHandlers call before any handler in this
        ' class is attached. Event handlers run in the order they were added, so handlers a
        ' plug-in adds here run ahead of this class's handlers for the same event.
        DetectPluginHandlerObjects()

        For Each o In _PluginHandlerObjects
            o.BeforeAddDataHandlers(Efd)
        Next

        ' Every column handler attached between here and the first IsEdge block applies in EDGE
        ' and outside it alike.
        AddHandler Equip_Calibration.ColumnChanged, AddressOf CheckEquip_Calibration

        AddHandler FieldResults_v1.ColumnChanged, AddressOf CheckFieldResults_v1
        AddHandler WaterLevel_v1.ColumnChanged, AddressOf CheckWaterLevel_v1
        AddHandler WaterLevel_Purge.ColumnChanged, AddressOf CheckWaterLevel_Purge
        AddHandler DrillActivity.ColumnChanged, AddressOf CheckDrillActivity
        ' Location_v1 gets a ColumnChanged check here and a ColumnChanging check just below, so
        ' one edit reaches CheckLocation_v1a with the proposed value before CheckLocation_v1 sees
        ' the stored one.
        AddHandler Location_v1.ColumnChanged, AddressOf CheckLocation_v1
        ' ColumnChanging runs before the new value is stored, so this handler and
        ' CheckFieldSample_v1_before_value_change see the proposed value. The ColumnChanged
        ' handlers see the stored value.
        AddHandler Location_v1.ColumnChanging, AddressOf CheckLocation_v1a
        AddHandler LocationParameter_v1.ColumnChanged, AddressOf CheckLocationParameter_v1
        ' CheckWell_v1 is the only handler Well_v1 receives.
        AddHandler Well_v1.ColumnChanged, AddressOf CheckWell_v1
        AddHandler FieldSample_v1.ColumnChanged, AddressOf CheckFieldSample_v1
        ' Handlers run in the order they are added. So on each FieldSample_v1 change,
        ' CheckFieldSample_v1 runs before sample code generation.
        AddHandler FieldSample_v1.ColumnChanged, AddressOf SampleCodeGeneration

        AddHandler FieldSample_v1.ColumnChanging, AddressOf CheckFieldSample_v1_before_value_change

        ' The batch partner rows are kept in step only in EDGE, on row creation and deletion.
        If IsEdge Then
            ' RowDeleting fires while the sample row still holds its values, so the partner rows
            ' that point at it can still be found by its codes.
            AddHandler FieldSample_v1.RowDeleting, AddressOf RemoveFieldBatchPartner
            ' TableNewRow fires when NewRow is called, before the row joins the table.
            ' AddFieldBatchPartner therefore works with the values the new row has at that moment,
            ' and if its EDGE_rowID is still empty it adds no partners.
            AddHandler FieldSample_v1.TableNewRow, AddressOf AddFieldBatchPartner
        End If

        ' TaskCodeGeneration and CheckEquipment_v1 are attached only in EDGE. Outside it, Task_v1
        ' and Equipment_v1 get only load handlers.
        If IsEdge Then
            AddHandler Task_v1.ColumnChanged, AddressOf TaskCodeGeneration
            AddHandler Equipment_v1.ColumnChanged, AddressOf CheckEquipment_v1

            If Facility_Parameter IsNot Nothing Then
                ' Facility_Parameter's column handlers exist only in EDGE. Outside EDGE the table
                ' gets only the load pair attached further down.
                AddHandler Facility_Parameter.ColumnChanged, AddressOf AutoPopulateParamUnitAndParamCode
                AddHandler Facility_Parameter.BeforeDataLoad, AddressOf BeforeDataLoad
                AddHandler Facility_Parameter.AfterDataLoad, AddressOf AfterDataLoad
            End If
            If Facility_ReadOnly IsNot Nothing Then
                ' AutoPopulateFacilityName needs both facility tables. It is added after
                ' AutoPopulateParamUnitAndParamCode, so it runs second on each Facility_Parameter
                ' change.
                If Facility_Parameter IsNot Nothing Then AddHandler Facility_Parameter.ColumnChanged, AddressOf AutoPopulateFacilityName
                ' FillFacility reacts to edits of Facility_ReadOnly itself, and only in EDGE.
                AddHandler Facility_ReadOnly.ColumnChanged, AddressOf FillFacility
            End If
        End If

        ' Attached in both modes. GeoSample_v1 gets no other handler here.
        AddHandler GeoSample_v1.ColumnChanged, AddressOf CheckGeoSample

        ' WellConstruction_v1 edits are checked in both modes, while the load-time segment rewrite
        ' in AfterDataLoad applies only outside EDGE.
        AddHandler WellConstruction_v1.ColumnChanged, AddressOf CheckWellConstruction_v1
        AddHandler Lithology_field_geo.ColumnChanged, AddressOf Checklithology_field_geo
        AddHandler Lithology_field_geo.AfterDataLoad, AddressOf AfterDataLoad

        AddHandler Lithology_v1.ColumnChanged, AddressOf CheckLithology_v1
        AddHandler Lithology_v1.AfterDataLoad, AddressOf AfterDataLoad

        If Facility_Parameter IsNot Nothing Then
            AddHandler Facility_Parameter.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Facility_Parameter.AfterDataLoad, AddressOf AfterDataLoad

        End If

        ' BeforeDataLoad only sets IsLoading, and that is one flag on this handler, shared by
        ' every table. So a load on any table in this list suspends the IsLoading-guarded
        ' handlers, such as CheckBelleVo and the batch-partner handlers, on every table until some
        ' AfterDataLoad clears the flag.
        AddHandler Equip_Calibration.BeforeDataLoad, AddressOf BeforeDataLoad
        If Facility_ReadOnly IsNot Nothing Then AddHandler Facility_ReadOnly.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler EDGE_Historical.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler contractMagSPM_Bottles.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler FieldSample_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler Lithology_field_geo.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler WaterLevel_Purge.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler DrillActivity.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler Files_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler WellConstruction_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler Location_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler LocationParameter_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler Equipment_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler Task_v1.BeforeDataLoad, AddressOf BeforeDataLoad
        AddHandler FieldResults_v1.BeforeDataLoad, AddressOf BeforeDataLoad

        ' AfterDataLoad clears IsLoading first and then runs only the branch for the loaded
        ' table's name. Tables with no branch there, such as Location_v1 or Task_v1, only get the
        ' flag cleared.
        AddHandler Equip_Calibration.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler Location_v1.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler LocationParameter_v1.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler Equipment_v1.AfterDataLoad, AddressOf AfterDataLoad

        AddHandler FieldSample_v1.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler WaterLevel_Purge.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler DrillActivity.AfterDataLoad, AddressOf AfterDataLoad

        AddHandler Lithology_field_geo.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler Files_v1.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler WellConstruction_v1.AfterDataLoad, AddressOf AfterDataLoad
        ' Facility_ReadOnly uses its own after-load handler instead of the shared AfterDataLoad.
        If Facility_ReadOnly IsNot Nothing Then AddHandler Facility_ReadOnly.AfterDataLoad, AddressOf AfterFacilityDataLoad
        AddHandler EDGE_Historical.AfterDataLoad, AddressOf AfterDataLoad
        ' Outside EDGE, when coc_export is not coc_analysis, BlankTable is attached to this table
        ' further down, after this handler. The table is then emptied after AfterDataLoad has run
        ' on it.
        AddHandler contractMagSPM_Bottles.AfterDataLoad, AddressOf AfterDataLoad
        AddHandler Task_v1.AfterDataLoad, AddressOf AfterDataLoad
        ' Outside EDGE, this AfterDataLoad drops FieldResults_v1 rows that PopulateCMSFieldResult
        ' rejects. AfterResultsLoad, attached at the end of this method, later removes
        ' SENSOR_REMAP_ERROR rows from what is left.
        AddHandler FieldResults_v1.AfterDataLoad, AddressOf AfterDataLoad
        ' TaskSPM_v1 gets only its own after-load handler. No BeforeDataLoad is attached to it.
        AddHandler TaskSPM_v1.AfterDataLoad, AddressOf AfterTASKSPMLoad
        ' This is attached after AfterDataLoad on FieldResults_v1, so RefreshChecks runs once that
        ' load step has finished. DataColumChanged is added to every table at this point. For each
        ' table it runs after the column handlers already attached above, and before handlers
        ' added later, such as COCAutoSelect, InspectionCheck and the field-check handlers.
        If IsEdge Then
            AddHandler FieldResults_v1.AfterDataLoad, AddressOf RefreshChecks
            For Each dt As SyreRa.EDP.EddTable In Me.Efd.Tables
                ' Only the tables in Efd.Tables when this loop runs get the modification tracking.
                ' Each item is cast to EddTable as the loop reads it.
                AddHandler dt.ColumnChanged, AddressOf DataColumChanged
            Next
        End If
        ' WaterLevel_v1 gets AfterDataLoad but no BeforeDataLoad, so its load does not set
        ' IsLoading. Its AfterDataLoad branch fills a blank dip_or_elevation with DIP outside
        ' EDGE, and the call still clears the shared flag.
        AddHandler WaterLevel_v1.AfterDataLoad, AddressOf AfterDataLoad

        ' Both flow tables must exist for either one to get handlers. Load handlers are attached
        ' in every mode, while the column handlers are attached only in EDGE.
        If Flow IsNot Nothing AndAlso FlowMeasurement IsNot Nothing Then
            If IsEdge Then
                AddHandler Flow.ColumnChanged, AddressOf Flow_ColumnChanged
                AddHandler FlowMeasurement.ColumnChanged, AddressOf FlowMeasure_ColumnChanged
            End If
            AddHandler FlowMeasurement.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler FlowMeasurement.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler Flow.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Flow.AfterDataLoad, AddressOf AfterDataLoad
        End If

        If LakeFieldObsrv IsNot Nothing AndAlso StreamFieldObsrv IsNot Nothing Then
            ' Each observation table gets a ColumnChanging handler, which sees the proposed value,
            ' and then two ColumnChanged handlers, which run in the order they are added: the
            ' table check first, the sample check second.
            AddHandler LakeFieldObsrv.ColumnChanging, AddressOf ChangeLakeFieldObsrv
            AddHandler LakeFieldObsrv.ColumnChanged, AddressOf CheckLakeFieldObsrv
            AddHandler LakeFieldObsrv.ColumnChanged, AddressOf CheckLakeSampleFieldObsrv
            AddHandler StreamFieldObsrv.ColumnChanging, AddressOf ChangeStreamFieldObsrv
            AddHandler StreamFieldObsrv.ColumnChanged, AddressOf CheckStreamFieldObsrv
            AddHandler StreamFieldObsrv.ColumnChanged, AddressOf CheckStreamSampleFieldObsrv
            ' Added to FieldSample_v1 after sample code generation and, in EDGE, after
            ' DataColumChanged, so this check sees the sample row as those handlers left it.
            AddHandler FieldSample_v1.ColumnChanged, AddressOf CheckFieldSampleLakeStream_v1
        End If
        ' Well_Redevelopment is optional and looked up by name on each use. On an edit,
        ' CheckWell_Redevelopment runs before WellRedevelopment_ColumnChanged.
        If Efd.Tables.Contains("Well_Redevelopment") Then
            AddHandler Efd.Tables("Well_Redevelopment").ColumnChanged, AddressOf CheckWell_Redevelopment
            AddHandler Efd.Tables("Well_Redevelopment").ColumnChanged, AddressOf WellRedevelopment_ColumnChanged
            ' Deletions in this table get their own RowDeleting handler, which fires while the
            ' row's values are still readable.
            AddHandler Efd.Tables("Well_Redevelopment").RowDeleting, AddressOf WellRedevelopment_RowDeleting
        End If
        If Efd.Tables.Contains("FieldSample_MultiLocation") Then
            AddHandler Efd.Tables("FieldSample_MultiLocation").ColumnChanged, AddressOf CheckFieldSampleMultiLocation
            ' This table uses RefreshFieldSampleMultiLocationData instead of the shared
            ' AfterDataLoad and gets no BeforeDataLoad, so loading it neither sets nor clears
            ' IsLoading here.
            AddHandler Efd.Tables("FieldSample_MultiLocation").AfterDataLoad, AddressOf RefreshFieldSampleMultiLocationData
        End If
        ' ColumnChanging here, so CheckEquipmentLocation sees the proposed value before it is
        ' stored.
        If Efd.Tables.Contains("Equipment_Location") Then AddHandler Efd.Tables("Equipment_Location").ColumnChanging, AddressOf CheckEquipmentLocation
        If Efd.Tables.Contains("measurement_equipment") Then AddHandler Efd.Tables("measurement_equipment").ColumnChanged, AddressOf CheckMeasurement_equipment
        ' Each calibration and operation-check table is optional, and each gets one ColumnChanged
        ' handler of its own, in both modes.
        If Efd.Tables.Contains("YSIPreTripCalib_SpCond") Then AddHandler Efd.Tables("YSIPreTripCalib_SpCond").ColumnChanged, AddressOf CheckYSIPreTripCalib_SpCond
        If Efd.Tables.Contains("YSIPreTripCalib_ORP") Then AddHandler Efd.Tables("YSIPreTripCalib_ORP").ColumnChanged, AddressOf CheckYSIPreTripCalib_ORP
        If Efd.Tables.Contains("YSIPreTripCalib_PH") Then AddHandler Efd.Tables("YSIPreTripCalib_PH").ColumnChanged, AddressOf CheckYSIPreTripCalib_PH
        If Efd.Tables.Contains("YSIPreTripCalib_DO") Then AddHandler Efd.Tables("YSIPreTripCalib_DO").ColumnChanged, AddressOf CheckYSIPreTripCalib_DO
        If Efd.Tables.Contains("YSIPreTripCalib_Temp") Then AddHandler Efd.Tables("YSIPreTripCalib_Temp").ColumnChanged, AddressOf CheckYSIPreTripCalib_Temp
        If Efd.Tables.Contains("Op_Check_PH_ORP_COND") Then AddHandler Efd.Tables("Op_Check_PH_ORP_COND").ColumnChanged, AddressOf CheckOp_Check_PH_ORP_COND
        If Efd.Tables.Contains("Op_Check_DO") Then AddHandler Efd.Tables("Op_Check_DO").ColumnChanged, AddressOf CheckOp_Check_DO
        If Efd.Tables.Contains("Op_Check_Turb") Then AddHandler Efd.Tables("Op_Check_Turb").ColumnChanged, AddressOf CheckOp_Check_Turb

        ' Optional tables get handlers only when the format defines them.
        If Efd.Tables.Contains(DNAPL_SAMPLING_NAME) Then
            ' The table name comes from DNAPL_SAMPLING_NAME. The Updating handler sees the
            ' proposed value and the Updated handler the stored one.
            AddHandler Efd.Tables(DNAPL_SAMPLING_NAME).ColumnChanging, AddressOf CheckWaterLevel_Custom_v1_Updating
            AddHandler Efd.Tables(DNAPL_SAMPLING_NAME).ColumnChanged, AddressOf CheckWaterLevel_Custom_v1_Updated
        End If

        ' ColumnChanged is attached here before ColumnChanging. The attach order does not change
        ' which one fires first, because for any single edit a DataTable raises ColumnChanging
        ' before ColumnChanged.
        If Efd.Tables.Contains("WaterQuality_v1") Then
            AddHandler Efd.Tables("WaterQuality_v1").ColumnChanged, AddressOf WaterQuality_v1_Updated
            AddHandler Efd.Tables("WaterQuality_v1").ColumnChanging, AddressOf WaterQuality_v1_Updating
        End If

        ' Survey_Info_v2 gets the shared load pair, so IsLoading is set for its load and cleared
        ' at the end of it.
        If Efd.Tables.Contains("Survey_Info_v2") Then
            AddHandler Efd.Tables("Survey_Info_v2").BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Efd.Tables("Survey_Info_v2").ColumnChanged, AddressOf CheckSurvey_Info_v2
            AddHandler Efd.Tables("Survey_Info_v2").AfterDataLoad, AddressOf AfterDataLoad
        End If

        If Efd.Tables.Contains("SiteInspection_UST_Tank_v1") Then
            ' Both tank tables share NewTankRecord for new rows, in both modes.
            AddHandler Efd.Tables("SiteInspection_UST_Tank_v1").TableNewRow, AddressOf NewTankRecord
        End If

        If Efd.Tables.Contains("SiteInspection_AST_Tank_v1") Then
            AddHandler Efd.Tables("SiteInspection_AST_Tank_v1").TableNewRow, AddressOf NewTankRecord
        End If

        If Efd.Tables.Contains("SpeciesSample") Then
            ' SpeciesSample gets one column check and no load handlers.
            AddHandler Me.Efd.Tables("SpeciesSample").ColumnChanged, AddressOf CheckSpeciesSample
        End If

        If (EquipmentParameter_v1 IsNot Nothing) Then
            AddHandler EquipmentParameter_v1.BeforeDataLoad, AddressOf BeforeDataLoad

            ' SmartCheck sits between the load pair and runs on Equipment_Parameter_v1 edits in
            ' both modes.
            AddHandler EquipmentParameter_v1.ColumnChanged, AddressOf SmartCheck
            AddHandler EquipmentParameter_v1.AfterDataLoad, AddressOf AfterDataLoad
        End If

        ' Any exception between here and the matching Catch is logged and shown to the user, but
        ' AddDataHandlers still goes on. The logger tables, the field-check handlers, the plug-in
        ' after-hooks and the Files_v1 create order are attached after this Try, so they are set
        ' up even when schema or lookup reading fails.
        Try
            ' A local flag, so the CheckFilterIDs setting only decides whether CheckBelleVo is
            ' attached during this call. It is not kept on the handler.
            Dim isSPMSouthCoast As Boolean = False
            ' Only the includes of the format's schema are scanned here. Types declared directly
            ' in Efd.Schema are not read by this loop, and includes are visited in the order
            ' Includes holds them.
            For Each si As System.Xml.Schema.XmlSchemaInclude In Efd.Schema.Includes.OfType(Of System.Xml.Schema.XmlSchemaInclude)()
                ' The "-enum" test ignores case and matches anywhere in the include's location.
                If si.SchemaLocation.ToLower.Contains("-enum") Then
                    For Each item As XmlSchema.XmlSchemaObject In si.Schema.Items
                        ' Items that are not simple types have no name and match no case.
                        ' A matching simple type is read as a restriction.
                        Dim eid As String = TryCast(item, XmlSchema.XmlSchemaSimpleType)?.Name
                        Select Case eid
                            Case "action_levels"
                                ' Facets are matched by type name. Pattern, length and other
                                ' restriction facets are skipped.
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    ' Facets are recognised by their exact runtime type name, so
                                    ' only XmlSchemaEnumerationFacet objects themselves pass this
                                    ' test.
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' The action level is built from the trimmed value
                                            ' alone, and its location is set afterwards only when
                                            ' the facet supplies one.
                                            Dim al As ActionLevel = New ActionLevel(val)
                                            Dim loc As String = String.Empty
                                            ' The first extra attribute on the facet, whatever its
                                            ' name, is taken as the action level's location. A
                                            ' facet with no extra attribute, or a blank one, gives
                                            ' an action level with no location. Duplicate values
                                            ' are all added.
                                            Dim attrs() As System.Xml.XmlAttribute = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).UnhandledAttributes
                                            If attrs IsNot Nothing AndAlso attrs.Length > 0 Then
                                                loc = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).UnhandledAttributes(0).Value.Trim()
                                                If loc.Length > 0 Then
                                                    al.Location = loc
                                                End If
                                            End If
                                            ' actionLevelsList is not cleared in this method, so
                                            ' values from every include that defines action_levels
                                            ' are added, in include order.
                                            actionLevelsList.Add(al)
                                        End If
                                    End If
                                Next
                            ' Pattern for the single-value settings below: the first enumeration
                            ' facet with a non-empty trimmed value wins. Empty values are skipped,
                            ' and later values are ignored. If no include defines the type, the
                            ' field keeps the value it had before this method ran. If several
                            ' includes define it, the last include read sets it.
                            Case "sampleid_spm"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' The text settings read this way keep the trimmed
                                            ' value exactly as written. No case change and no
                                            ' check against a known set of values is applied, so
                                            ' code that reads them sees the spelling used in the
                                            ' schema.
                                            schemaSPM = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "normalsampletypecode"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            normalType = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "use_filtered_in_sampleid"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            filtered_id = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "composite_check"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            Comp_Check = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            ' Flag pattern: only the first enumeration facet is looked at, even if
                            ' its value is empty. "y" or "true" (in any case) turns the option on.
                            ' Any other value stops the scan and leaves things as they were, so
                            ' this can switch an option on but never off.
                            Case "COCAutoSelect"
                                ' The schema can attach COCAutoSelect only in EDGE. Outside EDGE
                                ' this case does nothing.
                                If IsEdge Then
                                    For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                        If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                            Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                            If val.Equals("y") OrElse val.Equals("true") Then
                                                ' The handler is attached at the moment this facet
                                                ' is read. Its place in FieldSample_v1's handler
                                                ' order is therefore after every handler attached
                                                ' before the Try and before those attached later in
                                                ' this method.
                                                AddHandler FieldSample_v1.ColumnChanged, AddressOf COCAutoSelect
                                                Exit For
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            Case "waterlevel_purge_length_of_water_calc"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            purgeLengthOfWater = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "populate_measured_depth_of_well"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        ' This is always assigned from the first enumeration
                                        ' facet: "Y" in any case gives True, and anything else,
                                        ' including an empty value, gives False. The same holds
                                        ' for the other "= val = "Y"" settings below.
                                        populate_measured_depth_of_well = val = "Y"
                                        Exit For
                                    End If
                                Next
                            Case "SPMDateCheck"
                                If IsEdge Then
                                    For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                        If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                            ' ToLower before the test, so "Y", "True" and "TRUE"
                                            ' all count as on.
                                            Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                            ' Unlike the add-only flags, this assigns False when
                                            ' the first value is neither "y" nor "true". It is
                                            ' read only when IsEdge is set.
                                            performSpmDateCheck = val.Equals("y") OrElse val.Equals("true")
                                            Exit For
                                        End If
                                    Next
                                End If
                            Case "QCUpdateSysLocCode"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        ' Like SPMDateCheck, this assigns from every first facet,
                                        ' so a first value other than y or true switches it off.
                                        ' Unlike SPMDateCheck, it is read in both modes.
                                        qcUpdateSysLocCode = val.Equals("y") OrElse val.Equals("true")
                                        Exit For
                                    End If
                                Next
                            Case "geo_sample_id"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            geoSchemaId = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "generate_equipment"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        ' An add-only flag: "y" or "true" sets generateEquipment,
                                        ' and any other first value leaves it as it was.
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        If val.Equals("y") OrElse val.Equals("true") Then
                                            generateEquipment = True
                                            Exit For
                                        Else
                                            Exit For
                                        End If

                                    End If
                                Next
                            Case "SolinstGoldCreateLevelSeries"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        ' This is the reverse of the other flags. Only "n" or
                                        ' "false" switches level-series creation off, and any
                                        ' other first value leaves the current setting in place.
                                        If val.Equals("n") OrElse val.Equals("false") Then
                                            solinstGoldCreateLevelSeries = False
                                            Exit For
                                        Else
                                            Exit For
                                        End If

                                    End If
                                Next
                            Case "coc_sampler_resource"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            samplerResource = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "cocid_generation"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            schemaCOCId = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "sampleid_date_format"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            schemaDate = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "cocid_date_format"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            cocDate = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "sampleid_date_to_end"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            schemaDateToEnd = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "coc_export"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' cocCreateEnum is what the COC blanking block after
                                            ' this scan compares, lower-cased, against
                                            ' coc_analysis and coc_only.
                                            cocCreateEnum = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "water_level_elevation_clearing"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        If val.Equals("y") OrElse val.Equals("true") Then
                                            ' Add-only as well, so a later include with "n" cannot
                                            ' clear a value an earlier include set to True.
                                            waterLevelElevationClear = True
                                            Exit For
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "actionlevel_matrixcheck"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Boolean.TryParse accepts only "True" or "False", in
                                            ' any case. So "Y" or "1" leaves the matrix check off.
                                            If Boolean.TryParse(val, schemaActionLevelMatrixCheck) Then
                                            Else
                                                schemaActionLevelMatrixCheck = False
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "equipment_persistence_by_type"
                                ' The list is cleared before it is filled, so the last include
                                ' that defines this type replaces earlier ones. Every non-empty
                                ' facet is added, lower-cased, and duplicates are kept.
                                equipmentBlankingSampleTypes.Clear()
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        ' Lower-cased here, while sampleid_qctypes values are
                                        ' upper-cased, so each list must be searched in its own
                                        ' case.
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        If Not String.IsNullOrEmpty(val) Then
                                            equipmentBlankingSampleTypes.Add(val)
                                        End If
                                    End If
                                Next
                            Case "UpdateMeasureDatumData"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Stored lower-cased, so comparisons against it must
                                            ' use lower-case text.
                                            datumUpdate = val.ToLower
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "field_checks_yn"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        If val.Equals("y") OrElse val.Equals("true") Then
                                            ' fieldChecks is read after the outer Try ends, where
                                            ' it decides whether the three field data check
                                            ' handlers are attached.
                                            fieldChecks = True
                                            Exit For
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "doc_type"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If Not String.IsNullOrEmpty(val) Then
                                            Dim displayName As String
                                            Dim attrs() As System.Xml.XmlAttribute = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).UnhandledAttributes
                                            If attrs IsNot Nothing AndAlso attrs.Length > 0 Then
                                                displayName = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).UnhandledAttributes(0).Value.Trim()
                                                ' A document type is added only when its facet
                                                ' carries a non-blank first extra attribute as the
                                                ' display name. For a repeated value, the first
                                                ' display name read wins.
                                                If Not String.IsNullOrEmpty(displayName) AndAlso Not docTypes.ContainsKey(val) Then
                                                    docTypes.Add(val, displayName)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Case "CopyResultTime"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToLower
                                        ' Only "y" counts here; "true" does not switch
                                        ' CopyResultCheck on.
                                        If val.Equals("y") Then
                                            ' Example: a first facet "TRUE" lower-cases to "true",
                                            ' fails this test and leaves CopyResultCheck
                                            ' unchanged.
                                            CopyResultCheck = True
                                            Exit For
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "sampleid_separator"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' The separator word must match exactly in upper case.
                                            ' "NOTHING" is stored as the marker "X" rather than as
                                            ' an empty string. Any other word ends the scan and
                                            ' leaves schemaSep unchanged. Exit For here leaves the
                                            ' facet loop, not the Select.
                                            Select Case val
                                                Case "UNDERSCORE"
                                                    schemaSep = "_"
                                                    Exit For
                                                Case "DASH"
                                                    schemaSep = "-"
                                                    Exit For
                                                Case "PERIOD"
                                                    schemaSep = "."
                                                    Exit For
                                                Case "NOTHING"
                                                    schemaSep = "X"
                                                    Exit For
                                                Case Else
                                                    Exit For
                                            End Select
                                        End If
                                    End If
                                Next
                            Case "sampleid_schema"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            schemaID = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "sampleid_qctypes"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Unlike equipment_persistence_by_type, this list is
                                            ' never cleared. Values from every include are added,
                                            ' upper-cased, and duplicates are kept.
                                            qctypelist.Add(val.ToUpper)
                                        End If
                                    End If
                                Next
                            Case "purge_schema"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            purgeSchemaField = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "location_schema"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            locationSchemaID = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "water_elevation_calc"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Kept as the raw trimmed text, not read as a flag.
                                            calculateWLElev = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "Landtec_facility"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            enum_landtec_fac = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "EDGE_LocTypes"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        ' No empty check is made here, so a blank facet adds an
                                        ' empty string to edgeLocTypes. The same holds for
                                        ' sampleQCTypes below.
                                        edgeLocTypes.Add(CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim)
                                    End If
                                Next
                            Case "SampleQCTypes"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        sampleQCTypes.Add(CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim)
                                    End If
                                Next
                            Case "map_drill_parameters"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            map_param = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "FieldSampleStartEndDepthCheck"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            StartEndDepth = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "map_location_parameters"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            mapLocationParameter = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "UseAdvancedActionLevels"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Stored as text and not parsed, unlike
                                            ' actionlevel_matrixcheck, which is run through
                                            ' Boolean.TryParse.
                                            useAdvanceActionLevels = val
                                            Exit For
                                        End If
                                    End If
                                Next

                            Case "WL_FldQualifier_dry"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            fldQualifierValue = val
                                            Exit For
                                        End If
                                    End If
                                Next

                            Case "WL_FldQualifier_warning"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Two separate types feed fldQualifierValue and
                                            ' fldQualifierWarning, and each takes the first
                                            ' non-empty value of its own type.
                                            fldQualifierWarning = val
                                            Exit For
                                        End If
                                    End If
                                Next

                            Case "WL_hydraulic_containment_warning"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Any non-empty first value is accepted, and only "Y"
                                            ' in any case turns the check on.
                                            DoHydraulicContainmentCheck = val.ToUpper = "Y"
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "LoggerActivity"
                                ' LoggerActivity is read by position, not by value. The index
                                ' counts every facet, including facets that are not enumerations,
                                ' and it advances even when a value is empty. So the first facet
                                ' (index 0) is never used. Positions 1 to 7 fill the seven
                                ' equipment activity fields, and later positions are ignored.
                                ' Example: facets "hdr", "TYPE", "", "TEST" set type from index 1,
                                ' leave status unchanged at index 2, and set the test name from
                                ' index 3.
                                Dim index As Integer = 0
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            Select Case index
                                                Case 1
                                                    equipmentActivityType = val
                                                Case 2
                                                    equipmentActivityStatus = val
                                                Case 3
                                                    equipmentActivityTestname = val
                                                Case 4
                                                    equipmentActivityInuse = val
                                                Case 5
                                                    equipmentActivityInstorage = val
                                                Case 6
                                                    equipmentActivityInstalled = val
                                                Case 7
                                                    equipmentActivityInstalledDate = val
                                            End Select
                                        End If
                                    End If
                                    index += 1
                                Next
                            Case "CheckNoteCompletedDate"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        Exit For
                                    End If
                                Next
                            Case "CheckFilterIDs"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        isSPMSouthCoast = val = "Y"
                                        Exit For
                                    End If
                                Next
                            Case "PersistentWeatherData"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        ' Assigned from the first facet every time, so an include
                                        ' with a first value other than Y switches the setting
                                        ' off.
                                        PersistentWeatherData = val = "Y"
                                        Exit For
                                    End If
                                Next
                            Case "InspectionCheck"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        ' InspectionCheck only has an effect in EDGE. The block
                                        ' after the scan attaches the three inspection handlers
                                        ' only when IsEdge is also set.
                                        InspectionCheck = val = "Y"
                                        Exit For
                                    End If
                                Next
                            Case "ClearEmptyResultRows"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim.ToUpper
                                        ' Same first-facet rule: Y in any case turns it on, and
                                        ' anything else, including a blank value, turns it off.
                                        CheckEmptyFieldResults = val = "Y"
                                        Exit For
                                    End If
                                Next
                            Case "depthtowater_column"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            dtw_column = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "baroTimeOffset"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Kept as text. No conversion to a number or a time is
                                            ' done while reading it.
                                            baroTimeOffset = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "DepthTolerance"
                                For Each facet As XmlSchema.XmlSchemaObject In (CType(CType(item, XmlSchema.XmlSchemaSimpleType).Content, XmlSchema.XmlSchemaSimpleTypeRestriction)).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim val As String = CType(facet, XmlSchema.XmlSchemaEnumerationFacet).Value.Trim
                                        If val.Length > 0 Then
                                            ' Kept as text, like baroTimeOffset. No numeric check
                                            ' is made here.
                                            depthTolerance = val
                                            Exit For
                                        End If
                                    End If
                                Next
                            ' Types with names not listed above are ignored.
                            Case Else
                        End Select
                    Next
                End If
            Next

            ' isSPMSouthCoast is set while the includes are read, and the last include defining
            ' CheckFilterIDs wins. The handler is attached only after the whole scan, so the order
            ' of the includes does not matter.
            If isSPMSouthCoast Then
                ' CheckBelleVo is added after every FieldSample_v1 column handler attached so far,
                ' including COCAutoSelect when the schema switched it on, so the filter-ID check
                ' runs after them on each edit.
                AddHandler FieldSample_v1.ColumnChanged, AddressOf CheckBelleVo
            End If

            ' Settings are read from the database only when there is a connection and the package
            ' already has an st_config table. Single quotes in the schema id are doubled so the id
            ' stays a single string literal in the query. The config key is matched lower-cased on
            ' both sides.
            If Efd.package.Connection IsNot Nothing AndAlso Efd.package.Tables.Contains("st_config") Then
                Dim sSQL As String = String.Format("select * from st_config where lower(config_section)='syrera.edp.formats' and lower(config_key)='{0}' and lower(object_type)='column'", Efd.Schema.Id.ToLower.Replace("'", "''"))
                ' The rows are filled into the package's own st_config table, which the lookup
                ' block below then reads even when this query was not run.
                Efd.package.Connection.Fill(Efd.package, "st_config", New SafeSqlString(sSQL))
                ' Flags st_config as a lookup table through EddProperties once it has been filled.
                SyreRa.EDP.EddProperties.IsLookup(Efd.package.Tables("st_config")) = True
            End If

            ' This also runs with no connection, using whatever st_config rows the package already
            ' holds. Only the first matching row is used. A null or blank string_value leaves the
            ' current setting.
            If Efd.package.Tables.Contains("st_config") Then
                ' The four lookups below differ only in object_value, which selects
                ' analytic_method, fraction, test_type or column_number in turn. Each lookup
                ' starts from a fresh filter string.
                Dim filter As String = String.Format("config_section='SyreRa.EDP.Formats' and config_key='{0}' and object_type='column' and object_value='analytic_method'", Efd.Schema.Id)
                Dim rows() As System.Data.DataRow = Efd.package.Tables("st_config").Select(filter)
                If rows.Length > 0 AndAlso Not rows(0).IsNull("string_value") Then
                    If rows(0).Item("string_value").ToString.Trim.Length > 0 Then
                        analytic_method = rows(0).Item("string_value").ToString.Trim
                    End If
                End If
                filter = String.Format("config_section='SyreRa.EDP.Formats' and config_key='{0}' and object_type='column' and object_value='fraction'", Efd.Schema.Id)
                rows = Efd.package.Tables("st_config").Select(filter)
                If rows.Length > 0 AndAlso Not rows(0).IsNull("string_value") Then
                    If rows(0).Item("string_value").ToString.Trim.Length > 0 Then
                        fraction = rows(0).Item("string_value").ToString.Trim
                    End If
                End If
                filter = String.Format("config_section='SyreRa.EDP.Formats' and config_key='{0}' and object_type='column' and object_value='test_type'", Efd.Schema.Id)
                rows = Efd.package.Tables("st_config").Select(filter)
                If rows.Length > 0 AndAlso Not rows(0).IsNull("string_value") Then
                    If rows(0).Item("string_value").ToString.Trim.Length > 0 Then
                        test_type = rows(0).Item("string_value").ToString.Trim
                    End If
                End If
                filter = String.Format("config_section='SyreRa.EDP.Formats' and config_key='{0}' and object_type='column' and object_value='column_number'", Efd.Schema.Id)
                rows = Efd.package.Tables("st_config").Select(filter)
                If rows.Length > 0 AndAlso Not rows(0).IsNull("string_value") Then
                    If rows(0).Item("string_value").ToString.Trim.Length > 0 Then
                        ' column_number is stored as the trimmed text of string_value and is not
                        ' parsed as a number here.
                        column_number = rows(0).Item("string_value").ToString.Trim
                    End If
                End If
            End If

            If IsEdge Then
                ' In EDGE, a new FieldSample_v1 row gets NewSampleRecord after
                ' AddFieldBatchPartner, which was added earlier for the same TableNewRow event.
                AddHandler FieldSample_v1.TableNewRow, AddressOf NewSampleRecord
                ' These four tables share NewGenericRecord for new rows, and only in EDGE.
                AddHandler LocationParameter_v1.TableNewRow, AddressOf NewGenericRecord
                AddHandler WaterLevel_v1.TableNewRow, AddressOf NewGenericRecord
                AddHandler SoilGas.TableNewRow, AddressOf NewGenericRecord
                AddHandler Equip_Calibration.TableNewRow, AddressOf NewGenericRecord

                If InspectionCheck Then
                    ' Added after every FieldSample_v1 handler attached before the Try, so the
                    ' sampler and sample_date check runs after sample code generation on the same
                    ' edit.
                    AddHandler FieldSample_v1.ColumnChanged, AddressOf InspectionCheck_FieldSample_v1
                    AddHandler SampleParameter_v1.ColumnChanged, AddressOf InspectionCheck_SampleParameter_v1
                    AddHandler FieldResults_v1.ColumnChanged, AddressOf InspectionCheck_FieldResults_v1
                End If

            End If

            ' The facility list is loaded only outside EDGE and only with a database connection.
            ' By default it is limited to the connection's facility and to what equis.auth allows
            ' the current user at level 4.
            If Efd.package.Connection IsNot Nothing And Not IsEdge Then
                Try
                    ' {0} takes the user id and {1} the connection's facility id. Example: user 12
                    ' and facility 5 give "where equis.auth(12,4,facility_id,-1) = 4 and
                    ' facility_id = 5".
                    Dim sSQL As String = "select facility_code, facility_name from dt_facility where equis.auth({0},4,facility_id,-1) = 4 and facility_id = {1} order by facility_code asc"
                    sSQL = String.Format(sSQL, Efd.package.Connection.User.Id.ToString, Efd.package.Connection.FacilityId)
                    ' With facility security, or for an admin under database security, the auth
                    ' filter is dropped. A FacilityId of -1 then lists every facility, and any
                    ' other id lists just that one.
                    If Efd.package.Connection.SecurityMode = SyreRa.Common.Data.Connection.SecurityModes.FacilitySecurity OrElse (Efd.package.Connection.SecurityMode = SyreRa.Common.Data.Connection.SecurityModes.DatabaseSecurity AndAlso Efd.package.Connection.User.IsAdmin) Then
                        If Efd.package.Connection.FacilityId = -1 Then
                            sSQL = "select facility_code, facility_name from dt_facility order by facility_code asc"
                        Else
                            ' Example: FacilityId 7 under facility security gives a query with
                            ' "where facility_id = 7" and no auth call.
                            sSQL = String.Format("select facility_code, facility_name from dt_facility where facility_id = {0} order by facility_code asc", Efd.package.Connection.FacilityId)
                        End If
                    End If
                    ' The result lands in the package as a table named facility, which is then
                    ' flagged as a lookup.
                    Efd.package.Connection.Fill(Efd.package, "facility", New SafeSqlString(sSQL))
                    ' The Lookup flag is added only when missing, because ExtendedProperties.Add
                    ' throws on a key that is already present. The same check is used for the
                    ' tables filled below.
                    If Not Efd.package.Tables("facility").ExtendedProperties.Contains("Lookup") Then
                        Efd.package.Tables("facility").ExtendedProperties.Add("Lookup", True)
                    End If

                    ' Equipment, action levels and method groups are loaded only with facility
                    ' security, or for an admin under database security with no facility chosen
                    ' (FacilityId -1). Otherwise these lookup tables are not filled here.
                    If Efd.package.Connection.SecurityMode = SyreRa.Common.Data.Connection.SecurityModes.FacilitySecurity OrElse (Efd.package.Connection.SecurityMode = SyreRa.Common.Data.Connection.SecurityModes.DatabaseSecurity AndAlso Efd.package.Connection.User.IsAdmin AndAlso Efd.package.Connection.FacilityId = -1) Then

                        ' These three tables are filled with SmartFill rather than a query string,
                        ' so which rows they get is left to the connection's fill mode.
                        Efd.package.Connection.Fill(Efd.package, "dt_equipment", SyreRa.Common.Data.Connection.FillModes.SmartFill)
                        If Not Efd.package.Tables("dt_equipment").ExtendedProperties.Contains("Lookup") Then
                            Efd.package.Tables("dt_equipment").ExtendedProperties.Add("Lookup", True)
                        End If
                        Efd.package.Connection.Fill(Efd.package, "dt_action_level", SyreRa.Common.Data.Connection.FillModes.SmartFill)
                        If Not Efd.package.Tables("dt_action_level").ExtendedProperties.Contains("Lookup") Then
                            Efd.package.Tables("dt_action_level").ExtendedProperties.Add("Lookup", True)
                        End If
                        Efd.package.Connection.Fill(Efd.package, "rt_mth_anl_group", SyreRa.Common.Data.Connection.FillModes.SmartFill)
                        If Not Efd.package.Tables("rt_mth_anl_group").ExtendedProperties.Contains("Lookup") Then
                            Efd.package.Tables("rt_mth_anl_group").ExtendedProperties.Add("Lookup", True)
                        End If
                    End If
                Catch ex As Exception
                    ' A failure here is only logged. It does not reach the user, and the rest of
                    ' the setup in the outer Try still runs.
                    _Log.Error(ex.Message, ex)
                End Try
            End If

            ' Outside EDGE, these tables are cleared after loading according to coc_export.
            ' "coc_analysis" keeps every table. "coc_only" keeps COC_v1 but clears the analysis
            ' and bottle tables. Any other value clears all three.
            If Not IsEdge AndAlso Not cocCreateEnum.ToLower.Equals("coc_analysis") Then
                'Blank Analysis Table
                If Efd.Tables.Contains("COC_Analysis_v1") Then
                    ' Example: coc_export "coc_only" attaches BlankTable here and on
                    ' ContractMagSPM_Bottles but not on COC_v1. A value of "COC_Analysis"
                    ' lower-cases to coc_analysis and skips the whole block.
                    AddHandler Efd.Tables("COC_Analysis_v1").AfterDataLoad, AddressOf BlankTable
                End If

                If Efd.Tables.Contains("ContractMagSPM_Bottles") Then
                    ' ContractMagSPM_Bottles already has AfterDataLoad attached above, so
                    ' BlankTable runs after it and the table ends empty.
                    AddHandler Efd.Tables("ContractMagSPM_Bottles").AfterDataLoad, AddressOf BlankTable
                End If

                If Not cocCreateEnum.ToLower.Equals("coc_only") Then
                    If Efd.Tables.Contains("COC_v1") Then
                        ' COC_v1 is blanked only when coc_export is neither coc_analysis nor
                        ' coc_only, and only outside EDGE.
                        AddHandler Efd.Tables("COC_v1").AfterDataLoad, AddressOf BlankTable
                    End If
                End If

            End If

            ' This test ignores IsEdge, unlike the schema's COCAutoSelect case, which attaches the
            ' handler only in EDGE. useCocAutoSelect is not set in this method.
            If (useCocAutoSelect) Then
                AddHandler FieldSample_v1.ColumnChanged, AddressOf COCAutoSelect
            End If

            ' Both logger tables share the same after-load handler, and only outside EDGE.
            If Efd.Tables.Contains("Geokon_4500") AndAlso Not IsEdge Then _
                AddHandler Efd.Tables("Geokon_4500").AfterDataLoad, AddressOf GeokonEDPDataLoaded

            If Efd.Tables.Contains("RST_DT2011B") AndAlso Not IsEdge Then _
                AddHandler Efd.Tables("RST_DT2011B").AfterDataLoad, AddressOf GeokonEDPDataLoaded

            ' The segment type codes are resolved once, through the edge_segment_type remap. They
            ' are left unset if anything earlier in this Try throws.
            segment_END_CAP = GetRemapInternal("edge_segment_type", "segment_type", "END_CAP", Efd.package)
            ' Each call passes the remap name, the column and one literal segment type. Outside
            ' EDGE, AfterDataLoad swaps the literal names in WellConstruction_v1 for these
            ' results.
            segment_FILTER_PACK = GetRemapInternal("edge_segment_type", "segment_type", "FILTER_PACK", Efd.package)
            segment_GROUTED_ANNULUS = GetRemapInternal("edge_segment_type", "segment_type", "GROUTED_ANNULUS", Efd.package)
            segment_PROTECTIVE_COVER = GetRemapInternal("edge_segment_type", "segment_type", "PROTECTIVE_COVER", Efd.package)
            segment_SCREEN = GetRemapInternal("edge_segment_type", "segment_type", "SCREEN", Efd.package)
            segment_SUMP = GetRemapInternal("edge_segment_type", "segment_type", "SUMP", Efd.package)
            segment_SEAL = GetRemapInternal("edge_segment_type", "segment_type", "SEAL", Efd.package)
            segment_SOLID_WELL_RISER = GetRemapInternal("edge_segment_type", "segment_type", "SOLID_WELL_RISER", Efd.package)
            ' segment_TOP_OF_CAP and segment_SOLID_WELL_RISER are the two codes AfterDataLoad
            ' passes to EDGE_Depth for every WellConstruction_v1 row.
            segment_TOP_OF_CAP = GetRemapInternal("edge_segment_type", "segment_type", "TOP_OF_CAP", Efd.package)
            segment_BASE_BACKFILL = GetRemapInternal("edge_segment_type", "segment_type", "BASE_BACKFILL", Efd.package)
        Catch ex As Exception
            ' Everything after the throwing statement in the Try is skipped. For example, a
            ' failing schema read also leaves the EDGE new-row handlers, the inspection handlers,
            ' the COC blanking and CheckBelleVo unattached.
            _Log.Error(ex.Message, ex)
            ' The exception is shown to the user once, after it has been logged, and then setup
            ' goes on with the handlers below.
            SyreRa.Common.Message.Show(ex)
        End Try

        ' The logger load handlers are attached only outside EDGE, and only when the format
        ' defines these tables.
        If Efd.Tables.Contains(TABLE_FIELD_LOGGER_DATA) AndAlso Not IsEdge Then
            ' The field logger table and the live logger header each get their own after-load
            ' handler, and their table names come from the TABLE_* fields.
            AddHandler Efd.Tables(TABLE_FIELD_LOGGER_DATA).AfterDataLoad, AddressOf FieldLoggerDataLoaded
        End If

        If Efd.Tables.Contains(TABLE_LIVE_LOGGER_DATA_HEADER) AndAlso Not IsEdge Then
            AddHandler Efd.Tables(TABLE_LIVE_LOGGER_DATA_HEADER).AfterDataLoad, AddressOf LiveDataLoggerHeaderLoaded
        End If


        ' The field data checks depend only on field_checks_yn, and apply in both EDGE and
        ' non-EDGE modes.
        If fieldChecks Then
            ' These are among the last FieldSample_v1, WaterLevel_v1 and SoilGas column handlers
            ' added. They are attached even when the Try failed, in which case fieldChecks keeps
            ' whatever value it had before the scan.
            AddHandler FieldSample_v1.ColumnChanged, AddressOf FieldSampleDataCheck
            AddHandler WaterLevel_v1.ColumnChanged, AddressOf WaterLevelDataCheck
            ' SoilGas gets its data check only here. Its other handler, NewGenericRecord, exists
            ' only in EDGE.
            AddHandler SoilGas.ColumnChanged, AddressOf SoilGasDataCheck
        End If

        ' This call comes after every handler of this class is attached, so handlers added by
        ' plug-ins here run after them.
        For Each o In _PluginHandlerObjects
            ' Plug-ins receive the same Efd, so they can attach to any table, including those this
            ' class has already handled.
            o.AfterAddDataHandlers(Efd)
        Next

        ' This is added after every other FieldResults_v1 after-load handler, so AfterResultsLoad
        ' runs last among them.
        If Not IsEdge Then
            AddHandler FieldResults_v1.AfterDataLoad, AddressOf AfterResultsLoad
        End If

        ' ExtendedProperties.Add throws if CreateOrder is already present, so this relies on
        ' AddDataHandlers running once per format definition.
        Files_v1.ExtendedProperties.Add("CreateOrder", 200)
    End Sub

#End Region 'Overrides

End Class
