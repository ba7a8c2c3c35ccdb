Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports SyreRa.EDGE
Imports SyreRa.EDGE.Forms
Imports Xunit

' The host window's Sign & Submit command on an EDD opened in it: the preparation dialog is
' accepted, then the SignSubmit dialog is filled in and its Save or Submit button clicked, as a user
' does. The submit URL is the format's ss_submit_url (a copy of the format folder pointing at the
' submit service stand-in or at a local FTP server on 127.0.0.1). Runs in the host's "EDGE" AppDomain.
Public Class SignSubmitTests
    ''' <summary>
    ''' The credentials each SubmitService here is built with; the refused sign-in test types a
    ''' different password so that the service turns the sign-in down.
    ''' </summary>
    Private Const User As String = "alice"
    Private Const Password As String = "secret"

    ''' <summary>
    ''' Binding to port 0 lets the OS choose an unused loopback port. The listener is stopped before
    ''' returning, so the port is free only at that moment, and another process could take it before
    ''' the service or FTP server binds it.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Private Shared Function TempFolder(name As String) As String
        ' Each call makes a new folder whose name ends with a GUID in "N" form (32 hex digits, no
        ' dashes), so runs never share files; nothing here deletes these folders.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "v11-" & name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' A copy of the format folder whose ss_submit_url lists the one URL, and an EDD file beside it.
    Private Shared Function FormatWith(url As String) As String
        ' Climbs from the working directory through its parents until one holds 003_Forms/format.
        ' If none does, source stays Nothing and Directory.GetFiles below throws.
        Dim source As String = Nothing
        Dim d As New DirectoryInfo(Directory.GetCurrentDirectory())
        While source Is Nothing AndAlso d IsNot Nothing
            If Directory.Exists(Path.Combine(d.FullName, "003_Forms", "format")) Then source = Path.Combine(d.FullName, "003_Forms", "format")
            d = d.Parent
        End While
        Dim folder As String = TempFolder("format")
        ' Only the top-level files of the format folder are copied, not its subfolders.
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)), True)
        Next
        Dim enumFile As String = Path.Combine(folder, "EDGE-enum.xml")
        Dim doc As XDocument = XDocument.Load(enumFile)
        ' Single throws unless exactly one root child has name="ss_submit_url" and that child has
        ' exactly one child element, the restriction whose enumerations list the URLs.
        Dim restriction As XElement = doc.Root.Elements().Single(Function(t) t.Attribute("name").Value = "ss_submit_url").Elements().Single()
        ' The existing enumerations are removed, so the dialog's URL box lists only this URL, and
        ' SignAndSubmit can pick it as index 0.
        restriction.Elements().Remove()
        ' The new enumeration takes the restriction's namespace, so it sits in the same schema
        ' namespace as the ones it replaces.
        restriction.Add(New XElement(restriction.Name.Namespace + "enumeration", New XAttribute("value", url)))
        doc.Save(enumFile)
        ' One task, one location (MW-1) and one chain of custody (COC-7); AssertSignedEdd looks
        ' for the last two in the signed zip.
        File.WriteAllText(Path.Combine(folder, "site.edd.xml"),
            "<EDGE><Task_v1><task_code>T1</task_code></Task_v1><Location_v1><sys_loc_code>MW-1</sys_loc_code><loc_name>Well one</loc_name></Location_v1>" &
            "<COC_v1><chain_of_custody>COC-7</chain_of_custody></COC_v1></EDGE>")
        Return folder
    End Function

    ' What the user does, as "folder|user|password|button"; returns the messages shown, split by "|".
    Private Shared Function SignAndSubmit(job As String) As String
        ' a(0) is the folder, a(1) the user, a(2) the password and a(3) the name of the button
        ' control to click (btnSave or btnSubmit).
        Dim a() As String = job.Split("|"c)
        Dim main As New Main()
        main.OpenFormat(a(0))
        main.OpenEdd(Path.Combine(a(0), "site.edd.xml"))
        Dim messages As New List(Of String)
        ' seen makes the timer handle each form once, although it ticks every 100 ms while the
        ' form stays open.
        Dim seen As New HashSet(Of Form)
        ' A Windows Forms timer ticks through the UI thread's message loop, so it keeps running
        ' while main.SignAndSubmit shows its modal dialogs, and it can drive them.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' ToArray takes a snapshot, because clicking and closing forms can change
                ' Application.OpenForms while the loop runs.
                For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    Dim controls As List(Of Control) = FormatInfoTabTests.Controls(form)
                    ' OrElse skips seen.Add for a hidden form, so a form not yet visible is tried
                    ' again on a later tick.
                    If Not form.Visible OrElse Not seen.Add(form) Then
                        Continue For
                    ElseIf TypeOf form Is SignSubmitPrepare Then
                        controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                    ElseIf form.GetType().Name = "SignSubmit" Then
                        controls.First(Function(c) c.Name = "txtUser").Text = a(1)
                        controls.First(Function(c) c.Name = "txtPassword").Text = a(2)
                        CType(controls.First(Function(c) c.Name = "cmbSubmitURL"), ComboBox).SelectedIndex = 0
                        ' clicked after this tick, as the save dialog it opens needs the timer
                        form.BeginInvoke(New MethodInvoker(AddressOf CType(controls.First(Function(c) c.Name = a(3)), Button).PerformClick))
                    ElseIf form.GetType().Name = "MessageBoxForm" Then
                        ' The text is read from the message form's non-public msgbox_text field.
                        ' Close is posted with BeginInvoke, so the box closes after this tick
                        ' returns.
                        messages.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                        form.BeginInvoke(New MethodInvoker(AddressOf form.Close))
                    ElseIf form.GetType().Name = "DialogForm" Then
                        ' the save dialog: its proposed name, put in the EDD's folder
                        Dim name As ComboBox = controls.OfType(Of ComboBox).First(Function(c) c.Text.Contains(".FAC1."))
                        ' The proposed name is recorded before the box is changed, so in the Save
                        ' test shown(0) is this name and shown(1) the confirmation message.
                        messages.Add(name.Text)
                        ' Prefixing the EDD's folder puts the zip where the Save test looks for
                        ' it: the folder, then shown(0) & ".zip".
                        name.Text = Path.Combine(a(0), name.Text)
                        controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                    End If
                Next
            End Sub
        timer.Start()
        main.SignAndSubmit()
        ' The timer is stopped once main.SignAndSubmit has returned, so it no longer clicks or
        ' closes forms.
        timer.Stop()
        Return String.Join("|", messages)
    End Function

    ' The signed EDD in a zip: the EDD with its rows and the signer, and the signature naming the signer.
    Private Shared Sub AssertSignedEdd(signed As String)
        Using zip As ZipArchive = ZipFile.OpenRead(signed)
            ' Single throws unless the zip holds exactly one entry ending in ".edd"; the same
            ' holds below for ".sig".
            Dim edd As XDocument = XDocument.Load(zip.Entries.Single(Function(e) e.Name.EndsWith(".edd")).Open())
            ' The sequence must be exactly {"MW-1"}, so a missing or duplicated location row
            ' fails.
            Assert.Equal({"MW-1"}, edd.Root.Elements("Location_v1").Select(Function(e) e.Element("sys_loc_code").Value))
            Assert.Equal({"COC-7"}, edd.Root.Elements("COC_v1").Select(Function(e) e.Element("chain_of_custody").Value))
            Assert.Contains("signed_by=""alice""", edd.ToString())
            ' The signature text must begin with the signer's name and a bare line feed (vbLf, not
            ' CR LF).
            Assert.StartsWith("alice" & vbLf, New StreamReader(zip.Entries.Single(Function(e) e.Name.EndsWith(".sig")).Open()).ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheSignedEddUnderTheDateFacilityAndSchemaName()
        ' The URL only fills the URL list here; Save is clicked, and the test checks only what is
        ' saved beside the EDD.
        Dim folder As String = FormatWith("http://127.0.0.1:1/edpsubmit.asmx")
        Dim shown() As String = EdgeDomain.Run(AddressOf SignAndSubmit, String.Join("|", folder, User, Password, "btnSave")).Split("|"c)
        ' The proposed name is eight digits, a space, six digits, then ".FAC1.EDGE".
        Assert.Matches("^\d{8} \d{6}\.FAC1\.EDGE$", shown(0))
        Assert.Equal("The EDD was signed and saved.", shown(1))
        AssertSignedEdd(Path.Combine(folder, shown(0) & ".zip"))
    End Sub

    <Fact>
    Public Sub SubmitOverHttpSendsTheSignedEddToTheService()
        Dim received As String = TempFolder("received")
        Using service As New SubmitService(FreePort(), received, User, Password)
            Dim shown As String = EdgeDomain.Run(AddressOf SignAndSubmit, String.Join("|", FormatWith(service.Url), User, Password, "btnSubmit"))
            ' Single requires that exactly one file reached the service.
            Dim file As String = Directory.GetFiles(received).Single()
            Assert.Matches("^\d{8} \d{6}\.FAC1\.EDGE\.zip$", Path.GetFileName(file))
            ' Submit opens no save dialog, so the only message collected is the confirmation,
            ' which names the file as it was received.
            Assert.Equal("The EDD " & Path.GetFileName(file) & " was sent.", shown)
            AssertSignedEdd(file)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedSignInIsReportedAndNothingIsSent()
        Dim received As String = TempFolder("received")
        Using service As New SubmitService(FreePort(), received, User, Password)
            Dim shown As String = EdgeDomain.Run(AddressOf SignAndSubmit, String.Join("|", FormatWith(service.Url), User, "wrong", "btnSubmit"))
            Assert.Equal("The user name and password were not accepted.", shown)
            ' The refused sign-in must leave the receiving folder empty.
            Assert.Empty(Directory.GetFiles(received))
        End Using
    End Sub

    <Fact>
    Public Sub SubmitOverFtpUploadsTheSignedEdd()
        Dim received As String = TempFolder("ftp")
        Dim port As Integer = FreePort()
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -w -d ""{1}""", port, received)) With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            server.BeginErrorReadLine()
            ' Tries to connect up to 50 times, 100 ms apart (about 5 s), until the server accepts.
            ' If it never does, the loop just ends and the submit below fails.
            For i As Integer = 1 To 50
                Try
                    Using c As New TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim shown As String = EdgeDomain.Run(AddressOf SignAndSubmit, String.Join("|", FormatWith("ftp://127.0.0.1:" & port & "/"), User, Password, "btnSubmit"))
            Dim file As String = Directory.GetFiles(received).Single()
            Assert.Matches("^\d{8} \d{6}\.FAC1\.EDGE\.zip$", Path.GetFileName(file))
            Assert.Equal("The EDD " & Path.GetFileName(file) & " was sent.", shown)
            AssertSignedEdd(file)
        Finally
            ' Finally kills the server even when an assertion fails, and waits until it has exited
            ' before the test ends.
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub
End Class
