Imports System.IO
Imports System.Threading
Imports PriviZo.Mobile.iPhone
Imports Xunit

''' <summary>
''' 009's iPhoneInterface as 011 uses it, against the stand-in phone (stubs/mobiledevice): each test
''' makes its own phone folder and points PHONE_ROOT at it.
''' </summary>
Public Class iPhoneTests
    ''' <summary>
    ''' Phone path of the command folder; ChownIsTakenByTheDaemon creates it under the phone root so
    ''' the Chown command has somewhere to go.
    ''' </summary>
    Private Const CmdFolder As String = "/private/var/root/Media/ndDaemon/cmd"

    ''' <summary>
    ''' Writes device.values as key=value lines and points PHONE_ROOT at the new folder; PHONE_ROOT
    ''' is process-wide, so every test sets it before creating an iPhoneInterface.
    ''' </summary>
    Private Shared Function MakePhone() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "phone" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        File.WriteAllText(Path.Combine(root, "device.values"), "SerialNumber=88012TEST" & vbLf & "ProductVersion=3.1.2" & vbLf & "DeviceName=Test phone" & vbLf & "ProductType=iPhone2,1" & vbLf)
        Environment.SetEnvironmentVariable("PHONE_ROOT", root)
        Return root
    End Function

    ''' <summary>
    ''' Assigning ConnectMode is what connects; the tests read IsConnected right after it with no
    ''' other call.
    ''' </summary>
    Private Shared Function Connect() As iPhoneInterface
        Dim phone As New iPhoneInterface()
        phone.ConnectMode = ConnectMode.USB
        Return phone
    End Function

    <Fact>
    Public Sub ConnectReadsTheDeviceValues()
        MakePhone()
        Dim phone As New iPhoneInterface()
        Dim connects As Integer = 0
        Dim remoteIP As String = Nothing
        ' The handler is attached before ConnectMode is set because the event fires during that
        ' assignment, and the test expects exactly one call.
        AddHandler phone.ConnectEvent, Sub(s, e)
                                           connects += 1
                                           remoteIP = e.RemoteIP
                                       End Sub
        phone.ConnectMode = ConnectMode.USB
        Assert.True(phone.IsConnected)
        Assert.Equal(1, connects)
        ' A USB connection reports an empty RemoteIP rather than Nothing.
        Assert.Equal("", remoteIP)
        Assert.Equal("88012TEST", phone.Serial)
        ' ProductVersion 3.1.2 is read as 312, and ProductType iPhone2,1 is expected to give a
        ' 320x480 resolution.
        Assert.Equal(312, phone.VersionNumber)
        Assert.Equal("Test phone", phone.PhoneName)
        Assert.Equal(New Drawing.Size(320, 480), phone.Resolution)
    End Sub

    <Fact>
    Public Sub NotConnectedWhenThePhoneFolderIsMissing()
        ' PHONE_ROOT names a folder that is never created, so there is no phone to connect to.
        Environment.SetEnvironmentVariable("PHONE_ROOT", Path.Combine(Path.GetTempPath(), "nophone" & Guid.NewGuid().ToString("N")))
        Assert.False(Connect().IsConnected)
    End Sub

    <Fact>
    Public Sub UnplugRaisesConnectStateNotifyAndDisconnects()
        Dim root As String = MakePhone()
        Dim phone As iPhoneInterface = Connect()
        Dim unplugged As New ManualResetEvent(False)
        Dim remoteIP As String = Nothing
        AddHandler phone.ConnectStateNotify, Sub(s, e)
                                                 remoteIP = e.RemoteIP
                                                 unplugged.Set()
                                             End Sub
        ' Deleting the phone folder acts as an unplug; the notification may arrive on another
        ' thread, hence the ManualResetEvent and the five-second wait.
        Directory.Delete(root, True)
        Assert.True(unplugged.WaitOne(5000))
        Assert.Equal("", remoteIP)
        Assert.False(phone.IsConnected)
    End Sub

    <Fact>
    Public Sub FilesGoToThePhoneAndBack()
        Dim root As String = MakePhone()
        Dim phone As iPhoneInterface = Connect()
        Dim pcFile As String = Path.GetTempFileName()
        File.WriteAllText(pcFile, "<plist>news</plist>")
        ' Phone paths use forward slashes under the phone root, with a trailing slash on
        ' directories.
        Assert.True(phone.CreateDirectory("/News/Site/Channel/"))
        Assert.True(phone.CopyToPhone(pcFile, "/News/Site/Channel/a.html"))
        Assert.True(phone.Exists("/News/Site/Channel/a.html"))
        ' Listings return bare names of immediate children only; /News/Site/ holds just a folder,
        ' so its file list is empty.
        Assert.Equal({"Site"}, phone.GetDirectories("/News/"))
        Assert.Equal({"a.html"}, phone.GetFiles("/News/Site/Channel/"))
        Assert.Empty(phone.GetFiles("/News/Site/"))
        ' 19 bytes: "<plist>" is 7, "news" is 4 and "</plist>" is 8.
        Assert.Equal(19L, phone.FileSize("/News/Site/Channel/a.html"))
        Assert.Equal("<plist>news</plist>", phone.GetPlist("/News/Site/Channel/a.html"))
        Dim back As String = Path.GetTempFileName()
        Assert.True(phone.DownFromPhone("/News/Site/Channel/a.html", back))
        Assert.Equal("<plist>news</plist>", File.ReadAllText(back))
        ' Downloading a missing file returns False rather than throwing.
        Assert.False(phone.DownFromPhone("/News/missing.html", back))
        Assert.True(phone.DeleteFile("/News/Site/Channel/a.html"))
        Assert.False(phone.Exists("/News/Site/Channel/a.html"))
    End Sub

    <Fact>
    Public Sub DeleteDirectoryRemovesItsContentBetweenItsTwoEvents()
        Dim root As String = MakePhone()
        Dim phone As iPhoneInterface = Connect()
        ' Content is created straight on disk under the root and seen by the interface as
        ' /News/Site/...
        Directory.CreateDirectory(Path.Combine(root, "News/Site/Channel/images"))
        File.WriteAllText(Path.Combine(root, "News/Site/Channel/a.html"), "a")
        Dim events As New List(Of String)
        ' Calling phone.Exists inside the handler records that the directory still exists when
        ' Deleting fires; FileName carries the full phone path.
        AddHandler phone.DirectoryOrFileDeleting, Sub(s, e) events.Add("deleting " & e.FileName & " " & phone.Exists(e.FullPath) & " " & e.IsDir)
        AddHandler phone.DirectoryOrFileDeleted, Sub(s, e) events.Add("deleted " & e.FullPath & " " & e.Success & " " & e.FileName)
        Assert.True(phone.DeleteDirectory("/News/Site", True))
        Assert.False(Directory.Exists(Path.Combine(root, "News/Site")))
        ' The first event is Deleting for /News/Site and the last is its Deleted with Success
        ' True, so the content goes between the two.
        Assert.Equal("deleting /News/Site True True", events.First())
        Assert.Equal("deleted /News/Site True /News/Site", events.Last())
    End Sub

    <Fact>
    Public Sub PhotoAndAppInfosKeepWhatTheyAreGiven()
        Dim photo As New PhotoInfo("/DCIM/a.jpg", 1234, Date.Now, "640x480")
        ' The size is given as a number and read back as its string.
        Assert.Equal("1234", photo.FileSize)
        Assert.Equal("640x480", photo.ImageSize)
        Assert.True(New PhotoParameter("/DCIM", True).Recursion)
        Assert.Equal("0755", New AttributeInfo("/Applications/a.app", "mobile", "0755").Attribute)
    End Sub

    <Fact>
    Public Sub ChownIsTakenByTheDaemon()
        Dim root As String = MakePhone()
        ' Plain concatenation works because CmdFolder starts with "/".
        Directory.CreateDirectory(root & CmdFolder)
        Dim phone As iPhoneInterface = Connect()
        ' Path and owner are passed as one argument separated by a tab.
        Assert.True(phone.Chown("/News/a.html" & vbTab & "mobile"))
        ' The command file is expected to be consumed by the time Chown returns, with daemon.log
        ' holding "chown", a line feed, then the argument.
        Assert.Empty(Directory.GetFiles(root & CmdFolder))
        Assert.Contains("chown" & vbLf & "/News/a.html" & vbTab & "mobile", File.ReadAllText(Path.Combine(root, "daemon.log")))
    End Sub

    <Fact>
    Public Sub iTunesErrorFormClosesWithCancel()
        Using form As New iTunesErrorForm("0xE8000065")
            ' Clicking the cancel button from Shown closes the modal dialog without user input, so
            ' ShowDialog returns Cancel.
            AddHandler form.Shown, Sub(s, e) form.CancelButton.PerformClick()
            Assert.Equal(DialogResult.Cancel, form.ShowDialog())
        End Using
    End Sub
End Class
