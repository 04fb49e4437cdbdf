''' <summary>
''' Main creates one instance on every run, also for /register and /clear, but shows it only when no
''' other argument branch matches.
''' </summary>
Public Class InstallForm
    Private m_PXL_PxlPickup As String = "/private/var/root/Media/PXL/Dropoff/PxlPickup"
    Private m_PXL_AppPxl As String = "/private/var/root/Media/PXL/Dropoff/ndapp.pxl"
    Private m_ndInstallerPickup As String = "/private/var/root/Media/ndDaemon/installer/dropoff.plist"
    Private m_ndInstallerMessage As String = "/private/var/root/Media/ndDaemon/installer/message"
    Private m_AppPath As String = Application.ExecutablePath
    ''' <summary>
    ''' SHCNE_ASSOCCHANGED tells the Windows shell that file associations changed; SHCNF_FLUSHNOWAIT
    ''' returns without waiting for listeners.
    ''' </summary>
    Private Const SHCNE_ASSOCCHANGED As Integer = &H8000000
    Private Const SHCNF_FLUSHNOWAIT As Integer = &H2000
    Private m_CancelInstall As Boolean = False
    Private m_ndIpa_Install As String = "/private/var/root/Media/ndDaemon/ipa/ipa_install"
    Private m_ndDebPath As String = "/private/var/root/Media/ndDaemon/deb/"
    Private m_ndDeb_AppDeb As String = "/private/var/root/Media/ndDaemon/deb/ndapp.deb"
    Private m_ndDeb_Install As String = "/private/var/root/Media/ndDaemon/deb/debpickup"
    Private m_ndDeb_InstallFail As String = "/private/var/root/Media/ndDaemon/deb/debpickup.f"
    Private m_ndDeb_Reboot As String = "/private/var/root/Media/ndDaemon/deb/reboot"
    Private m_PXL_AppMenu As String = "/private/var/root/Media/PXL/Dropoff/zip7"
    Private m_ndsoftinfo As New ndSoftInfo
    Private m_7zipstate As Integer = 1
    Private m_pxlfile As String = String.Empty
    Private m_plistFile As String = String.Empty
    Private m_lastuploadsize As Long
    Private m_lastinstalltime As Double
    Private m_lastinstallprocess As Integer
    Private m_debManager As DebManager
    Private debLoadFinish As Boolean = False

    Private Declare Sub SHChangeNotify Lib "shell32.dll" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Integer)

    Public Sub New()
        ' ndMobile is reset before InitializeComponent, so nothing during form setup sees a value
        ' left from earlier.
        ndMobile = Nothing
        InitializeComponent()
        ' MainForm_Load is attached here in code rather than through a Handles clause.
        AddHandler Me.Load, AddressOf MainForm_Load
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub InstallForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub
End Class
