Imports System.IO
Imports System.Net
Imports System.Threading
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip
Imports Microsoft.Win32
Imports PkgInstaller
Imports Xunit

''' <summary>
''' PkgInstaller: each branch of Main through the program's own forms and methods.
''' </summary>
Public Class PkgInstallerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a new GUID in "N" form (32 hex digits, no
    ''' hyphens), so tests share no files.
    ''' </summary>
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "PkgInstallerTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied to an array first, because disposing a form removes it from that
        ' collection while the loop runs.
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            frm.Dispose()
        Next
        ' g_OutputPath is the shared folder set by the program's forms. Removing it and resetting
        ' it to Nothing makes the next test start without a folder left from this one.
        If PublicModule.g_OutputPath IsNot Nothing AndAlso Directory.Exists(PublicModule.g_OutputPath) Then Directory.Delete(PublicModule.g_OutputPath, True)
        PublicModule.g_OutputPath = Nothing
        Directory.Delete(m_dir, True)
    End Sub

    ''' <summary>
    ''' Runs the message loop on the test thread, so form timers and events fire, until done() is
    ''' True. It gives up silently after the given seconds, and the caller's assertions then report
    ''' the failure.
    ''' </summary>
    Private Shared Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function OpenInstallForm() As InstallForm
        ' Returns Nothing when no InstallForm is visible yet.
        Return Application.OpenForms.OfType(Of InstallForm)().FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>
    ''' A .pxl: a zip with its manifest plist at the root; an .ipa: the same manifest as a binary plist in Payload/Demo.app/Info.plist.
    ''' </summary>
    Private Function MakePxl(ByVal name As String, Optional ByVal binaryIpa As Boolean = False) As String
        Dim file As String = Path.Combine(m_dir, name)
        Dim plist() As Byte = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?><plist version=""1.0""><dict>" &
            "<key>CFBundleName</key><string>Demo Notes</string><key>CFBundleVersion</key><string>1.2.3</string>" &
            "<key>CFBundleIdentifier</key><string>com.example.demonotes</string></dict></plist>")
        Dim plistEntry As String = "Manifest.plist"
        If binaryIpa Then
            ' The XML plist is parsed and written again in binary form, so the .ipa carries the
            ' same manifest values in the other format.
            plist = BinaryPropertyListWriter.WriteToArray(PropertyListParser.Parse(plist))
            plistEntry = "Payload/Demo.app/Info.plist"
        End If
        Using zip As New ZipOutputStream(IO.File.Create(file))
            ' Each package holds its manifest plus one other file, app/main, so the manifest is
            ' not the archive's only entry.
            For Each entry As KeyValuePair(Of String, Byte()) In {New KeyValuePair(Of String, Byte())(plistEntry, plist), New KeyValuePair(Of String, Byte())("app/main", Text.Encoding.UTF8.GetBytes("binary"))}
                zip.PutNextEntry(New ZipEntry(entry.Key))
                zip.Write(entry.Value, 0, entry.Value.Length)
            Next
        End Using
        Return file
    End Function

    ''' <summary>
    ''' A .deb: an ar archive of debian-binary and control.tar.gz with its control file; or one that dpkg-deb builds, with control.tar.xz.
    ''' </summary>
    Private Function MakeDeb(ByVal name As String, Optional ByVal byDpkg As Boolean = False) As String
        Dim control() As Byte = Text.Encoding.UTF8.GetBytes("Package: com.example.tweak" & vbLf & "Name: Demo Tweak" & vbLf & "Version: 0.9-1" & vbLf &
            "Architecture: all" & vbLf & "Description: Tweaks the demo." & vbLf & " More text." & vbLf)
        Dim file As String = Path.Combine(m_dir, name)
        If byDpkg Then
            Dim folder As String = Path.Combine(m_dir, "pkg")
            Directory.CreateDirectory(Path.Combine(folder, "DEBIAN"))
            IO.File.WriteAllBytes(Path.Combine(folder, "DEBIAN", "control"), control)
            ' dpkg-deb must be on PATH. "-Zxz" gives the xz-compressed control archive, and "-b"
            ' builds the folder into the file. The process is started directly, without the shell,
            ' and awaited.
            Using run As Process = Process.Start(New ProcessStartInfo("dpkg-deb", "-Zxz -b """ & folder & """ """ & file & """") With {.UseShellExecute = False})
                run.WaitForExit()
            End Using
            Return file
        End If
        Dim tarGz As New MemoryStream()
        Using gz As New GZipOutputStream(tarGz), tar As New TarOutputStream(gz, Text.Encoding.UTF8)
            Dim entry As TarEntry = TarEntry.CreateTarEntry("./control")
            ' The size must be set before PutNextEntry, because the tar header written there
            ' records it.
            entry.Size = control.Length
            tar.PutNextEntry(entry)
            tar.Write(control, 0, control.Length)
            tar.CloseEntry()
        End Using
        ' Disposing the tar and gzip streams finishes the gzip data. MemoryStream.ToArray still
        ' returns the bytes after the stream is closed.
        Using deb As Stream = IO.File.Create(file)
            Dim write As Action(Of String, Byte()) =
                Sub(member, data)
                    ' The ar member header is 16 name, 12 date, 6 owner, 6 group, 8 mode, 10 size
                    ' and 2 terminator characters: 60 bytes in all. An odd-length member is padded
                    ' with one newline byte to keep the next header on an even offset. "2.0" plus
                    ' a line feed is 4 bytes and gets no pad.
                    Dim header() As Byte = Text.Encoding.ASCII.GetBytes(member.PadRight(16) & "0".PadRight(12) & "0".PadRight(6) & "0".PadRight(6) & "100644".PadRight(8) & data.Length.ToString().PadRight(10) & "`" & vbLf)
                    deb.Write(header, 0, 60)
                    deb.Write(data, 0, data.Length)
                    If data.Length Mod 2 = 1 Then deb.WriteByte(10)
                End Sub
            ' "!<arch>" and a line feed make the 8-byte ar global header. The members follow in
            ' order: debian-binary, then control.tar.gz, with no data archive.
            deb.Write(Text.Encoding.ASCII.GetBytes("!<arch>" & vbLf), 0, 8)
            write("debian-binary", Text.Encoding.ASCII.GetBytes("2.0" & vbLf))
            write("control.tar.gz", tarGz.ToArray())
        End Using
        Return file
    End Function

    <Fact>
    Public Sub RegisterThenClear_LeavesRegistryAsBefore()
        Dim before() As String = Registry.ClassesRoot.GetSubKeyNames()
        Dim exe As String = GetType(InstallForm).Assembly.Location
        For Each arg As String In {"/register", "/clear"}
            ' Each switch runs the program in its own process under mono. It must exit with code 0
            ' within 60 seconds.
            Using run As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & arg) With {.UseShellExecute = False})
                Assert.True(run.WaitForExit(60000))
                Assert.Equal(0, run.ExitCode)
            End Using
            If arg = "/register" Then
                Assert.Equal("PkgInstaller.pxl", Registry.ClassesRoot.OpenSubKey(".pxl").GetValue(""))
                Assert.Contains(exe, CStr(Registry.ClassesRoot.OpenSubKey("PkgInstaller.pxl\shell\open\command").GetValue("")))
                ' An empty "URL Protocol" value marks the key as a URL protocol, and its open
                ' command passes the link as "%1".
                Assert.Equal("", Registry.ClassesRoot.OpenSubKey("Zenranor").GetValue("URL Protocol"))
                Assert.Contains("""%1""", CStr(Registry.ClassesRoot.OpenSubKey("Zenranor\shell\open\command").GetValue("")))
            End If
        Next
        ' The key names are sorted on both sides, so only the set of top-level keys is compared,
        ' not their order.
        Assert.Equal(before.OrderBy(Function(k) k), Registry.ClassesRoot.GetSubKeyNames().OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub PackageInfo_IsReadFromManifest()
        ' A package file (Main's last branch): InstallForm reads the .pxl's manifest.
        Dim frmInstall As New InstallForm(MakePxl("demo.pxl"))
        ' Showing the form is what reads the package. Information and the output folder are
        ' checked only after Show.
        frmInstall.Show()
        Assert.Contains("Name: Demo Notes", frmInstall.lbl_Info.Text)
        Assert.Contains("Version: 1.2.3", frmInstall.lbl_Info.Text)
        Assert.Contains("Identifier: com.example.demonotes", frmInstall.lbl_Info.Text)
        Assert.True(Directory.Exists(PublicModule.g_OutputPath))
        frmInstall.Close()
        ' /view: PkgInfoForm reads a .deb's control file, and Install hands it to InstallForm.
        Dim deb As String = MakeDeb("tweak.deb")
        Dim frmView As New PkgInfoForm(1, deb)
        frmView.Show()
        Assert.False(frmView.btnDownLoadPath.Visible)
        Assert.Contains("Name: Demo Tweak", frmView.lbl_Info.Text)
        Assert.Contains("Identifier: com.example.tweak", frmView.lbl_Info.Text)
        Assert.Contains("Description: Tweaks the demo.", frmView.lbl_Info.Text)
        ' The Install button opens an InstallForm for the same file. OpenInstallForm finds it
        ' among the open forms.
        frmView.btn_Install.PerformClick()
        Assert.Contains("Version: 0.9-1", OpenInstallForm().lbl_Info.Text)
        ' A file that is no package: its name stands for the information.
        Dim other As String = Path.Combine(m_dir, "plain.pxl")
        IO.File.WriteAllText(other, "not a zip")
        ' A file that cannot be opened as an archive yields its name without the extension and an
        ' empty version, one field per CRLF-ended line.
        Assert.StartsWith("Name: plain" & vbCrLf & "Version: " & vbCrLf, PackageReader.ReadSoftInfo(other).ToString())
    End Sub

    <Fact>
    Public Sub BinaryPlistIpa_IsReadByView()
        Dim frmView As New PkgInfoForm(1, MakePxl("notes.ipa", True))
        frmView.Show()
        Assert.Contains("Name: Demo Notes", frmView.lbl_Info.Text)
        Assert.Contains("Version: 1.2.3", frmView.lbl_Info.Text)
        Assert.Contains("Identifier: com.example.demonotes", frmView.lbl_Info.Text)
    End Sub

    <Fact>
    Public Sub DpkgDebWithXzControl_IsReadByInstallForm()
        ' This .deb's control archive is xz-compressed rather than gzip.
        Dim frmInstall As New InstallForm(MakeDeb("tweak.deb", True))
        frmInstall.Show()
        Assert.Contains("Name: Demo Tweak", frmInstall.lbl_Info.Text)
        Assert.Contains("Version: 0.9-1", frmInstall.lbl_Info.Text)
        Assert.Contains("Identifier: com.example.tweak", frmInstall.lbl_Info.Text)
    End Sub

    ''' <summary>
    ''' A stand-in phone folder (stubs/mobiledevice): PHONE_ROOT names it, device.values gives its values.
    ''' </summary>
    Private Function UsePhone(ByVal make As Boolean) As String
        Dim root As String = Path.Combine(m_dir, "phone")
        ' With make False, only PHONE_ROOT is set, and it names a folder that does not exist.
        If make Then
            Directory.CreateDirectory(root)
            IO.File.WriteAllText(Path.Combine(root, "device.values"), "SerialNumber=PKG1" & vbLf & "ProductVersion=3.1.2" & vbLf & "DeviceName=Test phone" & vbLf)
        End If
        Environment.SetEnvironmentVariable("PHONE_ROOT", root)
        Return root
    End Function

    Private Shared Function Install(ByVal pkgFile As String, Optional ByVal daemonWrites As String = Nothing) As InstallForm
        Dim frmInstall As New InstallForm(pkgFile)
        frmInstall.Show()
        ' Yes starts the install. The marker file, when asked for, is written right after, while
        ' the install is still waiting.
        frmInstall.btnYes.PerformClick()
        If daemonWrites IsNot Nothing Then IO.File.WriteAllText(daemonWrites, "")
        ' Timer1 stopping marks the end of the install.
        Pump(Function() Not frmInstall.Timer1.Enabled)
        Return frmInstall
    End Function

    <Fact>
    Public Sub Install_PutsPackageAndPickupOnPhone_ReportsTakenAndFailed()
        Dim root As String = UsePhone(True)
        Dim log As String = Path.Combine(root, "daemon.log")
        ' A .pxl goes to ndapp.pxl; the daemon takes the pickup that names it.
        Assert.Equal("Installed.", Install(MakePxl("demo.pxl")).lbl_Status.Text)
        ' The package reaches the phone byte for byte, under the fixed name ndapp.pxl.
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(m_dir, "demo.pxl")), IO.File.ReadAllBytes(root & "/private/var/root/Media/PXL/Dropoff/ndapp.pxl"))
        Assert.Contains("/private/var/root/Media/PXL/Dropoff/PxlPickup", IO.File.ReadAllText(log))
        Assert.Contains("/private/var/root/Media/PXL/Dropoff/ndapp.pxl", IO.File.ReadAllText(log))
        ' A .deb goes to ndapp.deb; a failure marker left from before is not this install's.
        Dim failed As String = root & "/private/var/root/Media/ndDaemon/deb/debpickup.f"
        Directory.CreateDirectory(Path.GetDirectoryName(failed))
        ' This marker exists before the install starts, yet the result below is still
        ' "Installed.", so a marker from an earlier run does not count as this install's failure.
        IO.File.WriteAllText(failed, "")
        Dim deb As String = MakeDeb("tweak.deb")
        Assert.Equal("Installed.", Install(deb).lbl_Status.Text)
        Assert.True(IO.File.Exists(root & "/private/var/root/Media/ndDaemon/deb/ndapp.deb"))
        Assert.Contains("/private/var/root/Media/ndDaemon/deb/debpickup", IO.File.ReadAllText(log))
        ' The daemon writes the failure marker.
        Assert.Equal("The phone could not install the package.", Install(deb, failed).lbl_Status.Text)
    End Sub

    <Fact>
    Public Sub Install_WithoutPhone_InstallsNothing()
        Dim root As String = UsePhone(False)
        Dim frmInstall As InstallForm = Install(MakePxl("demo.pxl"))
        Assert.StartsWith("No phone is connected", frmInstall.lbl_Status.Text)
        ' Yes is enabled again so the install can be retried.
        Assert.True(frmInstall.btnYes.Enabled)
        ' The phone folder was never created, so nothing was written for the phone.
        Assert.False(Directory.Exists(root))
    End Sub

    <Fact>
    Public Sub DownloadLink_IsDownloadedAndHandedToInstall_BadLinkReported()
        Dim pxl() As Byte = IO.File.ReadAllBytes(MakePxl("served.pxl"))
        Dim port As Integer
        ' Binding to port 0 lets the system pick a free port, which is read and released for
        ' HttpListener. Another process could take it in between.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Using server As New HttpListener()
            server.Prefixes.Add("http://127.0.0.1:" & port & "/")
            server.Start()
            Dim serving As New Thread(
                Sub()
                    Try
                        ' Serves the package at one path and answers 404 to any other request.
                        ' After server.Stop, GetContext throws, and the empty Catch ends the
                        ' thread.
                        While True
                            Dim ctx As HttpListenerContext = server.GetContext()
                            If ctx.Request.Url.AbsolutePath = "/soft/served.pxl" Then
                                ctx.Response.ContentLength64 = pxl.Length
                                ctx.Response.OutputStream.Write(pxl, 0, pxl.Length)
                            Else
                                ctx.Response.StatusCode = 404
                            End If
                            ctx.Response.Close()
                        End While
                    Catch ex As Exception
                    End Try
                End Sub)
            ' A background thread does not keep the test process alive if the loop never exits.
            serving.IsBackground = True
            serving.Start()

            ' The custom-scheme link carries the host, port and path to download. The label shows
            ' the file name without its extension.
            Dim frmDown As New DownLoadForm("Zenranor://127.0.0.1:" & port & "/soft/served.pxl")
            frmDown.Show()
            Assert.Equal("served", frmDown.lblSoftInfo.Text)
            ' The downloaded package is handed to a new InstallForm. Pumping lets the download
            ' finish and that form open.
            Pump(Function() OpenInstallForm() IsNot Nothing)
            Assert.Contains("Name: Demo Notes", OpenInstallForm().lbl_Info.Text)
            Assert.Equal(pxl, IO.File.ReadAllBytes(Path.Combine(PublicModule.g_OutputPath, "served.pxl")))

            Dim frmBad As New DownLoadForm("Zenranor://127.0.0.1:" & port & "/soft/missing.pxl")
            frmBad.Show()
            ' A 404 reply is reported in lbl_Info.
            Pump(Function() frmBad.lbl_Info.Text.StartsWith("The package cannot be downloaded"))
            Assert.StartsWith("The package cannot be downloaded", frmBad.lbl_Info.Text)
            ' The failed download leaves no file in the output folder.
            Assert.False(IO.File.Exists(Path.Combine(PublicModule.g_OutputPath, "missing.pxl")))
            server.Stop()
        End Using
    End Sub
End Class
