Imports Microsoft.Win32
Imports PriviZo.Mobile.iPhone

Public Class InstallForm
    ''' <summary>
    ''' Pickup and package paths used when GetSoftType reports neither deb nor ipa.
    ''' </summary>
    Private m_PXL_PxlPickup As String = "/private/var/root/Media/PXL/Dropoff/PxlPickup"
    Private m_PXL_AppPxl As String = "/private/var/root/Media/PXL/Dropoff/ndapp.pxl"
    Private m_ndInstallerPickup As String = "/private/var/root/Media/ndDaemon/installer/dropoff.plist"
    Private m_ndInstallerMessage As String = "/private/var/root/Media/ndDaemon/installer/message"
    Private m_AppPath As String = Application.ExecutablePath
    Private Const SHCNE_ASSOCCHANGED As Integer = &H8000000
    Private Const SHCNF_FLUSHNOWAIT As Integer = &H2000
    Private m_CancelInstall As Boolean = False
    ''' <summary>
    ''' Pickup for ipa installs; its directory also receives the package under the local file's own
    ''' name.
    ''' </summary>
    Private m_ndIpa_Install As String = "/private/var/root/Media/ndDaemon/ipa/ipa_install"
    Private m_ndDebPath As String = "/private/var/root/Media/ndDaemon/deb/"
    ''' <summary>
    ''' Deb drop-off: the package, its pickup, and two phone markers that report a failed install or
    ''' a needed restart.
    ''' </summary>
    Private m_ndDeb_AppDeb As String = "/private/var/root/Media/ndDaemon/deb/ndapp.deb"
    Private m_ndDeb_Install As String = "/private/var/root/Media/ndDaemon/deb/debpickup"
    Private m_ndDeb_InstallFail As String = "/private/var/root/Media/ndDaemon/deb/debpickup.f"
    Private m_ndDeb_Reboot As String = "/private/var/root/Media/ndDaemon/deb/reboot"
    Private m_PXL_AppMenu As String = "/private/var/root/Media/PXL/Dropoff/zip7"
    Private m_ndsoftinfo As New ndSoftInfo
    Private m_7zipstate As Integer = 1
    Private m_pxlfile As String = String.Empty
    ''' <summary>
    ''' Phone path of the pickup chosen by btnYes_Click; Timer1 waits for it to vanish, and compares
    ''' it with m_ndDeb_Install to tell a deb install.
    ''' </summary>
    Private m_plistFile As String = String.Empty
    Private m_lastuploadsize As Long
    ''' <summary>
    ''' Install start as an OLE Automation date, a Double counting days, so Timer1 multiplies the
    ''' difference by 86400 to get seconds.
    ''' </summary>
    Private m_lastinstalltime As Double
    Private m_lastinstallprocess As Integer
    Private m_debManager As DebManager
    Private debLoadFinish As Boolean = False

    Private Declare Sub SHChangeNotify Lib "shell32.dll" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Integer)

    Public Sub New()
        ' Clears the shared connection so btnYes_Click opens a fresh one; Main builds an
        ' InstallForm on every start, so this also runs before PkgInfoForm or DownLoadForm.
        ndMobile = Nothing
        InitializeComponent()
        AddHandler Me.Load, AddressOf MainForm_Load
    End Sub

    ''' <summary>
    ''' For a package handed on by PkgInfoForm or DownLoadForm instead of the command line.
    ''' </summary>
    Public Sub New(ByVal pxlfile As String)
        ' Runs the reset and designer setup first; m_pxlfile is set afterwards but before Load, so
        ' Load leaves the command line alone.
        Me.New()
        m_pxlfile = pxlfile
    End Sub

    ''' <summary>
    ''' Shows the install of the package in place of the form that hands it on; that form closes with it.
    ''' </summary>
    Friend Shared Sub HandOn(ByVal from As Form, ByVal pxlfile As String)
        ' The handing form is hidden, not closed: if it is the form given to Application.Run,
        ' closing it would end the message loop and this new form with it.
        Dim frmInstall As New InstallForm(pxlfile)
        ' Closing the install form closes the hidden form too; PkgInfoForm exits the application
        ' when it closes.
        AddHandler frmInstall.FormClosed, Sub() from.Close()
        from.Hide()
        frmInstall.Show()
    End Sub

    Private Const PXL_PROGID As String = "PkgInstaller.pxl"
    Private Const LINK_PROTOCOL As String = "Zenranor"
    ''' <summary>
    ''' How long Timer1 follows the phone's daemon before it gives up, in seconds.
    ''' </summary>
    Private Const INSTALL_WAIT As Integer = 240

    ''' <summary>
    ''' Registers package files (.pxl) and Zenranor:// links to open with this program.
    ''' </summary>
    Public Sub RegisterPxlFile(ByVal showMessage As Boolean)
        ' Quotes the executable path and %1 so paths with spaces survive; Windows puts the opened
        ' file path or the whole link in place of %1, which becomes the first command-line
        ' argument.
        Dim command As String = """" & m_AppPath & """ ""%1"""
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(".pxl")
            key.SetValue("", PXL_PROGID)
        End Using
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(PXL_PROGID), icon As RegistryKey = key.CreateSubKey("DefaultIcon"), open As RegistryKey = key.CreateSubKey("shell\open\command")
            key.SetValue("", "Package file")
            icon.SetValue("", m_AppPath & ",0")
            open.SetValue("", command)
        End Using
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(LINK_PROTOCOL), open As RegistryKey = key.CreateSubKey("shell\open\command")
            key.SetValue("", "URL:" & LINK_PROTOCOL & " Protocol")
            key.SetValue("URL Protocol", "")
            open.SetValue("", command)
        End Using
        SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_FLUSHNOWAIT, 0, 0)
        If showMessage Then
            MsgBox("Package files (.pxl) and " & LINK_PROTOCOL & ":// links now open with the package installer.", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Removes what RegisterPxlFile wrote.
    ''' </summary>
    Public Sub ClearRegisterPxlFile()
        ' Passing False makes a missing key no error, so clearing works before any registration or
        ' twice in a row.
        Registry.ClassesRoot.DeleteSubKeyTree(".pxl", False)
        Registry.ClassesRoot.DeleteSubKeyTree(PXL_PROGID, False)
        Registry.ClassesRoot.DeleteSubKeyTree(LINK_PROTOCOL, False)
        SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_FLUSHNOWAIT, 0, 0)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' A path from the constructor wins; otherwise the first argument, which Main passes here
        ' when it is not a switch or a link.
        If m_pxlfile = String.Empty AndAlso My.Application.CommandLineArgs.Count > 0 Then
            m_pxlfile = My.Application.CommandLineArgs(0)
        End If
        ' File.Exists is False for an empty path, so a missing path also lands here and leaves Yes
        ' disabled.
        If Not IO.File.Exists(m_pxlfile) Then
            lbl_Status.Text = "Package not found: " & m_pxlfile
            btnYes.Enabled = False
            Return
        End If
        m_ndsoftinfo = ReadSoftInfo(m_pxlfile)
        lbl_Info.Text = m_ndsoftinfo.ToString()
        lbl_Status.Text = "Install this package on the phone?"
    End Sub

    ''' <summary>
    ''' Puts the package into the phone's installer drop-off for its type and writes the pickup
    ''' that the phone's daemon takes; Timer1 then follows the daemon.
    ''' </summary>
    Private Sub btnYes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYes.Click
        ' Yes stays disabled so a second click cannot start another install; each early return
        ' below enables it again for a retry.
        btnYes.Enabled = False
        lbl_Status.Text = "Connecting to the phone..."
        Application.DoEvents()
        If ndMobile Is Nothing Then
            ' One connection a form: it follows the phone being plugged in until Yes is pressed again.
            ndMobile = New iPhoneInterface()
            ndMobile.ConnectMode = ConnectMode.USB
        End If
        If Not ndMobile.IsConnected Then
            lbl_Status.Text = "No phone is connected: connect the phone and press Yes again."
            btnYes.Enabled = True
            Return
        End If
        Dim appFile As String
        Select Case GetSoftType(m_pxlfile)
            Case enmSoftType.deb
                appFile = m_ndDeb_AppDeb
                m_plistFile = m_ndDeb_Install
                ' Markers left by an earlier deb install are removed first, or the first tick
                ' would report that earlier outcome.
                For Each marker As String In New String() {m_ndDeb_InstallFail, m_ndDeb_Reboot}
                    If ndMobile.Exists(marker) Then ndMobile.DeleteFile(marker)
                Next
            Case enmSoftType.ipa
                ' Keeps the ipa directory with its trailing slash and adds the local file name:
                ' C:\pkgs\Game.ipa becomes /private/var/root/Media/ndDaemon/ipa/Game.ipa.
                appFile = m_ndIpa_Install.Substring(0, m_ndIpa_Install.LastIndexOf("/"c) + 1) & IO.Path.GetFileName(m_pxlfile)
                m_plistFile = m_ndIpa_Install
            Case Else
                appFile = m_PXL_AppPxl
                m_plistFile = m_PXL_PxlPickup
        End Select
        ' Directory part without the trailing slash: m_PXL_AppPxl gives
        ' /private/var/root/Media/PXL/Dropoff.
        Dim dropoff As String = appFile.Substring(0, appFile.LastIndexOf("/"c))
        If Not ndMobile.Exists(dropoff) Then ndMobile.CreateDirectory(dropoff)
        lbl_Status.Text = "Copying the package to the phone..."
        Application.DoEvents()
        Dim pickup As String = IO.Path.Combine(GetOutputPath(), "pickup")
        IO.File.WriteAllText(pickup, appFile)
        ' The package goes first and the pickup second, so the pickup never appears before its
        ' package; OrElse skips the pickup if the package copy fails.
        If Not ndMobile.CopyToPhone(m_pxlfile, appFile) OrElse Not ndMobile.CopyToPhone(pickup, m_plistFile) Then
            lbl_Status.Text = "The package could not be copied to the phone."
            btnYes.Enabled = True
            Return
        End If
        lbl_Status.Text = "Installing on the phone..."
        pic_AtiveSync.Visible = True
        btnNo.Visible = False
        btnCancel.Visible = True
        m_lastinstalltime = Now.ToOADate()
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Follows the phone's daemon: the failure or reboot marker, the pickup taken, or time out.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Dim isDeb As Boolean = (m_plistFile = m_ndDeb_Install)
        ' The deb markers are checked before the pickup's absence, so a failure or restart marker
        ' seen in the tick the pickup vanishes is reported as such, not as a plain install.
        If isDeb AndAlso ndMobile.Exists(m_ndDeb_InstallFail) Then
            EndInstall("The phone could not install the package.")
        ElseIf isDeb AndAlso ndMobile.Exists(m_ndDeb_Reboot) Then
            EndInstall("Installed: the phone must restart to finish.")
            ' EndInstall has already stopped Timer1, so no tick runs while this modal box pumps
            ' messages.
            If MsgBox("The phone must restart to finish the install. Restart it now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                ndMobile.Restart()
            End If
        ElseIf Not ndMobile.Exists(m_plistFile) Then
            EndInstall("Installed.")
        ElseIf (Now.ToOADate() - m_lastinstalltime) * 86400 > INSTALL_WAIT Then
            EndInstall("The phone did not take the package in time.")
        End If
    End Sub

    Private Sub EndInstall(ByVal status As String)
        Timer1.Stop()
        pic_AtiveSync.Visible = False
        lbl_Status.Text = status
        btnCancel.Text = "Close"
    End Sub

    ''' <summary>
    ''' Closes at any stage; closing only stops Timer1 and removes nothing already copied to the
    ''' phone.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub InstallForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stops polling so no tick touches the shared ndMobile after the form is gone.
        Timer1.Stop()
    End Sub
End Class
