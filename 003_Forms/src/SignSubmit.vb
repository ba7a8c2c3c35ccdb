' Collects a user name, password, facility and submission target, then signs the data of the
' loaded format definition and either saves it to a local file or sends it to a server. Each field
' edit re-runs checkSubmit, which enables Submit only when every field is filled and the target
' matches an accepted HTTP or FTP pattern. Save runs on the UI thread. Submit copies its inputs
' into fields and starts BackgroundWorker1, which authenticates, packages the signed EDD in memory
' and uploads it, reporting status back through ProgressChanged. Sign_Load fills the fields from
' stored user settings and from schema enumerations and facility tables.
Imports System.ComponentModel
Imports System.Net
Imports System.IO
Imports System.Xml.Schema
Imports SyreRa.Common
Imports System.Data
Imports SyreRa.EDP
Imports log4net
Imports SyreRa.Common.log4net
Imports system.Text.RegularExpressions
Imports SyreRa.enterprise.syrera.com
Imports SyreRa.Common.Net.Ftp
Imports SyreRa.Common.Utilities

Public Class SignSubmit
    Private Shared _Log As ILog = GetLogger(GetType(SignSubmit))
    ''' <summary>
    ''' Source of everything the form works on: its schema Id prefixes the stored setting keys, its
    ''' data is signed, and its package and tables supply facility choices.
    ''' </summary>
    Public m_EFD As EddFormatDefinition
    ''' <summary>
    ''' Passed unchanged to both SignAndSave calls; it stays empty when the one-argument constructor
    ''' is used.
    ''' </summary>
    Dim _dateFormat As String = String.Empty
    Dim _timeFormat As String = String.Empty
    Dim UserName As String = String.Empty
    Dim Pwd As String = String.Empty
    ''' <summary>
    ''' Value handed to SignAndSave in place of the raw password; it is built in SignSubmitEdd
    ''' before either branch runs.
    ''' </summary>
    Dim HashedPwd As String = String.Empty
    ''' <summary>
    ''' SubmitURL and Facility are copied from the combo boxes before the worker starts, so DoWork
    ''' reads these fields instead of touching controls from its thread.
    ''' </summary>
    Dim SubmitURL As String = String.Empty
    Dim Facility As String = String.Empty
    ''' <summary>
    ''' sAs_FileName and ss_FileName are filled in Sign_Load from schema enumerations and only shape
    ''' the default name offered in the save dialog.
    ''' </summary>
    Dim sAs_FileName As String = String.Empty
    Dim ss_FileName As Object = String.Empty

    ''' <summary>
    ''' Set by FormClosing when the worker is still busy. RunWorkerCompleted reads it to skip Close
    ''' on a form that is already closing, then resets it.
    ''' </summary>
    Dim IsCancelled As Boolean = False
    'constructor
    Sub New(ByVal efd As EddFormatDefinition)
        ' Delegates with empty date and time formats.
        Me.New(efd, String.Empty, String.Empty)
    End Sub
    Sub New(ByVal efd As EddFormatDefinition, ByVal dateFormat As String, ByVal timeFormat As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.HelpRequested, AddressOf SyreRa.Common.Help.HelpRequested

        _dateFormat = dateFormat
        _timeFormat = timeFormat
        m_EFD = efd
    End Sub

    ''' <summary>
    ''' Selects the branch taken in SignSubmitEdd.
    ''' </summary>
    Private Enum SignSubmitType
        Save
        Submit
    End Enum
    Private Structure SubmitData
        Dim SubmitURL As String
        Dim Facility As String
    End Structure


    ''' <summary>
    ''' All four TextChanged handlers re-run the same validation, so the Submit button always
    ''' reflects the current field values.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        checkSubmit()
    End Sub
    Private Sub txtUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUser.TextChanged
        checkSubmit()
    End Sub
    Private Sub cmbFacility_TextChanged(sender As Object, e As EventArgs) Handles cmbFacility.TextChanged
        checkSubmit()
    End Sub
    Private Sub cmbSubmitURL_textChanged(sender As Object, e As EventArgs) Handles cmbSubmitURL.TextChanged
        checkSubmit()
    End Sub
    ' change on change on form fields
    Private Sub checkSubmit()
        Dim HttpPattern As New Regex("^[h|H][t|T][t|T][p|P][s|S]?://.*")
        Dim UrlPattern As New Regex("^[h|H][t|T][t|T][p|P][s|S]?://.*/edpsubmit.asmx$")
        Dim FtpPattern As New Regex("^[F|f][T|t][P|p]://.*")
        Dim IsUrlValid As Boolean = False
        If HttpPattern.Match(cmbSubmitURL.Text).Success Then
            If UrlPattern.Match(cmbSubmitURL.Text).Success Then
                IsUrlValid = True
            Else
                ' An HTTP address without the service page disables Submit, shows the warning and
                ' exits before the other fields are checked.
                btnSubmit.Enabled = False
                lblWarnURL.Text = "Please add 'edpsubmit.asmx' to URL"
                Exit Sub
            End If
        End If
        If FtpPattern.Match(cmbSubmitURL.Text).Success Then
            IsUrlValid = True
        End If
        ' The warning is cleared only after the HTTP check has passed or did not apply. Any text
        ' that matches neither scheme leaves IsUrlValid False without a warning.
        lblWarnURL.Text = ""
        If txtPassword.Text = "" Or txtUser.Text = "" Or cmbFacility.Text = "" Or Not IsUrlValid Then
            btnSubmit.Enabled = False
            Exit Sub
        End If
        btnSubmit.Enabled = True
    End Sub

    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        SignSubmitEdd(SignSubmitType.Submit)
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Saving reports no progress, so the bar is hidden.
        statusStrip.Panels.Item("progressBar").Visible = False
        SignSubmitEdd(SignSubmitType.Save)
    End Sub
    Private Sub SignSubmitEdd(ByVal type As SignSubmitType)
        Dim dlgSave As New SaveFileDialog()
        Dim user As CurrentUser = CurrentUser.GetCurrentUser()
        ' Uses the schema Id as the prefix for the setting keys, so stored credentials are kept
        ' per schema. Sign_Load reads the same keys.
        Dim settingContext As String = m_EFD.Schema.Id

        Try
            Cursor.Current = Cursors.WaitCursor
            statusStrip.Panels.Item("progressBar").ProgressBarInfo.Value = 0

            ' The checks are repeated here because the Save button is not gated by checkSubmit.
            UserName = txtUser.Text.Trim()
            Pwd = txtPassword.Text.Trim()
            If UserName.Length = 0 Then
                Message.Show(My.Resources.Resources.UsernameReq, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                txtUser.Focus()
                Exit Sub
            End If
            If Pwd.Length = 0 Then
                Message.Show(My.Resources.Resources.PasswordReq, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                txtPassword.Focus()
                Exit Sub
            End If
            If cmbFacility.Text.Length = 0 Then
                Message.Show(My.Resources.Resources.FacilityReq, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                cmbFacility.Focus()
                Exit Sub
            End If
            ' A non-Nothing Tag passes the text through unchanged as HashedPwd. Any keystroke in
            ' the box clears Tag, so a typed password is always hashed: the salted hash, a
            ' newline, then the encrypted unsalted hash.
            If txtPassword.Tag Is Nothing Then
                HashedPwd = Utilities.String.HashPasswordSalt(Pwd) + Environment.NewLine + Encryption.EncryptStringBase64(Utilities.String.HashPassword(Pwd))
            Else
                HashedPwd = Pwd
            End If
            ' When checked, the user name and the Base64-encrypted password are stored with the
            ' flag "True". When unchecked, only the flag becomes "False" and earlier values stay
            ' stored, but Sign_Load ignores them unless the flag is "True".
            If chkSavePassword.Checked Then
                user.SetValue(settingContext & "_SignedEDDUser", UserName)
                If chkSavePassword.Checked Then
                    user.SetValue(settingContext & "_SignedEDDPassword", Encryption.EncryptStringBase64(Pwd))
                End If
                user.SetValue(settingContext & "_SignedEDDSaveChecked", "True")
            Else
                user.SetValue(settingContext & "_SignedEDDSaveChecked", "False")
            End If

            Select Case type
                Case SignSubmitType.Save
                    With dlgSave
                        .InitialDirectory = Settings.GetLocalWorkingFolder
                        .AddExtension = True
                        .Title = My.Resources.Resources.SaveDataFileAs
                        .Filter = "Zipped EDD (*.zip)|*.zip|EDD (*.edd)|*.edd"
                        .DefaultExt = ".zip"
                        ' When the ss_filename enumeration is "coc_id", the name is
                        ' chain_of_custody, facility and schema Id from the first COC_v1 row, or
                        ' from the second row if the first is a comment row. Otherwise it is a
                        ' yyyyMMdd HHmmss timestamp, the facility, and the sAs_FileName value or
                        ' the schema Id.
                        If ss_FileName.ToString.ToLower.Equals("coc_id") Then
                            If Not m_EFD.IsCommentRow(m_EFD.Tables("COC_v1").Rows(0)) Then
                                .FileName = String.Format("{0}.{1}.{2}", m_EFD.Tables("COC_v1").Rows(0).Item("chain_of_custody"), cmbFacility.Text, m_EFD.Schema.Id)
                            Else
                                .FileName = String.Format("{0}.{1}.{2}", m_EFD.Tables("COC_v1").Rows(1).Item("chain_of_custody"), cmbFacility.Text, m_EFD.Schema.Id)
                            End If

                        Else
                            If String.IsNullOrEmpty(sAs_FileName) Then
                                .FileName = String.Format("{0:yyyyMMdd HHmmss}.{1}.{2}", Date.Now, cmbFacility.Text, m_EFD.Schema.Id)
                            Else
                                .FileName = String.Format("{0:yyyyMMdd HHmmss}.{1}.{2}", Date.Now, cmbFacility.Text, sAs_FileName)
                            End If
                        End If

                        ' Cancel blanks the name so the length check below skips saving.
                        If .ShowDialog() = system.Windows.Forms.DialogResult.Cancel Then
                            .FileName = String.Empty
                        End If
                    End With

                    If dlgSave.FileName.Length > 0 Then
                        ' The helper gets the chosen filter, its index, the name and the default
                        ' extension, and returns the final path.
                        Dim fn As String = Helpers.SaveDialogHelper.AppendExtension(dlgSave.Filter, dlgSave.FilterIndex, dlgSave.FileName, dlgSave.defaultext)
                        ' On success the form closes. On failure it stays open so the user can try
                        ' again.
                        If m_EFD.SignAndSave(fn, UserName, HashedPwd, _dateFormat, _timeFormat) Then
                            Message.Show(My.Resources.Resources.EddSignedAndSaved, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                            Close()
                        Else
                            Message.Show(My.Resources.Resources.EddSignedAndSavedFailed, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                        End If
                    End If
                Case SignSubmitType.Submit
                    If cmbSubmitURL.Text.Length = 0 Then
                        Message.Show(My.Resources.Resources.UrlFtpIsReq, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                        cmbSubmitURL.Focus()
                        Exit Sub
                    End If

                    statusStrip.Panels.Item("progressBar").Visible = True
                    ' Copies the inputs into fields so that DoWork can read them safely from the
                    ' worker thread.
                    Facility = cmbFacility.Text
                    SubmitURL = cmbSubmitURL.Text

                    ' Returns immediately, so the Finally block resets the cursor and status text
                    ' while the upload still runs.
                    BackgroundWorker1.RunWorkerAsync()
            End Select
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
            Message.Show(ex)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            statusStrip.Panels.Item("statusText").Text = String.Empty
        End Try
    End Sub

    'Background Worker
#Region "explicitly connected to the BackgroundWorker1"

    ''' <summary>
    ''' Runs the submission in steps: authenticate (non-FTP only), package, send. Before each step
    ''' it checks CancellationPending and returns early if set. A ProgressChanged report with a
    ''' string becomes status text, and one with no state moves the progress bar. Early exits report
    ''' String.Empty to clear the status.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Try
        Resources.ImpersonateCulture()

        ' step 1: setup the filename for the zip file that will be submitted
        Dim newFilename As String = String.Format("{0:yyyyMMdd HHmmss}.{1}.{2}.zip", Date.Now, Facility, m_EFD.Schema.Id)
        ' The FTP path never uses this proxy, so it stays Nothing there.
        Dim edp As edpSubmit = Nothing  'initialised here, but used later only when not an FTP submission
        Dim sessionID As String = String.Empty

        ' if the submission is not FTP based, then create an instance of the EDP web service and try to 
        ' authenticate the user
        If (Not SubmitURL.StartsWith("ftp", StringComparison.OrdinalIgnoreCase)) Then
            If BackgroundWorker1.CancellationPending Then
                Return
            End If

            ' step 2: authenticate the user
            BackgroundWorker1.ReportProgress(0, "Authentication ...")

            ' The custom handler of the definition builds the service proxy for the URL.
            edp = m_EFD.CustomHandler.CreateEDPSubmit(SubmitURL)
            ' A name such as "DOMAIN\name" that matches the current domain and Windows user also
            ' attaches the default Windows credentials to the proxy.
            If UserName.StartsWith(Environment.UserDomainName) AndAlso UserName.EndsWith(Environment.UserName) Then
                edp.Credentials = CredentialCache.DefaultCredentials
            End If
            ' Receives the raw password, not HashedPwd. An empty or Nothing session ID means the
            ' credentials were rejected.
            sessionID = edp.authenticateUser(UserName, Pwd)
            If String.IsNullOrEmpty(sessionID) Then
                Message.Show(My.Resources.Resources.UserAndPassNotAccepted, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                BackgroundWorker1.ReportProgress(0, String.Empty)
                Exit Sub
            End If
        End If

        ' step 3 - cretate the memory stream containg the zipped signed EDD file 
        If BackgroundWorker1.CancellationPending Then
            Return
        End If
        BackgroundWorker1.ReportProgress(0, "Packaging EDD ...")

        ' Uses the same signing call as Save, but writes into memory so the bytes can be uploaded
        ' without a temporary file.
        Dim memStream As New MemoryStream()
        If Not m_EFD.SignAndSave(memStream, UserName, HashedPwd, _dateFormat, _timeFormat) Then
            Message.Show(My.Resources.Resources.UnableToZipEdd, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            BackgroundWorker1.ReportProgress(0, String.Empty)
            Return
        End If

        ' step 4: this step sends the EDD. If the submission is FTP based (i.e Property Ftp enabled), then this 
        ' is a simple file transfer. If the transfer is not FTP based, then the EDD is transmitted as blocks of
        ' data as per the original EDP implementation
        If BackgroundWorker1.CancellationPending Then
            Return
        End If
        BackgroundWorker1.ReportProgress(0, "Sending EDD ...")

        If SubmitURL.StartsWith("ftp", StringComparison.OrdinalIgnoreCase) Then
            Try
                ' Rewinds the stream, because SignAndSave leaves the position at the end.
                memStream.Position = 0
                Dim client As New FtpClient(SubmitURL)

                client.setBinaryMode(True)
                If Not client.upload(newFilename, memStream) Then
                    Message.Show(String.Format(My.Resources.Resources.SubmitEddError, newFilename), Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                    BackgroundWorker1.ReportProgress(0, String.Empty)
                    Return
                End If
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                Message.Show(My.Resources.Resources.TransmitEddError & Environment.NewLine & ex.Message, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                BackgroundWorker1.ReportProgress(0, String.Empty)
                Exit Sub
            End Try

        Else
            ' non FTP submission
            Dim buffer() As Byte = memStream.ToArray()
            Dim index As Integer = 0
            Dim currentProgress As Double = 0
            ' Sends full 4096-byte blocks, then one final partial block that reports 100. For
            ' 10000 bytes, two blocks bring index to 8192, and the remaining 1808 bytes go in the
            ' partial block. An exact multiple such as 8192 ends without a partial block. An empty
            ' buffer sends nothing.
            While index < buffer.Length
                If BackgroundWorker1.CancellationPending Then
                    Return
                End If
                If buffer.Length - index < 4096 Then
                    ' The array is sized to exactly the remaining bytes, because VB array bounds
                    ' are inclusive.
                    Dim neoBuff = New Byte(buffer.Length - index - 1) {}
                    Array.Copy(buffer, index, neoBuff, 0, buffer.Length - index)
                    edp.sendBytes(sessionID, 0, neoBuff.Length, neoBuff)
                    BackgroundWorker1.ReportProgress(100)
                    Exit While
                End If
                Dim cur(4095) As Byte
                Array.Copy(buffer, index, cur, 0, 4096)
                edp.sendBytes(sessionID, 0, cur.Length, cur)
                index += 4096
                ' Reports only when the sent fraction has grown by at least 1% since the last
                ' report. With 1,000,000 bytes each block adds about 0.41%, so roughly every third
                ' block reports.
                If (index / buffer.Length) - currentProgress >= 0.01 Then
                    BackgroundWorker1.ReportProgress(CInt((index / buffer.Length) * 100))
                    currentProgress = (index / buffer.Length)
                End If
            End While

            ' The checksum covers the whole signed stream and is sent with the file name in the
            ' final call, which closes the upload for this session.
            Dim chksum As New Checksum(memStream)
            Try
                edp.sendBytesFinal(sessionID, newFilename, chksum.ToString)
            Catch ex As Exception
                _Log.Error(ex.Message, ex)
                Message.Show(My.Resources.Resources.TransmitEddError & Environment.NewLine & ex.Message, Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                BackgroundWorker1.ReportProgress(0, String.Empty)
                Exit Sub
            End Try
        End If

        BackgroundWorker1.ReportProgress(0, "Complete.")
        Message.Show(String.Format(My.Resources.Resources.TransmitEddSuccess, newFilename), Message.Type.Information, "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)

        Catch ex As Exception
            ' The exception goes through ProgressChanged so it is displayed on the UI thread.
            _Log.Error(ex.Message, ex)
            BackgroundWorker1.ReportProgress(0, ex)
        End Try


    End Sub

    ''' <summary>
    ''' An exception state shows a message. A Nothing state, which CStr keeps as Nothing, sets the
    ''' bar percentage. Any string, including empty, replaces the status text.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If TypeOf e.UserState Is Exception Then
            Message.Show(DirectCast(e.UserState, System.Exception))
        Else
            Dim msg As String = CStr(e.UserState)
            If msg Is Nothing Then
                statusStrip.Panels.Item("progressBar").ProgressBarInfo.Value = e.ProgressPercentage
            Else
                Me.statusStrip.Panels.Item("statusText").Text = msg
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after every worker exit, including early returns. It closes the form unless the close
    ''' was started by the user during the run.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        statusStrip.Panels.Item("progressBar").Visible = False
        If Not IsCancelled Then
            Close()
        Else
            IsCancelled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Restores saved credentials, then reads schema enumerations and facility tables. Any
    ''' exception is logged and swallowed, leaving the URL box free for typing.
    ''' </summary>
    Private Sub Sign_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        statusStrip.Panels.Item("statusText").Text = String.Empty
        statusStrip.Panels.Item("progressBar").Visible = False

        Dim user As CurrentUser = CurrentUser.GetCurrentUser()
        Dim settingContext As String = m_EFD.Schema.Id
        Try
            Dim encPassword As String
            Dim FacilityName As String
            ' The user name is restored only if the decrypted password is non-empty.
            If user.GetValue(settingContext & "_SignedEDDSaveChecked", String.Empty) = "True" Then 'retrieve stored password - if there
                encPassword = user.GetValue(settingContext & "_SignedEDDPassword", String.Empty)
                txtPassword.Text = Encryption.DecryptStringBase64(encPassword)
                If txtPassword.Text.Length > 0 Then
                    txtUser.Text = user.GetValue(settingContext & "_SignedEDDUser", String.Empty)
                    chkSavePassword.Checked = True
                Else
                    chkSavePassword.Checked = False
                End If
            End If

            Dim item As XmlSchemaObject
            Dim visit As XmlSchemaInclude
            ' Only includes whose location contains "-enum" are searched. Each is matched by
            ' simple-type name in any case. Items that are not simple types yield Nothing and
            ' match no case.
            For Each visit In m_EFD.Schema.Includes.OfType(Of XmlSchemaInclude)()
                If visit.SchemaLocation.ToLower.Contains("-enum") Then
                    For Each item In DirectCast(visit, XmlSchemaInclude).Schema.Items
                        Select Case TryCast(item, XmlSchemaSimpleType)?.Name.ToLower
                            Case "ss_submit_url"
                                Dim EnumerateItem As XmlSchemaObject
                                ' Every non-empty enumeration value becomes a submit URL choice.
                                For Each EnumerateItem In DirectCast(DirectCast(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                    If EnumerateItem.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim URL As String = DirectCast(EnumerateItem, XmlSchemaEnumerationFacet).Value.Trim
                                        If (URL.Length > 0) Then
                                            cmbSubmitURL.Items.Add(URL)
                                        End If
                                    End If
                                Next
                            Case "ss_filename"
                                Dim EnumerateItem As XmlSchemaObject
                                ' Only the first non-empty value is kept, and the same applies to
                                ' sas_filename below.
                                For Each EnumerateItem In DirectCast(DirectCast(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                    If EnumerateItem.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim URL As String = DirectCast(EnumerateItem, XmlSchemaEnumerationFacet).Value.Trim
                                        If (URL.Length > 0) Then
                                            ss_FileName = URL
                                            Exit For
                                        End If
                                    End If
                                Next
                            Case "sas_filename"
                                For Each EnumerateItem In DirectCast(DirectCast(item, XmlSchemaSimpleType).Content, XmlSchemaSimpleTypeRestriction).Facets
                                    If EnumerateItem.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim URL As String = DirectCast(EnumerateItem, XmlSchemaEnumerationFacet).Value.Trim
                                        If (URL.Length > 0) Then
                                            sAs_FileName = URL
                                            Exit For
                                        End If
                                    End If
                                Next
                        End Select
                    Next
                End If
            Next
            ' With no listed URLs, the combo box accepts typed text.
            If cmbSubmitURL.Items.Count = 0 Then
                'if no url option from package.xml
                cmbSubmitURL.DropDownStyle = ComboBoxStyle.DropDown
            End If

            'llinck to facility in package.xml
            FacilityName = String.Empty
            ' Facility choices come from one of three sources. FacilityName stays empty in the
            ' first branch, so a package dt_facility table, when present, replaces that binding.
            If Not EDGE_Handler.DetermineIsEdge() AndAlso m_EFD.package.Tables.Contains("facility") Then
                For Each facilityRow In m_EFD.package.Tables("facility").Rows
                    cmbFacility.DataSource = m_EFD.package.Tables("facility")
                Next
            ElseIf m_EFD.Tables.Contains("facility_readonly") Then
                AddHandler cmbFacility.InitializeLayout, AddressOf Me.Handler_cmbFacility_InitializeLayout
                cmbFacility.DisplayMember = "facility_code"
                cmbFacility.ValueMember = "facility_code"
                cmbFacility.DataSource = m_EFD.Tables("facility_readonly")
                For Each facilityRow As DataRow In m_EFD.Tables("facility_readonly").Select()
                    FacilityName = facilityRow.Item(0)
                    ' Rows whose first character matches the comment indicator are skipped. Each
                    ' other row overwrites the value, so the last such row ends up selected.
                    If Mid(FacilityName, 1, 1) <> m_EFD.CommentIndicator(0) Then
                        cmbFacility.Value = FacilityName
                    End If
                Next
            End If
            If FacilityName = String.Empty AndAlso m_EFD.package.Tables.Contains("dt_facility") Then ' new way
                AddHandler cmbFacility.InitializeLayout, AddressOf Me.Handler_cmbFacility_InitializeLayout
                cmbFacility.DisplayMember = "facility_code"
                cmbFacility.ValueMember = "facility_code"
                cmbFacility.DataSource = m_EFD.package.Tables("dt_facility")
                For Each facilityRow In m_EFD.package.Tables("dt_facility").Select()
                    ' The selected value is the second column of the first dt_facility row.
                    FacilityName = m_EFD.package.Tables("dt_facility").Rows(0).Item(1)
                    cmbFacility.Value = FacilityName
                Next
            End If

        Catch ex As Exception
            'squash exceptions
            _Log.Error(ex.Message, ex)
            cmbSubmitURL.DropDownStyle = ComboBoxStyle.DropDown
        End Try
        ' Leaves the progress bar reset for the first run.
        statusStrip.Panels.Item("progressBar").ProgressBarInfo.Value = 0
    End Sub


    ''' <summary>
    ''' Hides every dropdown column except facility_code and facility_name, compared
    ''' case-insensitively.
    ''' </summary>
    Private Sub Handler_cmbFacility_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs)
        For Each col In cmbFacility.DisplayLayout.Bands(0).Columns
            col.Hidden = (String.Compare(col.Key, "facility_code", True) <> 0 _
                          AndAlso _
                          String.Compare(col.Key, "facility_name", True) <> 0)
        Next col
    End Sub

    ''' <summary>
    ''' Clearing Tag marks the password as typed, so SignSubmitEdd hashes it.
    ''' </summary>
    Private Sub txtPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPassword.KeyPress
        txtPassword.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Does not stop the close. The worker sees the cancel only at its next CancellationPending
    ''' check, not during a blocking call.
    ''' </summary>
    Private Sub SignSubmit_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
            IsCancelled = True
        End If
    End Sub
End Class
