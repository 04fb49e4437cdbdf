''' <summary>
''' Maps kinds of device data, such as contacts, call history, wifi settings, voice memos and helper
''' folders, to absolute paths in the device's file system, so callers ask by role instead of
''' spelling out a path. The constructor keeps the interface it is given and sets a tablet flag from
''' that interface's DeviceType. Properties with a Get block return fixed literals. Some folder
''' literals end in a slash and others do not, so callers that join names must check which form they
''' got. The four Shared daemon properties repeat the instance daemon paths for callers that have no
''' instance.
''' </summary>
Public Class iPhoneCommonPath

    ''' <summary>
    ''' A Nothing interface is accepted: the null check skips the device type test, and isiPad keeps
    ''' its False default.
    ''' </summary>
    Sub New(iphone As iPhoneInterface)
        m_iPhone = iphone
        If m_iPhone IsNot Nothing Then
            ' With the default Option Compare Binary this is an exact, case-sensitive match, so
            ' any other identifier string leaves the flag False.
            If m_iPhone.DeviceType = "iPad1,1" Then
                isiPad = True
            End If
        End If
    End Sub

    Private m_iPhone As iPhoneInterface
    ''' <summary>
    ''' Starts False and is assigned only in the constructor.
    ''' </summary>
    Private isiPad As Boolean = False
#Region "   資料庫文件(Resource Databases)"
    '聯絡人資料庫
    Public ReadOnly Property AddressBook_DB() As String

    Public ReadOnly Property AddressImages_DB() As String

    Public ReadOnly Property AddressBook_Folder() As String

    Public ReadOnly Property PeoplePicker_Plist() As String


    Public ReadOnly Property SpeedDial_Plist() As String


    '通話紀錄
    Public ReadOnly Property CallHistory_DB() As String


    Public ReadOnly Property CallHistory_Folder() As String


    '行事曆資料庫
    Public ReadOnly Property Calendar_DB() As String

    Public ReadOnly Property Calendar_Folder() As String

    '便條資料庫
    Public ReadOnly Property Notes_DB() As String

    Public ReadOnly Property Notes_Folder() As String

    '郵件文件夹
    Public ReadOnly Property Mail_Folder() As String


    '聲音文件夾
    Public ReadOnly Property UISounds_Folder() As String
        Get
            ' A system-level folder under /System/Library with no trailing slash, so a separator
            ' must be added before a file name.
            Return "/System/Library/Audio/UISounds"
        End Get
    End Property

    '相機文件夾
    Public ReadOnly Property Camera_Folder() As String

    Public ReadOnly Property Camera_100APPLE_Folder() As String


    Public ReadOnly Property Camera_999APPLE_Folder() As String

    Public ReadOnly Property Camera_MISC_Folder() As String


    Public ReadOnly Property PhotosLibrary_Folder() As String


    Public ReadOnly Property iTunes_Control_Folder() As String


    Public ReadOnly Property iTunes_DB() As String


    Public ReadOnly Property iTunes_CDB() As String
        Get
            ' Lies under /private/var/mobile/Media, the media partition, unlike the system paths
            ' above.
            Return "/private/var/mobile/Media/iTunes_Control/iTunes/iTunesCDB"
        End Get
    End Property

    Public ReadOnly Property SMS_DB() As String


    Public ReadOnly Property SMS_Folder() As String


    Public ReadOnly Property Ringtones_Plist() As String


    Public ReadOnly Property Ringtones_Folder() As String


    Public ReadOnly Property Ringtones_Library_Folder() As String
        Get
            ' Rooted at /Library, outside the mobile user's /private/var/mobile tree.
            Return "/Library/Ringtones"
        End Get
    End Property

    Public ReadOnly Property Ring_Plist() As String


    Public ReadOnly Property Safari_Folder() As String


    Public ReadOnly Property SafariDataFilePath() As String


    Public ReadOnly Property Clock_Plist() As String


    Public ReadOnly Property Wallpaper_Folder() As String


    Public ReadOnly Property LockBackground_Folder() As String


    Public ReadOnly Property LockBackground_Path() As String


    Public ReadOnly Property HomeBackground_Path() As String


    ''' <summary>
    ''' This and the next three paths point at files inside system frameworks and SpringBoard under
    ''' /System/Library.
    ''' </summary>
    Public ReadOnly Property ABPhoneFormats_Plist() As String
        Get
            Return "/System/Library/Frameworks/AddressBookUI.framework/ABPhoneFormats.plist"
        End Get
    End Property

    Public ReadOnly Property Appsupport_File() As String
        Get
            Return "/System/Library/Frameworks/AppSupport.framework/AppSupport"
        End Get
    End Property

    Public ReadOnly Property IconDisplayOrder_Plist() As String
        Get
            Return "/System/Library/CoreServices/SpringBoard.app/DisplayOrder.plist"
        End Get
    End Property

    Public ReadOnly Property Calldata_DB() As String
        Get
            Return "/System/Library/Frameworks/AppSupport.framework/calldata.db"
        End Get
    End Property

    Public ReadOnly Property Springboard_Plist() As String


    Public ReadOnly Property Stocks_Plist() As String


    Public ReadOnly Property Maps_Plist() As String


    Public ReadOnly Property Maps_DB() As String


    Public ReadOnly Property Voicemail_DB() As String


    Public ReadOnly Property Weather_DB() As String


    Public ReadOnly Property WebClips_Folder() As String


    Public ReadOnly Property WorldClock_Plist() As String


    Public ReadOnly Property YoutubeCache_Folder() As String


    Public ReadOnly Property Wifi_Plist() As String
        Get
            ' This and the next two plists share the /private/var/preferences/SystemConfiguration
            ' folder, so moving that folder means changing all three literals.
            Return "/private/var/preferences/SystemConfiguration/com.apple.wifi.plist"
        End Get
    End Property

    Public ReadOnly Property NetworkPreferences_Plist() As String


    Public ReadOnly Property NetworkIdentification_Plist() As String
        Get
            Return "/private/var/preferences/SystemConfiguration/com.apple.network.identification.plist"
        End Get
    End Property

    Public ReadOnly Property SystemPreferences_Plist() As String
        Get
            Return "/private/var/preferences/SystemConfiguration/preferences.plist"
        End Get
    End Property

    Public ReadOnly Property VoiceMemos_Folder() As String
        Get
            ' Ends with a slash, so a file name can be appended directly: this path followed by
            ' x.m4a gives /var/mobile/Media/Recordings/x.m4a.
            Return "/var/mobile/Media/Recordings/"
        End Get
    End Property

    Public ReadOnly Property VoiceMemos_DB() As String
        Get
            ' Names a file in the folder returned by VoiceMemos_Folder, written out in full rather
            ' than built from that property.
            Return "/var/mobile/Media/Recordings/Recordings.db"
        End Get
    End Property

    Public ReadOnly Property IPA_Folder() As String
        Get
            ' Ends with a slash, so appending a folder name needs no separator.
            Return "/private/var/mobile/Applications/"
        End Get
    End Property

    Public ReadOnly Property Daemon_Folder() As String
        Get
            ' Root of the daemon tree; the cmd, sms and installer paths below are written as full
            ' literals rather than built from this one, so a change here must be repeated in each
            ' of them and in the Shared copies.
            Return "/private/var/root/Media/ndDaemon"
        End Get
    End Property

    Public ReadOnly Property DaemonCmd_Folder() As String
        Get
            Return "/private/var/root/Media/ndDaemon/cmd"
        End Get
    End Property

    Public ReadOnly Property DaemonSms_Folder() As String
        Get
            Return "/private/var/root/Media/ndDaemon/sms"
        End Get
    End Property

    Public ReadOnly Property DaemonInstaller_Folder() As String
        Get
            Return "/private/var/root/Media/ndDaemon/installer"
        End Get
    End Property

    Public Shared ReadOnly Property DaemonFolder() As String
        Get
            ' Shared duplicate of Daemon_Folder that needs no instance; the two literals must be
            ' kept identical.
            Return "/private/var/root/Media/ndDaemon"
        End Get
    End Property

    Public Shared ReadOnly Property DaemonCmdFolder() As String
        Get
            ' Shared duplicate of DaemonCmd_Folder.
            Return "/private/var/root/Media/ndDaemon/cmd"
        End Get
    End Property

    Public Shared ReadOnly Property DaemonSmsFolder() As String
        Get
            ' Shared duplicate of DaemonSms_Folder.
            Return "/private/var/root/Media/ndDaemon/sms"
        End Get
    End Property

    Public Shared ReadOnly Property DaemonInstallerFolder() As String
        Get
            ' Shared duplicate of DaemonInstaller_Folder.
            Return "/private/var/root/Media/ndDaemon/installer"
        End Get
    End Property

    Public ReadOnly Property Firewall_Folder() As String


    Public ReadOnly Property Firewall_DB() As String


    Public ReadOnly Property Firewall_Plist() As String


    Public ReadOnly Property Books_Folder() As String


    Public ReadOnly Property Books_History() As String


    Public ReadOnly Property Books_Log() As String


    Public ReadOnly Property Books_HistoryDB() As String
        Get
            ' A database file under the mobile user's Library/Preferences tree, not under
            ' /private/var/root/Media.
            Return "/private/var/mobile/Library/Preferences/PandaReader/history.db"
        End Get
    End Property

    Public ReadOnly Property Rss_Folder() As String
        Get
            ' Contains a space, so any caller that passes it through a space-separated format must
            ' quote it.
            Return "/private/var/root/Media/EBooks/Panda News"
        End Get
    End Property
    Public ReadOnly Property SnapImage() As String
        Get
            ' Every caller gets the same file name in /tmp; the path does not vary per call or per
            ' device.
            Return "/tmp/foo_0.png"
        End Get
    End Property

    Public ReadOnly Property ndInstaller_List() As String
        Get
            ' A plist under /private/var/root/Media, whereas ipa_List below is in the mobile
            ' user's Caches folder.
            Return "/private/var/root/Media/TQINSTALLER/installed.plist"
        End Get
    End Property

    Public ReadOnly Property ipa_List() As String
        Get
            Return "/private/var/mobile/Library/Caches/com.apple.mobile.installation.plist"
        End Get
    End Property

    Public ReadOnly Property ndMyDiskPath() As String
        Get
            ' Contains a space, like Rss_Folder.
            Return "/private/var/root/Media/My Documents"
        End Get
    End Property

    Public ReadOnly Property SBPandaHomeThemes_Folder() As String


    Public ReadOnly Property SBPandaHomeSetting_Plist() As String


    Public ReadOnly Property PDF_Folder() As String
        Get
            Return "/private/var/root/Media/PDF"
        End Get
    End Property

    Public ReadOnly Property SummerBoardThemes_Folder() As String


    Public ReadOnly Property SummerBoardSetting_Plist() As String


    Public ReadOnly Property PXL_DB_Folder() As String
        Get
            ' This and the next two paths sit in one /private/var/root/Media/PXL tree: a DB
            ' folder, then a pickup folder and an app file that are both in Dropoff.
            Return "/private/var/root/Media/PXL/DB"
        End Get
    End Property

    Public ReadOnly Property PxlPickup_Folder() As String
        Get
            Return "/private/var/root/Media/PXL/Dropoff/PxlPickup"
        End Get
    End Property

    Public ReadOnly Property PXL_App_Plist() As String
        Get
            Return "/private/var/root/Media/PXL/Dropoff/ndapp.pxl"
        End Get
    End Property

    Public ReadOnly Property weDict_Folder() As String


    Public ReadOnly Property VNotes_Folder() As String


    Public ReadOnly Property TQReaderLog_Folder() As String


    Public ReadOnly Property LumaQQ_Folder() As String


    Public ReadOnly Property iCosta_Folder() As String
        Get
            ' Rooted at /Library, like Ringtones_Library_Folder.
            Return "/Library/iCosta"
        End Get
    End Property

    Public ReadOnly Property Installer_Folder() As String


    Public ReadOnly Property Pxl_SpeakEasy_Folder() As String
        Get
            ' Ends with a slash, so this path followed by speakeasydb.sql equals Pxl_SpeakEasy_DB
            ' exactly.
            Return "/private/var/mobile/Documents/"
        End Get
    End Property

    Public ReadOnly Property Pxl_SpeakEasy_DB() As String
        Get
            Return "/private/var/mobile/Documents/speakeasydb.sql"
        End Get
    End Property

    Public ReadOnly Property CydiaAppAutoInstallFoler() As String


#End Region


End Class
