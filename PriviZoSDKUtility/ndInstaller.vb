' Defines the pieces an installer uses to report progress: a callback delegate, the event
' arguments it receives, and a holder that pairs a callback with a progress window. ndInstaller
' keeps string fields named for pickup, setup, zip, ipa and deb packages, along with a 7-Zip state
' and some flags. Only the reboot text is exposed, and it is read-only. A caller builds an
' InstallEventArgs with its text and step counts and passes it to an InstallPxlCallBack.
Imports System
Imports PriviZo.Utility
Imports System.Runtime.InteropServices
Imports iPhone_Utility = iPhone.Utility
Imports PriviZo.SDK.Utility.ndTools
Imports PriviZo.SDK.Utility.Windows
Imports PriviZo.SDK.Utility.iOS
Imports PriviZo.SDK.Utility.Installer


Public Class ndInstaller
    Private m_PXL_PxlPickup As String
    Private m_PXL_AppPxl As String
    Private m_PXL_AppMenu As String
    Private m_ndInstallerPath As String
    Private m_ndInstallerPickup As String
    Private m_ndInstallerSetup As String
    Private m_ndInstallerZip As String
    Private m_ndInstallerMessage As String
    Private m_ndIpaPath As String
    Private m_ndIpa_AppIpa As String
    Private m_ndIpa_Install As String
    Private m_ndIpa_InstallFail As String
    Private m_ndDebPath As String
    Private m_ndDeb_AppDeb As String
    Private m_ndDeb_Install As String
    Private m_ndDeb_InstallFail As String
    Private m_ndDeb_Reboot As String
    Private m_7zipstate As Integer
    Private m_pxlfile As String
    Private m_is7zip As Boolean
    Private ipaPackSoftNameInstalling As String
    Private m_frmWaitFromOut As Boolean
    Private InstallCallBack As ndInstaller.InstallCallBackClass

    ''' <summary>
    ''' Returns the stored field as it is, with no fallback text, so it is Nothing until the field
    ''' is assigned.
    ''' </summary>
    Public ReadOnly Property NdDeb_Reboot() As String
        Get
            Return m_ndDeb_Reboot
        End Get
    End Property

    ''' <summary>
    ''' Bundles the caller's progress callback with the StartValue to EndValue window and maxValue.
    ''' All are fixed by the constructor, since nothing else writes them.
    ''' </summary>
    Friend Class InstallCallBackClass
        Private callBack As InstallPxlCallBack
        Private StartValue As Integer
        Private EndValue As Integer
        Private m_maxValue As Integer
        ''' <summary>
        ''' The constructor replaces this String.Empty default with strInfo, so passing Nothing
        ''' leaves the field Nothing.
        ''' </summary>
        Private m_strinfo As String = String.Empty

        Public Sub New(ByVal m_callback As InstallPxlCallBack, ByVal mStartValue As Integer, ByVal mEndValue As Integer, ByVal maxValue As Integer, ByVal strInfo As String)
            callBack = m_callback
            StartValue = mStartValue
            EndValue = mEndValue
            m_maxValue = maxValue
            m_strinfo = strInfo
        End Sub
    End Class

    ''' <summary>
    ''' The backing type is Integer, so 0, 1 and 2 convert directly to and from Integer.
    ''' </summary>
    Public Enum enmAppType As Integer
        PandaReader = 0
        PandaFirewall = 1
        TQKey = 2
    End Enum
End Class

''' <summary>
''' The installer's progress callback: e carries the text and the step out of the total.
''' </summary>
Public Delegate Sub InstallPxlCallBack(ByVal sender As Object, ByVal e As InstallEventArgs)

Public Class InstallEventArgs
    Public ReadOnly Property ShowText() As String
        Get
            Return m_ShowText
        End Get
    End Property
    ''' <summary>
    ''' The constructor always overwrites this empty default, so ShowText returns Nothing if text
    ''' was passed as Nothing.
    ''' </summary>
    Private m_ShowText As String = ""
    Public Property IsInstallCompleted() As Boolean
        Get
            Return m_IsInstallCompleted
        End Get
        Set(ByVal value As Boolean)
            m_IsInstallCompleted = value
        End Set
    End Property
    Private m_IsInstallCompleted As Boolean = False

    Private m_totalSteps As Integer = 100
    ''' <summary>
    ''' There is no getter, so callers can set the total but cannot read it back.
    ''' </summary>
    Public WriteOnly Property TotalSteps() As Integer
        Set(ByVal value As Integer)
            m_totalSteps = value
        End Set
    End Property

    Private m_currentStep As Integer = 0
    Public WriteOnly Property CurrentStep() As Integer
        Set(ByVal value As Integer)
            m_currentStep = value
        End Set
    End Property


    ''' <summary>
    ''' The optional defaults match the field initialisers, so New InstallEventArgs("Copying")
    ''' starts at step 0 of 100. IsInstallCompleted stays False until it is set.
    ''' </summary>
    Public Sub New(ByVal text As String, Optional ByVal total As Integer = 100, Optional ByVal current As Integer = 0)
        m_ShowText = text
        m_totalSteps = total
        m_currentStep = current
    End Sub
End Class
