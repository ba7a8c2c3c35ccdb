' Provides a tab for entering well construction data for one selected location at a time. Controls
' on ucImage are tied to columns of the location, well and well-construction tables through a list
' of row binders, and that list is rebuilt each time a format opens. Tab selection, location
' selection and filter changes go through UpdateForLocations, which accepts only a single location
' with a non-null key and hands it to UpdateForLocation to load every binder. When the user types
' into a binder that has no matching row, an event handler creates a row keyed to the shown
' location, and some segments are seeded from neighbouring segments. Toolbar commands add or
' remove the well record, copy and paste one location's construction, attach media and print, and
' each command ends by refreshing the menu.
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.BaseForms.Forms
Imports SyreRa.EDGE.Extra.Controls
Imports SyreRa.EDGE.Extra.Forms

Namespace Forms
''' <summary>
''' The class acts as a tab form, a touch UI form, a snapshot source and a data selection target.
''' All four roles read the same shared state: dmFormat, dmEdd, dmRowLocation and the binder list.
''' </summary>
Public Class TabWellConstruction
    Implements SyreRa.EDGE.Forms.ITabForm, SyreRa.EDGE.ITabFormTouchUI, SyreRa.EDGE.IFormSnapshot, SyreRa.EDGE.IFormDataSelection

    Private Shared _Log As log4net.ILog = SyreRa.Common.log4net.GetLogger(GetType(TabWellConstruction))

    ''' <summary>
    ''' This key and the next one name the values stored per format tab through Main's
    ''' GetValueForFormatTab and SetValueForFormatTab. SetupDefaultUnits reads them, and the
    ''' default-unit ValueChanged handlers write them.
    ''' </summary>
    Private Shared ReadOnly VALUE_DEF_UNIT_DEPTH As String = "unitDepth"
    Private Shared ReadOnly VALUE_DEF_UNIT_DIAMETER As String = "unitDiameter"

    ''' <summary>
    ''' Set in Handler_AfterEddOpen. The row lookups, the new rows and the paste all use its tables.
    ''' The binders themselves are built against dmFormat.Edd.
    ''' </summary>
    Private dmEdd As SyreRa.EDP.EddFormatDefinition
    ''' <summary>
    ''' Set on each format open. It supplies the location column key, the Rvf reference tables used
    ''' for units and segment remapping, and the tab caption used for printing.
    ''' </summary>
    Private dmFormat As SyreRa.EDGE.Format

    ''' <summary>
    ''' The single location row currently shown. It is Nothing whenever no location, several
    ''' locations or a location with a null key is selected. RemoveRows, the no-row handler and the
    ''' attachment commands depend on it.
    ''' </summary>
    Private dmRowLocation As DataRow
    ''' <summary>
    ''' Built by SetupControlBinders in a fixed order. UpdateForLocation walks this list backwards,
    ''' so the binders added first are displayed last. That matters where two binders share one
    ''' control.
    ''' </summary>
    Private dmControlBinders As List(Of IControlRowBinder)
    ''' <summary>
    ''' Cache for GetUserInputFields. Nothing means it must be rebuilt, and
    ''' Handler_AfterFormatOpened resets it to Nothing.
    ''' </summary>
    Private dmUserInputFields As List(Of IUserInputField)

    ''' <summary>
    ''' The location list the chooser returned when Copy was pressed. Paste uses only its first row
    ''' and reads that location's rows as they stand at paste time. The list stays in place until
    ''' the next Copy.
    ''' </summary>
    Private copySelectedLocations As List(Of DataRow)

    ''' <summary>
    ''' True while this tab is the active one. Location and filter events redraw only while it is
    ''' true, and the first selection after leaving the tab reloads from the chooser.
    ''' </summary>
    Private tabSelected As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' Starts empty. Binders are added only once a format is opened, so until then every loop
        ' over this list does nothing.
        dmControlBinders = New List(Of IControlRowBinder)()
    End Sub

#Region "TAB Menu"

    ''' <summary>
    ''' Routes every toolbar command. Before the command runs, focus is moved away and back so that
    ''' an edit in progress in the inner user control is ended first. After the command, the menu
    ''' state is refreshed.
    ''' </summary>
    Private Sub ultraToolbarsManager_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ultraToolbarsManager.ToolClick
        ' The check is for the exact type ucWellConstruction, not a subclass. When it matches,
        ' that control's own focused child is remembered so it can be restored after the focus
        ' toggle and passed to AttachPhoto.
        Dim activeParent As Control = Me.ActiveControl
        Dim child As Control = Nothing
        If activeParent IsNot Nothing AndAlso activeParent.[GetType]() Is GetType(ucWellConstruction) Then
            child = DirectCast(activeParent, ucWellConstruction).ActiveControl
        End If

        ' Clearing and then restoring ActiveControl makes the focused control lose focus and
        ' regain it. Without this, a value still being typed could be missed by the command that
        ' follows.
        Me.ActiveControl = Nothing
        Me.ActiveControl = activeParent
        If activeParent IsNot Nothing AndAlso activeParent.[GetType]() Is GetType(ucWellConstruction) Then
            DirectCast(activeParent, ucWellConstruction).ActiveControl = child
        End If

        ' Keys are compared in lower case, so a tool keyed "Record_Edit" matches the case
        ' "record_edit".
        Select Case e.Tool.Key.ToLower
            Case "record_new"
                Dim mainForm As Main = Main.GetInstance()
                ' The chooser's whole selection is passed on, and AddRows refuses anything other
                ' than exactly one location with a non-null key.
                AddRows(mainForm.GetLocationChooser().GetSelectedLocations, mainForm.GetTaskChooser.GetTaskCode)
            Case "record_delete"
                RemoveRows()
            Case "copy"
                CopyWellInstallation()
            Case "paste"
                PasteWellInstallation()
            Case "record_edit"
                ' Record_Edit and attachments_sign both pass the signature panel, the print panel,
                ' the shown location row, the column name "EDGE_rowID" and the Record_Edit tool to
                ' BaseFormMenu.
                BaseFormMenu.DeleteSignatures(Me, signaturePanel, printPanel, dmRowLocation, "EDGE_rowID", ultraToolbarsManager.Tools("Record_Edit"))
            Case "file_save"
                BaseFormMenu.saveEdd()
            Case "file_load"
                BaseFormMenu.loadEdd()
            Case "attachments_file"
                BaseFormMenu.AttachFile(ultraToolbarsManager.Tools("attachments_file"), dmFormat, dmRowLocation)
            Case "attachments_sketch"
                ' Sketch, voice and photo all pass the attachments_file tool, not a tool of their
                ' own, together with the shown location row.
                BaseFormMenu.AttachSketch(ultraToolbarsManager.Tools("attachments_file"), dmFormat, dmRowLocation, "", 640, 480)
            Case "attachments_voice"
                BaseFormMenu.AttachVoice(ultraToolbarsManager.Tools("attachments_file"), dmFormat, dmRowLocation, "")
            Case "attachments_sign"
                BaseFormMenu.Sign(Me, signaturePanel, printPanel, dmRowLocation, "EDGE_rowID", ultraToolbarsManager.Tools("Record_Edit"))
            Case "attachments_photo"
                BaseFormMenu.AttachPhoto(ultraToolbarsManager.Tools("attachments_file"), dmFormat, dmRowLocation, child, "")
            Case "navigation_location"
                BaseFormMenu.SelectLocation(Me)
            Case "configuration_max_restore"
                BaseFormMenu.MaxRestore()
            Case "configuration_print"
                ' The print document is pointed at printPanel before the preview opens, so the
                ' preview renders that panel.
                UcEDGEPrintDocument1.Control = Me.printPanel
                UltraPrintPreviewDialog1.ShowDialog()
            Case Else
                ' Any key not listed above ends up here. The menu is still refreshed afterwards.
                MessageBox.Show(e.Tool.Key + " pressed but not implemented.")
        End Select
        ' Runs after every command, so enabled states follow rows that the command added or
        ' removed and any change of dmRowLocation.
        UpdateMenu()
    End Sub

    Private Sub ultraToolbarsManager_BeforeToolbarListDropdown(sender As Object, e As Infragistics.Win.UltraWinToolbars.BeforeToolbarListDropdownEventArgs) Handles ultraToolbarsManager.BeforeToolbarListDropdown
        ' Cancels every toolbar list dropdown raised by this toolbar manager, so those lists never
        ' open.
        e.Cancel = True
    End Sub

#End Region

    Private Sub ucImage_ControlClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ucImage.ControlClick
        ' Only in touch UI mode. The clicked control is looked up in the cached input field list,
        ' and its focus event is raised. A tick count is then written to the intelligent bar.
        If OptionsAppearance.GetInstance.TouchUI Then
            Dim inputTextBox = UserInputField.GetUserInputFieldFor(dmUserInputFields, sender)
            If inputTextBox IsNot Nothing Then
                inputTextBox.RaiseEvent_UserInputFocus(sender, inputTextBox)
                Main.GetInstance().GetIntelligentBar.AddLine("Touch ui click: " & DateTime.Now.Ticks)
            End If
        End If
    End Sub


#Region "Implementation of Interface ITabForm"


    ''' <summary>
    ''' Returns the form itself for the touch UI host.
    ''' </summary>
    ReadOnly Property Form() As System.Windows.Forms.Form Implements ITabFormTouchUI.Form
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Returns the class's type name. GetFormKey returns this value, whereas GetRecordFileName and
    ''' GetStreamsToPrint read MyBase.Name, the control's own Name property, which can differ.
    ''' </summary>
    ReadOnly Property Name() As String Implements ITabForm.Name
        Get
            Return Me.GetType().Name
        End Get
    End Property


    ''' <summary>
    ''' Reads and writes only ucImage.Enabled, not the form's own Enabled. Handler_AfterEddOpen sets
    ''' MyBase.Enabled separately.
    ''' </summary>
    Property Enabled As Boolean Implements ITabForm.Enabled
        Get
            Return ucImage.Enabled
        End Get
        Set(value As Boolean)
            ucImage.Enabled = value
        End Set
    End Property


    ''' <summary>
    ''' Built once, then cached until the next format is opened, which drops the list along with
    ''' the binders. Bound fields come from dmControlBinders as it is at the first call. The two
    ''' default unit combos are added as plain input fields because no binder covers them.
    ''' </summary>
    Public Function GetUserInputFields() As List(Of IUserInputField) Implements ITabFormTouchUI.GetUserInputFields
        ' The list is built only when the cache is Nothing. A binder whose control appears in the
        ' control tree is added once for each time its control is found.
        If dmUserInputFields Is Nothing Then
            dmUserInputFields = New List(Of IUserInputField)()
            ' Walks every control under the form. For each control, the matching binder is looked
            ' up, and the two default-unit combos are handled separately.
            Dim controlsList As List(Of Control) = SyreRa.EDGE.Helpers.ControlHelper.GetControls(Me)
            For Each singleControl As Control In controlsList

                If singleControl Is ucImage.cbDefaultUnitDepth Then
                    SyreRa.EDGE.UserInputField.CreateUserInputFields(dmUserInputFields, ucImage.cbDefaultUnitDepth, ucImage.cbDefaultUnitDepth.Text)

                End If
                If singleControl Is ucImage.cbDefaultUnitDiameter Then
                    SyreRa.EDGE.UserInputField.CreateUserInputFields(dmUserInputFields, ucImage.cbDefaultUnitDiameter, ucImage.cbDefaultUnitDiameter.Text)
                End If

                Dim foundBinder As IControlRowBinder = SyreRa.EDGE.ControlRowBinder.GetBinderForControl(dmControlBinders, singleControl)
                If foundBinder IsNot Nothing Then
                    dmUserInputFields.Add(foundBinder)
                End If
            Next
        End If
        Return dmUserInputFields
    End Function

    Public Sub Handler_AfterTabSelected(sender As Object, selectedTab As ITabForm) Implements ITabForm.Handler_AfterTabSelected
        ' When this tab becomes active, the chooser's selection is loaded, but only on the first
        ' activation, so repeated events for the same tab do not reload. When another tab becomes
        ' active, the binders are cleared once, without a menu update.
        If selectedTab.Equals(Me) Then
            Dim locations As List(Of DataRow)
            If Not tabSelected Then
                tabSelected = True
                locations = Main.GetInstance().GetLocationChooser().GetSelectedLocations()
                UpdateForLocations(locations)
            End If
        Else
            If tabSelected Then
                tabSelected = False
                Dim locations As List(Of DataRow) = Nothing
                ' Passing Nothing takes the empty branch of UpdateForLocations. That branch clears
                ' and disables the binders and sets the "select a location" caption.
                UpdateForLocations(locations, False)
            End If
        End If
    End Sub

    Public Sub Handler_AfterFormatOpened(sender As Object, e As EventArgsFormat) Implements ITabForm.Handler_AfterFormatOpened
        dmFormat = e.Format
        ' The old binders stay hooked to the controls; they are set to ignore them before they
        ' are dropped, so they no longer write into rows the new binders show.
        BindersIgnoreEvents(True)
        dmControlBinders.Clear()
        ' Clearing the cache makes GetUserInputFields rebuild from the new binders on its next
        ' call.
        dmUserInputFields = Nothing
        SetupControlBinders()
        ' Must run after SetupControlBinders. Setting the saved default units can fire
        ' ValueChanged, which pushes units into whatever binders exist at that moment.
        SetupDefaultUnits()
    End Sub


    Public Sub Handler_BeforeEddOpen(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_BeforeEddOpen
        ' Clears the display before another EDD replaces the tables the binders point into. This
        ' happens only while the tab is shown.
        If tabSelected Then UpdateForLocations(Nothing)
    End Sub


    Public Sub Handler_AfterEddOpen(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_AfterEddOpen
        ' Kept for the row lookups and new rows. The form as a whole is enabled here, while the
        ' data area stays governed by ucImage.Enabled.
        dmEdd = e.Edd
        MyBase.Enabled = True
    End Sub


    Public Sub Handler_AfterEddClosed(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_AfterEddClosed

    End Sub


    Public Sub Handler_BeforeEddSave(sender As Object, e As EventArgsEdd) Implements ITabForm.Handler_BeforeEddSave

    End Sub


    Public Sub Handler_AfterLocationFilterChanged(sender As Object, e As EventArgsLocationFilter) Implements ITabForm.Handler_AfterLocationFilterChanged
        ' The filtered list replaces the selection. If it holds more than one row, nothing is
        ' shown.
        If tabSelected Then
            UpdateForLocations(e.FilteredLocations)
        End If
    End Sub


    Public Sub Handler_AfterTaskFilterChanged(sender As Object, e As EventArgsTaskFilter) Implements ITabForm.Handler_AfterTaskFilterChanged
    End Sub


    Public Sub Handler_AfterLocationSelected(sender As Object, locationChooser As IApplicationComponentLocationChooser) Implements ITabForm.Handler_AfterLocationSelected
        ' Ignored while the tab is hidden, because the next tab selection reads the chooser
        ' anyway.
        If tabSelected Then
            Dim locations As List(Of DataRow) = locationChooser.GetSelectedLocations
            UpdateForLocations(locations)
        End If
    End Sub


#End Region


#Region "Form Specific Board"

#Region "Insert/Delete Rows"

    ''' <summary>
    ''' Clears the well data of the shown location after a Yes/No confirmation. Location-table
    ''' columns are blanked rather than deleted, so the location row itself survives. Well and
    ''' well-construction rows found through the binders are deleted.
    ''' </summary>
    Public Sub RemoveRows()
        If dmRowLocation Is Nothing Then
            MessageBox.Show(My.Resources.msg_SelectLocation, My.Resources.Title_Information, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim containsRows As Boolean = False
        ' At least one binder must currently hold a row. Otherwise the location has nothing to
        ' remove and a message explains that.
        For Each binder As IControlRowBinder In dmControlBinders
            If binder.GetRow IsNot Nothing Then
                containsRows = True
                Exit For
            End If
        Next
        If Not containsRows Then
            MessageBox.Show(My.Resources.msg_NoWellDataForLocation, My.Resources.Title_UnableToDeleteRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' A location without a key cannot be matched to well rows, so deletion is refused with the
        ' location's name shown.
        If dmRowLocation.IsNull(dmFormat.FormatInfo.GetLocationColKey()) Then
            MessageBox.Show(String.Format(My.Resources.msg_NotSupported, dmFormat.FormatInfo.GetLocationName), My.Resources.Title_UnableToDeleteRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If MessageBox.Show(String.Format(My.Resources.msg_RemoveWellInfo, dmRowLocation(dmFormat.FormatInfo.GetLocationColKey())), My.Resources.Title_DeleteRow, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.No Then
            Return
        End If
        ' Many binders share one row; for example, all SCREEN binders point at the same segment
        ' row. The first of them deletes it, the AcceptChanges detaches it, and the later binders
        ' skip it through the state check.
        For Each binder As IControlRowBinder In dmControlBinders
            Dim binderRow As DataRow = binder.GetRow

            If binderRow Is Nothing OrElse _
               binderRow.RowState = DataRowState.Deleted OrElse _
               binderRow.RowState = DataRowState.Detached Then
                Continue For
            End If
            ' Location binders set their column to DBNull, but they skip the location key column,
            ' so the row still identifies the location and stays in the chooser.
            If String.Compare(binder.TableName, FormatInfoEQEDD.TABLE_Location, True) = 0 Then
                If String.Compare(FormatInfoEQEDD.FIELD_LocationColKey, binder.ColumnName, True) = 0 Then
                    Continue For
                End If
                binderRow.Item(binder.ColumnName) = DBNull.Value
                Continue For
            End If
            binderRow.Delete()
            ' AcceptChanges on the table turns the deletion into a removal with no pending change.
            ' It also commits every other pending edit in that same table.
            binderRow.Table.AcceptChanges()
        Next
        ' Redraws the now-empty location and updates its status in the chooser.
        UpdateForLocation(dmRowLocation)
        SyreRa.EDGE.Forms.Main.GetInstance().GetLocationChooser.UpdateDataStatus(dmRowLocation)
    End Sub

    ''' <summary>
    ''' Creates the single well row that data entry needs. The well row holds only the location key;
    ''' UpdateForLocation refuses entry for a location with zero well rows and also for one with two
    ''' or more. The locations parameter is ByRef but is not reassigned.
    ''' </summary>
    Public Sub AddRows(ByRef locations As List(Of DataRow), taskCode As String)
        If locations.Count = 0 Then
            MessageBox.Show(My.Resources.msg_SelectLocation, My.Resources.Title_UnableToAddRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If locations.Count > 1 Then
            MessageBox.Show(My.Resources.msg_SelectOnlyOneLocation, My.Resources.Title_UnableToAddRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If locations(0).IsNull(dmFormat.FormatInfo.GetLocationColKey()) Then
            MessageBox.Show(My.Resources.msg_SelectValidLocation, My.Resources.Title_UnableToAddRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Only one well row per location is allowed. A second attempt is refused, because
        ' UpdateForLocation disables entry when more than one well row exists.
        If GetRowsForWell(locations(0)).Length > 0 Then
            MessageBox.Show(My.Resources.msg_RowExist, My.Resources.Title_UnableToAddRow, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim tblWell As DataTable = dmEdd.Tables(FormatInfoEQEDD.TABLE_Well)
        Dim row As DataRow = tblWell.NewRow()
        Dim locationColumn As String = dmFormat.FormatInfo.GetLocationColKey
        ' Only the location column is copied. The other well columns stay empty until the binders
        ' write them.
        row(locationColumn) = locations(0)(locationColumn)
        tblWell.Rows.Add(row)

        UpdateForLocation(locations(0))
        SyreRa.EDGE.Forms.Main.GetInstance.GetLocationChooser.UpdateDataStatus(locations(0))
    End Sub

    ''' <summary>
    ''' Builds one printable image stream per well row of the location. As a side effect, the tab is
    ''' redrawn to show that location. A Nothing row or an empty key returns an empty list.
    ''' </summary>
    Public Function GetStreamsToPrint(locationRow As DataRow) As List(Of SyreRa.EDGE.Extra.Helpers.TagMemoryStream)
        Dim streamList As New List(Of SyreRa.EDGE.Extra.Helpers.TagMemoryStream)
        Dim locationColumn As String = dmFormat.FormatInfo.GetLocationColKey
        If locationRow IsNot Nothing AndAlso Not String.IsNullOrEmpty(locationRow(locationColumn).ToString()) Then
            UpdateForLocation(locationRow)
            Dim wellRowList() As DataRow = GetRowsForWell(locationRow)
            For Each wellRow As DataRow In wellRowList
                Dim siteCode As String = locationRow(locationColumn).ToString
                Dim tabName As String = dmFormat.Config.GetTabCaption(MyBase.Name)
                ' Each stream is named from the tab caption and the location key. For example, a
                ' caption "Well" and key "B2" give "Well_B2". Every stream for one location gets
                ' the same name.
                Dim fileName As String = String.Format("{0}_{1}", tabName, siteCode.ToString)
                Dim stream As SyreRa.EDGE.Extra.Helpers.TagMemoryStream = EDGEPrintDocument.GenerateStream(UcEDGEPrintDocument1, OptionsEdge.GetInstance().EdpDefaultImageType, fileName)
                ' A stream that could not be generated is skipped. Each kept stream is tagged with
                ' the well row it was made for.
                If stream IsNot Nothing Then
                    stream.formRow = wellRow
                    streamList.Add(stream)
                End If
            Next
        End If
        Return streamList
    End Function

#End Region

#End Region

    Public Function GetToolTip() As System.Windows.Forms.ToolTip Implements ITabForm.GetToolTip
        ' Returns the form's tooltip component for the host to use.
        Return toolTip
    End Function

    ''' <summary>
    ''' The interface Print only shows a message. Real printing goes through configuration_print and
    ''' GetStreamsToPrint.
    ''' </summary>
    Public Sub Print() Implements SyreRa.EDGE.Forms.ITabForm.Print
        MessageBox.Show("N/A")
    End Sub

    Public Function GetUsedTableNames() As List(Of String) Implements ITabFormTables.GetUsedTableNames
        Return New List(Of String)
    End Function

    Public Function IsCompatibleFormat(aFormat As SyreRa.EDGE.Format) As Boolean Implements ITabFormTables.IsCompatibleFormat
        ' Passes this tab's table list to the shared compatibility check in BaseFormMenu.
        Return BaseFormMenu.CheckCompatibleFormat(aFormat, GetUsedTableNames)
    End Function
#Region "Updating the Tab's Data"

    ''' <summary>
    ''' Narrows a selection to one shown location. An empty list, several rows or a row with a null
    ''' key each disable ucImage and the binders, clear them and set an explanatory caption. Only a
    ''' single keyed row reaches UpdateForLocation, which updates the menu itself.
    ''' </summary>
    Private Sub UpdateForLocations(ByRef locations As List(Of DataRow), Optional performUpdateMenu As Boolean = True)
        dmRowLocation = Nothing
        ' The location column is read from dmFormat before the list is checked, so a format must
        ' already be open even when the list is Nothing.
        Dim locationColumn As String = dmFormat.FormatInfo.GetLocationColKey
        If locations Is Nothing OrElse locations.Count = 0 Then
            ucImage.Enabled = False
            SetLocationText(My.Resources.msg_SelectLocationDataEntry)
            ResetBinders()
            EnableBinders(False)
            dmRowLocation = Nothing
            ' Skipped when leaving the tab, so the menu is not rebuilt for a tab that is no longer
            ' shown.
            If performUpdateMenu Then UpdateMenu()
        Else
            If locations.Count > 1 Then
                ucImage.Enabled = False
                SetLocationText(My.Resources.msg_MultiLocationSelected)
                ResetBinders()
                EnableBinders(False)
                dmRowLocation = Nothing
                If performUpdateMenu Then UpdateMenu()
            Else
                If locations(0).IsNull(locationColumn) Then
                    ucImage.Enabled = False
                    SetLocationText(My.Resources.msg_NotSupportedLocation)
                    ResetBinders()
                    EnableBinders(False)
                    dmRowLocation = Nothing
                    If performUpdateMenu Then UpdateMenu()
                Else
                    UpdateForLocation(locations(0))
                End If
            End If
        End If
    End Sub

    Private Sub UpdateMenu()
        ' The shown location row is passed twice, together with the row-id column name and two
        ' flags. When the location row is Nothing, that is what the menu builder receives.
        BaseFormMenu.UpdateFormMenu(Me, signaturePanel, printPanel, ultraToolbarsManager, dmFormat, dmRowLocation, dmRowLocation, "EDGE_rowID", True, False)
    End Sub

    Private Sub SetLocationText(locationText As String)
        ' The locationInfo tool shows either the location key or one of the messages set by
        ' UpdateForLocations.
        ultraToolbarsManager.Tools("locationInfo").SharedProps.Caption = locationText
    End Sub

#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Raised by a binder when the user enters a value but no row matches. It adds a row to that
    ''' binder's table, keyed to the shown location. PopulateRow runs before the row is added to the
    ''' table. The value argument is not used. Nothing happens while no location is shown.
    ''' </summary>
    Private Sub Handler_NoRowPresentForDataEntry(ByRef sender As IControlRowBinder, value As String)
        If dmRowLocation Is Nothing Then Return
        Dim tblWell As DataTable = dmEdd.Tables(sender.TableName)
        Dim row As DataRow = tblWell.NewRow()
        row(dmFormat.FormatInfo.GetLocationColKey) = dmRowLocation(dmFormat.FormatInfo.GetLocationColKey)
        sender.PopulateRow(row)
        tblWell.Rows.Add(row)
    End Sub


    ''' <summary>
    ''' Creates the BASE_BACKFILL row when its material dropdown is used without a row. The row is
    ''' seeded from the location: total_depth becomes end_depth, hole_diameter becomes
    ''' inner_diameter, and both units are copied. Its top is set to the base of the filter pack.
    ''' For example, a total depth of 30 and a filter pack ending at 25 give a backfill from 25 to
    ''' 30.
    ''' </summary>
    Private Sub Handler_NoRowPresentForDataEntryBackfillBase(ByRef sender As IControlRowBinder, value As String)

        Dim tblWellConstruction As DataTable = dmEdd.Tables(sender.TableName)
        Dim row As DataRow = tblWellConstruction.NewRow()
        row(dmFormat.FormatInfo.GetLocationColKey) = dmRowLocation(dmFormat.FormatInfo.GetLocationColKey)
        row("end_depth") = dmRowLocation("total_depth")
        row("depth_unit") = dmRowLocation("depth_unit")
        row("inner_diameter") = dmRowLocation("hole_diameter")
        row("diameter_unit") = dmRowLocation("hole_diameter_unit")
        ' The format string puts the segment type in {1} and the location in {0}; quotes are
        ' doubled in both. Select leaves out deleted rows, and only the first match is used.
        Dim rows() = dmFormat.Edd.Tables(FormatInfoEQEDD.TABLE_WellConstruction).Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", dmRowLocation("sys_loc_code").Replace("'", "''"), GetClientSegmentType("FILTER_PACK").Replace("'", "''")))
        If (rows.Length > 0) Then
            row("start_depth") = rows(0)("end_depth")
        End If
        sender.PopulateRow(row)
        tblWellConstruction.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Creates the SUMP row from its type dropdown. The sump starts where the screen ends and takes
    ''' the screen's diameter and diameter unit. It ends where the end cap starts and takes the end
    ''' cap's depth unit. For example, a screen from 10 to 20 and an end cap starting at 22 give a
    ''' sump from 20 to 22. Values stay empty when a segment is missing.
    ''' </summary>
    Private Sub Handler_NoRowPresentForDataEntrySump(ByRef sender As IControlRowBinder, value As String)

        Dim tblWellConstruction As DataTable = dmEdd.Tables(sender.TableName)
        Dim row As DataRow = tblWellConstruction.NewRow()
        row(dmFormat.FormatInfo.GetLocationColKey) = dmRowLocation(dmFormat.FormatInfo.GetLocationColKey)
        Dim rows() = dmFormat.Edd.Tables(FormatInfoEQEDD.TABLE_WellConstruction).Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", dmRowLocation("sys_loc_code").Replace("'", "''"), GetClientSegmentType("SCREEN").Replace("'", "''")))
        If (rows.Length > 0) Then
            row("start_depth") = rows(0)("end_depth")
            row("inner_diameter") = rows(0)("inner_diameter")
            row("diameter_unit") = rows(0)("diameter_unit")
        End If
        ' The same filter is used again for the END_CAP segment, and only its first match is used.
        rows = dmFormat.Edd.Tables(FormatInfoEQEDD.TABLE_WellConstruction).Select(String.Format("segment_type = '{1}' and sys_loc_code='{0}'", dmRowLocation("sys_loc_code").Replace("'", "''"), GetClientSegmentType("END_CAP").Replace("'", "''")))
        If (rows.Length > 0) Then
            row("end_depth") = rows(0)("start_depth")
            row("depth_unit") = rows(0)("depth_unit")
        End If
        sender.PopulateRow(row)
        tblWellConstruction.Rows.Add(row)
    End Sub

#End Region

#Region "Create Control Binders"

    ''' <summary>
    ''' Reset, Enabled and IgnoreControlEvents are always applied to every binder in the list
    ''' together, never to a subset.
    ''' </summary>
    Private Sub ResetBinders()
        For Each nextBinder As IControlRowBinder In dmControlBinders
            nextBinder.Reset()
        Next
    End Sub

    Private Sub EnableBinders(enableFlag As Boolean)
        For Each nextBinder As IControlRowBinder In dmControlBinders
            nextBinder.Enabled = enableFlag
        Next
    End Sub

    ''' <summary>
    ''' Set to True around any bulk display or teardown, so that values written into controls do not
    ''' flow back into rows or raise no-row events.
    ''' </summary>
    Private Sub BindersIgnoreEvents(ignoreFlag As Boolean)
        For Each nextBinder As IControlRowBinder In dmControlBinders
            nextBinder.IgnoreControlEvents = ignoreFlag
        Next
    End Sub

    ''' <summary>
    ''' Creates every binder for the current format. The order matters: the loop further down
    ''' attaches the generic no-row handler only to the binders created before it. After that loop,
    ''' only the BASE_BACKFILL and SUMP material dropdowns get their own seeding handlers. No other
    ''' binder of those two segments can create a row.
    ''' </summary>
    Private Sub SetupControlBinders()
        Dim binder As ControlRowBinder
        Dim binderDropDown As ControlRowBinderDropDown

        ' Remarks go to the well row, and location fields go to the location row. None of these
        ' binders creates rows, so the well row must come from AddRows and the location row from
        ' the chooser.
        binder = New ControlRowBinder(ucImage.txtComments, dmFormat.Edd, FormatInfoEQEDD.TABLE_Well, "custom_field_3", My.Resources.Remarks)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.cbSysLocCode, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "sys_loc_code", My.Resources.LocationID)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtBoreholeDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "hole_diameter", My.Resources.BoreholeDiameter)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.cbBoreholeDiameterUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "hole_diameter_unit", My.Resources.BoreholeDiameterUnit)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtTopOfBedrock, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "depth_to_bedrock", My.Resources.TopOfBedrock)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.cbTopOfBedrockUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "depth_unit", My.Resources.TopOfBedrockUnit)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtBottomOfBoring, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "total_depth", My.Resources.TotalDepth)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.cbBottomOfBoringUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_Location, "depth_unit", My.Resources.TotalDepthUnit)
        binder.AllowNoRowDataEntry = False
        dmControlBinders.Add(binder)

        ' Well-construction binders are limited by AddCondition to rows whose segment_type equals
        ' the client value for one segment. Each segment therefore keeps its start, end, unit and
        ' material in one shared row.
        binder = New ControlRowBinder(ucImage.txtTopOfCover, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfProtectiveCover)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("PROTECTIVE_COVER"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopOfCoverUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfProtectiveCoverUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("PROTECTIVE_COVER"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbProtectiveCoverType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.ProtectiveCoverType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("PROTECTIVE_COVER"))
        ' Material dropdowns also get the segment condition through AddConditionDropDown.
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("PROTECTIVE_COVER"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopCapType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.WellCapType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("TOP_OF_CAP"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("TOP_OF_CAP"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtSolidWellRiserTop, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfWellRiser)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbSolidWellRiserTopUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfWEllRiserUnit)
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        binderDropDown.AllowNoRowDataEntry = True
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbSolidWellRiserType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.WellRiserType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtSolidWellRiserDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "inner_diameter", My.Resources.WellRiserDiameter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbSolidWellRiserDiameterUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "diameter_unit", My.Resources.WellRiserDiameterUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SOLID_WELL_RISER"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtTopOfGrout, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfFill)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("GROUTED_ANNULUS"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopOfGroutUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfFillUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("GROUTED_ANNULUS"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbGroutType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.FillType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("GROUTED_ANNULUS"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("GROUTED_ANNULUS"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtTopOfSeal, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfSeal)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SEAL"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopOfSealUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfSealUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SEAL"))
        dmControlBinders.Add(binderDropDown)

        ' This control is also bound to the riser's inner_diameter above, so one text box serves
        ' two segment rows.
        binder = New ControlRowBinder(ucImage.txtSolidWellRiserDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "inner_diameter", My.Resources.WellRiserDiameter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SEAL"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbSealType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.SealType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SEAL"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("SEAL"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtTopOfFilterPack, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfFilter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("FILTER_PACK"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopOfFilterPackUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfFilterUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("FILTER_PACK"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbFilterType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.FilterpackType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("FILTER_PACK"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("FILTER_PACK"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtBottomOfFilterPack, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "end_depth", My.Resources.BaseOfFilter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("FILTER_PACK"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomOfFilterPackUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.BaseOfFilterUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("FILTER_PACK"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtTopOfScreen, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfScreen)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbTopOfScreenUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.TopOfScreenUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbScreenType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.ScreenType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.cbSlotType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "slot_type", My.Resources.SlotType)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtScreenSlotSize, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "slot_size", My.Resources.SlotSize)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbScreenSlotSizeUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "slot_size_unit", My.Resources.SlotSizeUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtScreenDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "inner_diameter", My.Resources.ScreenDiameter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbScreenDiameterUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "diameter_unit", My.Resources.ScreenDiameterUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtBottomOfScreen, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "end_depth", My.Resources.BaseOfScreen)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomOfScreenUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.BaseOfScreenUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SCREEN"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtBottomPipe, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.BaseOfSump)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("END_CAP"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomPipeUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.BaseOfSumpUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("END_CAP"))
        dmControlBinders.Add(binderDropDown)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomCapType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.EndCapType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("END_CAP"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("END_CAP"))
        dmControlBinders.Add(binderDropDown)

        ' Only the binders created up to this point receive the generic handler. That includes the
        ' location and remarks binders, whose AllowNoRowDataEntry is False.
        For Each nextBinder As IControlRowBinder In dmControlBinders
            AddHandler nextBinder.NoRowPresentForDataEntry, AddressOf Handler_NoRowPresentForDataEntry
        Next

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBaseBackfill, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.BaseBackfill)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        ' This handler is attached to this dropdown alone. Choosing a backfill material is what
        ' creates the row, seeded from the location and the filter pack.
        AddHandler binderDropDown.NoRowPresentForDataEntry, AddressOf Handler_NoRowPresentForDataEntryBackfillBase
        dmControlBinders.Add(binderDropDown)

        ' Several controls are bound twice. txtBottomOfFilterPack also feeds the BASE_BACKFILL
        ' top, txtBottomOfBoring feeds both location total_depth and the backfill base, and
        ' txtBottomOfScreen and txtBottomPipe feed the SUMP. One typed value can therefore reach
        ' two rows.
        binder = New ControlRowBinder(ucImage.txtBottomOfFilterPack, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfBaseBackfill)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtBottomOfBoring, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "end_depth", My.Resources.BaseOfBaseBackfill)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomOfBoringUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.BaseOfBaseBackfillUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtBoreholeDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "inner_diameter", My.Resources.BackfillDiameter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("BASE_BACKFILL"))
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtBottomOfScreen, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "start_depth", My.Resources.TopOfSump)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SUMP"))
        dmControlBinders.Add(binder)

        binder = New ControlRowBinder(ucImage.txtBottomPipe, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "end_depth", My.Resources.BaseOfSump)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SUMP"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbBottomPipeUnit, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "depth_unit", My.Resources.BaseOfSumpUnit)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SUMP"))
        dmControlBinders.Add(binderDropDown)

        binder = New ControlRowBinder(ucImage.txtScreenDiameter, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "inner_diameter", My.Resources.SumpDiameter)
        binder.AllowNoRowDataEntry = True
        binder.AddCondition("segment_type", GetClientSegmentType("SUMP"))
        dmControlBinders.Add(binder)

        binderDropDown = New ControlRowBinderDropDown(ucImage.cbSumpType, dmFormat.Edd, FormatInfoEQEDD.TABLE_WellConstruction, "material_type_code", My.Resources.SumpType)
        binderDropDown.AllowNoRowDataEntry = True
        binderDropDown.AddCondition("segment_type", GetClientSegmentType("SUMP"))
        binderDropDown.AddConditionDropDown("segment_type", GetClientSegmentType("SUMP"))
        ' The sump row is created only from its type dropdown, with its depths derived from the
        ' screen and end cap rows.
        AddHandler binderDropDown.NoRowPresentForDataEntry, AddressOf Handler_NoRowPresentForDataEntrySump
        dmControlBinders.Add(binderDropDown)
    End Sub

#End Region

#Region "Accessory Functions"
    ''' <summary>
    ''' Returns the well rows for the location's key. Brackets allow any column name, and single
    ''' quotes are doubled, so a key such as O'K becomes 'O''K'. The key is converted to a String,
    ''' so callers check for a null key first.
    ''' </summary>
    Private Function GetRowsForWell(ByRef locationRow As DataRow) As DataRow()
        Dim locationColumn As String = dmFormat.FormatInfo.GetLocationColKey
        Dim locationValue As String = locationRow(locationColumn)
        Return dmEdd.Tables(FormatInfoEQEDD.TABLE_Well).Select(String.Format("[{0}] = '{1}'", locationColumn, locationValue.Replace("'", "''")))
    End Function

    ''' <summary>
    ''' Looks through included schemas whose location contains -enum for a simple type named
    ''' well_unit_filter. Its first enumeration value becomes the rt_unit filter, so a facet of
    ''' length gives unit_type = 'length'. Includes of other kinds and items that are not simple
    ''' types are skipped. An empty facet leaves the filter empty, and Select with an empty
    ''' filter returns all rows.
    ''' </summary>
    Private Sub SetupDefaultUnits()
        Dim unitFilterValue As String = String.Empty
        For Each si As System.Xml.Schema.XmlSchemaInclude In dmFormat.Edd.Schema.Includes.OfType(Of System.Xml.Schema.XmlSchemaInclude)()
            If si.SchemaLocation.ToLower.Contains("-enum") Then
                For Each eo As System.Xml.Schema.XmlSchemaObject In si.Schema.Items
                    If TypeOf eo Is System.Xml.Schema.XmlSchemaSimpleType AndAlso (String.Compare(DirectCast(eo, System.Xml.Schema.XmlSchemaSimpleType).Name, "well_unit_filter", True)) = 0 Then
                        For Each eof As System.Xml.Schema.XmlSchemaObject In DirectCast(DirectCast(eo, System.Xml.Schema.XmlSchemaSimpleType).Content, System.Xml.Schema.XmlSchemaSimpleTypeRestriction).Facets
                            If eof.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                unitFilterValue = DirectCast(eof, System.Xml.Schema.XmlSchemaEnumerationFacet).Value.Trim
                                If String.IsNullOrEmpty(unitFilterValue) Then
                                    Exit For
                                Else
                                    unitFilterValue = "unit_type = '" & unitFilterValue & "'"
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' Both unit combos share one filtered unit list, rebuilt from scratch on every format
        ' open.
        ucImage.cbDefaultUnitDepth.ValueList.ValueListItems.Clear()
        ucImage.cbDefaultUnitDiameter.ValueList.ValueListItems.Clear()
        Dim ccUnitRows As DataRow() = dmFormat.Rvf.Tables("rt_unit").Select(unitFilterValue)
        If ccUnitRows.Length = 0 Then
            ' If the filter matches no units, every rt_unit row is offered instead, so the combos
            ' are never left empty merely because of a mismatched filter.
            ccUnitRows = dmFormat.Rvf.Tables("rt_unit").Select()
        End If
        For Each dr As DataRow In ccUnitRows
            Dim unitCode As Object = dr.Item("unit_code")
            ucImage.cbDefaultUnitDepth.ValueList.ValueListItems.Add(unitCode)
            ucImage.cbDefaultUnitDiameter.ValueList.ValueListItems.Add(unitCode)
        Next

        ' Removing before adding keeps a single subscription even though this method runs on every
        ' format open.
        RemoveHandler ucImage.cbDefaultUnitDepth.ValueChanged, AddressOf Handler_DefaultUnitDepth_ValueChanged
        RemoveHandler ucImage.cbDefaultUnitDiameter.ValueChanged, AddressOf Handler_DefaultUnitDiameter_ValueChanged
        AddHandler ucImage.cbDefaultUnitDepth.ValueChanged, AddressOf Handler_DefaultUnitDepth_ValueChanged
        AddHandler ucImage.cbDefaultUnitDiameter.ValueChanged, AddressOf Handler_DefaultUnitDiameter_ValueChanged

        Dim tempValue As String
        ' Setting the saved value fires ValueChanged whenever the value actually changes. That
        ' pushes the unit into the new binders and writes it back to storage.
        tempValue = Main.GetInstance.GetValueForFormatTab(Me, VALUE_DEF_UNIT_DEPTH, Nothing)
        ucImage.cbDefaultUnitDepth.Value = tempValue
        tempValue = Main.GetInstance.GetValueForFormatTab(Me, VALUE_DEF_UNIT_DIAMETER, Nothing)
        ucImage.cbDefaultUnitDiameter.Value = tempValue
    End Sub

    ''' <summary>
    ''' Offers the chosen depth unit, as depth_unit, to every binder whose column is one of the four
    ''' depth columns. For example, choosing "m" gives all start_depth and end_depth binders of
    ''' every segment the pair depth_unit = "m". The choice is then stored for this format tab.
    ''' </summary>
    Private Sub Handler_DefaultUnitDepth_ValueChanged(sender As Object, e As EventArgs)
        UpdateDefaultValueFor("depth_to_bedrock", "depth_unit", ucImage.cbDefaultUnitDepth.Text)
        UpdateDefaultValueFor("total_depth", "depth_unit", ucImage.cbDefaultUnitDepth.Text)
        UpdateDefaultValueFor("start_depth", "depth_unit", ucImage.cbDefaultUnitDepth.Text)
        UpdateDefaultValueFor("end_depth", "depth_unit", ucImage.cbDefaultUnitDepth.Text)

        Main.GetInstance.SetValueForFormatTab(Me, VALUE_DEF_UNIT_DEPTH, ucImage.cbDefaultUnitDepth.Text)
    End Sub

    ''' <summary>
    ''' Diameter works the same way. Location hole_diameter pairs with hole_diameter_unit, and every
    ''' segment inner_diameter pairs with diameter_unit.
    ''' </summary>
    Private Sub Handler_DefaultUnitDiameter_ValueChanged(sender As Object, e As EventArgs)
        UpdateDefaultValueFor("hole_diameter", "hole_diameter_unit", ucImage.cbDefaultUnitDiameter.Text)
        UpdateDefaultValueFor("inner_diameter", "diameter_unit", ucImage.cbDefaultUnitDiameter.Text)

        Main.GetInstance.SetValueForFormatTab(Me, VALUE_DEF_UNIT_DIAMETER, ucImage.cbDefaultUnitDiameter.Text)
    End Sub

    ''' <summary>
    ''' Column names are matched without regard to case or table, so one call reaches the location
    ''' binder and every segment binder that share that column name.
    ''' </summary>
    Private Sub UpdateDefaultValueFor(columnNameEntered As String, columnNameDefaulted As String, value As Object)
        For Each binder As IControlRowBinder In dmControlBinders
            If String.Compare(binder.ColumnName, columnNameEntered, True) = 0 Then
                binder.AddNewRowValue(columnNameDefaulted, value)
            End If
        Next
    End Sub

    Private Function GetClientSegmentType(ByVal segmentType As String) As String
        ' Returns what GetRemapInternal gives for the internal segment name through the
        ' edge_segment_type remap in the format's Rvf. Every segment condition and seeding query
        ' goes through here, so the stored segment_type values follow the format.
        Return SyreRa.EDGE.Helpers.EdpHelper.GetRemapInternal("edge_segment_type", "segment_type", segmentType, dmFormat.Rvf)
    End Function

#End Region

#Region "Copy Paste"

    ''' <summary>
    ''' Copy only remembers the chooser's selection after checking that exactly one location is
    ''' chosen. No rows are read here, so Paste copies the source as it is when Paste is pressed.
    ''' </summary>
    Private Sub CopyWellInstallation()

        Dim m As Main = Main.GetInstance()

        copySelectedLocations = m.GetLocationChooser.GetSelectedLocations()

        If copySelectedLocations.Count = 0 Then
            MessageBox.Show(My.Resources.msg_SelectLocationToCopy, My.Resources.Title_NoLocationSelected, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If copySelectedLocations.Count > 1 Then
            MessageBox.Show(My.Resources.msg_SelectOnlyOneLocation, My.Resources.Title_NoLocationSelected, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        MessageBox.Show(My.Resources.msg_WellFormCopy, My.Resources.Title_Copy, MessageBoxButtons.OK)

    End Sub

    ''' <summary>
    ''' Replaces the target location's well-construction rows with copies of the source's rows. It
    ''' then copies the listed location columns, such as hole diameter, depths and units, from the
    ''' source location row. The target is the first selected location.
    ''' </summary>
    Private Sub PasteWellInstallation()

        Dim tableWellConstruction As DataTable = dmEdd.Tables(FormatInfoEQEDD.TABLE_WellConstruction)
        Dim tableLocation As DataTable = dmEdd.Tables(FormatInfoEQEDD.TABLE_Location)
        Dim copyData As New List(Of DataRow)
        Dim pasteData As New List(Of DataRow)
        Dim newRow As DataRow = Nothing
        Dim copyLocationInfo As DataRow = Nothing
        Dim pasteLocationInfo As DataRow = Nothing

        Dim m As Main = Main.GetInstance()
        Dim selectedLocation As List(Of DataRow) = m.GetLocationChooser.GetSelectedLocations()

        Dim wellTable As DataTable = dmEdd.Tables(FormatInfoEQEDD.TABLE_Well)

        Dim addRow As Boolean = True

        Dim proceed As DialogResult

        Dim listBackfill As New List(Of String)
        listBackfill.Add("hole_diameter")
        listBackfill.Add("depth_unit")
        listBackfill.Add("total_depth")
        listBackfill.Add("depth_unit")
        listBackfill.Add("hole_diameter_unit")
        listBackfill.Add("depth_to_bedrock")

        ' Paste needs an earlier successful Copy and a current selection. Each missing piece gets
        ' its own message.
        If copySelectedLocations Is Nothing OrElse copySelectedLocations.Count = 0 Then
            MessageBox.Show(My.Resources.msg_NoDataToPaste, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If selectedLocation Is Nothing OrElse selectedLocation.Count = 0 Then
            MessageBox.Show(My.Resources.msg_SelectLocation, My.Resources.Title_NoLocationSelected, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Rows.Contains looks up the well table's primary key, which must be sys_loc_code; without
        ' a primary key it throws. The first selected location is the paste target. If no well row
        ' exists, one is added first and the overwrite prompt is skipped.
        If Not wellTable.Rows.Contains(selectedLocation(0).Item("sys_loc_code")) Then
            Dim locations As List(Of DataRow) = m.GetLocationChooser().GetSelectedLocations()
            ' AddRows runs its own checks and messages on the current selection. The overwrite
            ' prompt is skipped on this path, since there was no well record to overwrite.
            Me.AddRows(locations, m.GetTaskChooser.GetTaskCode)
            addRow = False
        End If

        If addRow Then
            proceed = MessageBox.Show(My.Resources.msg_PasteDataOverwriteData, My.Resources.Title_Warning, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If Not proceed.Equals(DialogResult.OK) Then
                Exit Sub
            End If
        End If
        ' Each source row is copied column by column into a new row of the same table, so column
        ' indexes line up. Only sys_loc_code is then changed to the target.
        For Each rowTemp As DataRow In tableWellConstruction.Rows
            If rowTemp.Item("sys_loc_code").Equals(copySelectedLocations(0).Item("sys_loc_code")) Then
                newRow = tableWellConstruction.NewRow()
                For i As Integer = 0 To rowTemp.Table.Columns.Count - 1
                    newRow(i) = rowTemp.Item(i)
                Next
                newRow.Item("sys_loc_code") = selectedLocation(0).Item("sys_loc_code")
                copyData.Add(newRow)
            End If
        Next


        ' The target's existing rows are collected before the copies are added, so the new rows
        ' are not swept up and removed with the old ones. This holds even when source and target
        ' are the same location.
        For Each rowTemp As DataRow In tableWellConstruction.Rows
            If rowTemp.Item("sys_loc_code").Equals(selectedLocation(0).Item("sys_loc_code")) Then
                pasteData.Add(rowTemp)
            End If
        Next

        For Each dr As DataRow In copyData
            tableWellConstruction.Rows.Add(dr)
        Next

        For Each dr As DataRow In pasteData
            tableWellConstruction.Rows.Remove(dr)
            dr.Delete()
        Next

        ' The whole location table is scanned without stopping, so if a key appears more than
        ' once, the last matching row is used. Columns are copied only when both rows exist.
        For Each rowTemp As DataRow In tableLocation.Rows
            If rowTemp.Item("sys_loc_code").Equals(copySelectedLocations(0).Item("sys_loc_code")) Then
                copyLocationInfo = rowTemp
            End If
            If rowTemp.Item("sys_loc_code").Equals(selectedLocation(0).Item("sys_loc_code")) Then
                pasteLocationInfo = rowTemp
            End If
        Next
        If Not copyLocationInfo Is Nothing AndAlso Not pasteLocationInfo Is Nothing Then
            For Each backfillColumn As String In listBackfill
                pasteLocationInfo(backfillColumn) = copyLocationInfo(backfillColumn)
            Next
        End If
        ' Redraws the displayed location, if one is shown (none is while several are selected).
        If dmRowLocation IsNot Nothing Then UpdateForLocation(dmRowLocation)
        MessageBox.Show(My.Resources.msg_PasteSuccess, My.Resources.Title_Success, MessageBoxButtons.OK)
    End Sub

#End Region

    ''' <summary>
    ''' Builds the snapshot name from the control's Name and the location key. For example,
    ''' "TabWellConstruction_B2" if the control keeps its type name.
    ''' </summary>
    Public Function GetRecordFileName(recordRow As DataRow) As String Implements IFormSnapshot.GetRecordFileName
        Return MyBase.Name + "_" + recordRow("sys_loc_code").ToString
    End Function


    Private Sub ucImage_Load(sender As Object, e As EventArgs) Handles ucImage.Load

    End Sub

    Private Sub printPanel_Paint(sender As Object, e As PaintEventArgs) Handles printPanel.Paint

    End Sub

    ''' <summary>
    ''' Shows one location. Binder events are switched off while the controls are filled and
    ''' switched back on afterwards. Entry is enabled only when exactly one well row exists; zero or
    ''' several well rows leave the binders blank and disabled. The caption shows the location key.
    ''' </summary>
    Public Sub UpdateForLocation(locationRow As DataRow) Implements IFormDataSelection.UpdateForLocation
        BindersIgnoreEvents(True)
        dmRowLocation = locationRow
        ucImage.Enabled = True
        Dim locationColumn As String = dmFormat.FormatInfo.GetLocationColKey()
        ' Converting to String assumes a non-null key. UpdateForLocations and GetStreamsToPrint
        ' check this before calling.
        Dim locationValue As String = dmRowLocation(locationColumn)
        SetLocationText(locationValue)
        Dim wellRows As DataRow() = GetRowsForWell(dmRowLocation)
        If wellRows.Length = 0 Then
            ResetBinders()
            EnableBinders(False)
        ElseIf wellRows.Length = 1 Then
            For i As Integer = dmControlBinders.Count - 1 To 0 Step -1
                ' Each binder receives every row of its own table for this location. Its segment
                ' condition then decides which of those rows it shows. The loop runs from last to
                ' first.
                Dim nextbinderRows As DataRow() = dmEdd.Tables(dmControlBinders(i).TableName).Select(String.Format("[{0}] = '{1}'", locationColumn, locationValue.Replace("'", "''")))
                dmControlBinders(i).DisplayRows(nextbinderRows)
            Next
            EnableBinders(True)
        Else
            ' multiple wells for this location (not supported for data entry)
            ResetBinders()
            EnableBinders(False)
        End If

        BindersIgnoreEvents(False)
        UpdateMenu()
    End Sub

    Public Sub UpdateForRow(locationRow As DataRow, recordRow As DataRow) Implements IFormDataSelection.UpdateForRow
        ' The record row is ignored, because the whole location is redrawn.
        UpdateForLocation(locationRow)
    End Sub

    Private Function hasRows(locationRow As DataRow) As Boolean
        ' Count on the array comes from the LINQ extension. It is true when the location has at
        ' least one well row.
        Return GetRowsForWell(locationRow).Count > 0
    End Function

    ''' <summary>
    ''' Returns the location row itself, not its well rows, when a well record exists. Otherwise it
    ''' returns an empty list, which is also the result for Nothing.
    ''' </summary>
    Public Function GetRows(locationRow As DataRow) As List(Of DataRow) Implements IFormDataSelection.GetRows
        Dim rows As New List(Of DataRow)
        If locationRow IsNot Nothing Then
            If hasRows(locationRow) Then
                rows.Add(locationRow)
            End If
        End If
        Return rows
    End Function

    ''' <summary>
    ''' Me.Name here is the class's own Name property, so the key is the type name.
    ''' </summary>
    Function GetFormKey() As String Implements IFormDataSelection.GetFormKey
        Return Me.Name
    End Function

End Class
End Namespace
