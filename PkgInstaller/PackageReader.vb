Imports System.IO
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Reads a package's information from its manifest (the plist at a .pxl's root or in an .ipa's
''' app, the control file of a .deb), unpacked into g_OutputPath, else from the file itself.
''' </summary>
Friend Module PackageReader
    ''' <summary>
    ''' Only the extension decides, compared in any case: "App.IPA" gives ipa, while any other
    ''' extension or none falls to Pxl, which ReadSoftInfo then opens as a zip.
    ''' </summary>
    Friend Function GetSoftType(ByVal pkgFile As String) As enmSoftType
        Select Case Path.GetExtension(pkgFile).ToLower()
            Case ".deb"
                Return enmSoftType.deb
            Case ".ipa"
                Return enmSoftType.ipa
            Case Else
                Return enmSoftType.Pxl
        End Select
    End Function

    Friend Function ReadSoftInfo(ByVal pkgFile As String) As ndSoftInfo
        ' Keys ignore case, so fields differing only in case share one entry and the later one
        ' wins.
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' Each package unpacks into a sub-folder named after the file without its extension, so
        ' two packages with the same base name share and overwrite one folder.
        Dim folder As String = Path.Combine(GetOutputPath(), Path.GetFileNameWithoutExtension(pkgFile))
        Dim softType As enmSoftType = GetSoftType(pkgFile)
        ' A failure while opening or parsing keeps whatever values were read so far, often none,
        ' and the defaults below fill the rest.
        Try
            If softType = enmSoftType.deb Then
                ReadDebControl(pkgFile, folder, values)
            Else
                ReadZipPlist(pkgFile, folder, values)
            End If
        Catch ex As Exception
            ' Not a package this reader knows: the file's name stands for its information.
        End Try
        Dim info As New ndSoftInfo
        ' Keys are tried in order and empty values skipped: an .ipa with CFBundleName "Notes" but
        ' no CFBundleDisplayName is named "Notes", a .deb reaches its Package field, and with
        ' nothing found the file name is used.
        info.Name = FirstValue(values, Path.GetFileNameWithoutExtension(pkgFile), "CFBundleDisplayName", "CFBundleName", "Name", "Package")
        info.Version = FirstValue(values, "", "CFBundleShortVersionString", "CFBundleVersion", "Version")
        info.Identifier = FirstValue(values, "", "CFBundleIdentifier", "Package")
        info.Description = FirstValue(values, "", "Description")
        ' The division is floating-point: a 1,536-byte file gives "1.5 KB" and a 100-byte file
        ' gives "0.1 KB".
        info.Size = (New FileInfo(pkgFile).Length / 1024).ToString("0.0") & " KB"
        info.SoftType = softType
        info.AppPath = pkgFile
        Return info
    End Function

    ''' <summary>
    ''' The folder where packages are unpacked and downloaded; Main deletes it when the program ends.
    ''' </summary>
    Friend Function GetOutputPath() As String
        If String.IsNullOrEmpty(g_OutputPath) Then
            g_OutputPath = Path.Combine(Path.GetTempPath(), "PkgInstaller_" & Guid.NewGuid().ToString("N"))
        End If
        ' Runs on every call, so a folder deleted since the first call is made again; creating an
        ' existing folder does nothing.
        Directory.CreateDirectory(g_OutputPath)
        Return g_OutputPath
    End Function

    Private Function FirstValue(ByVal values As Dictionary(Of String, String), ByVal defaultValue As String, ByVal ParamArray keys() As String) As String
        For Each key As String In keys
            If values.ContainsKey(key) AndAlso values(key) <> "" Then Return values(key)
        Next
        Return defaultValue
    End Function

    ''' <summary>
    ''' A .pxl is a zip with its manifest plist at the root; an .ipa holds Payload/*.app/Info.plist.
    ''' </summary>
    Private Sub ReadZipPlist(ByVal pkgFile As String, ByVal folder As String, ByVal values As Dictionary(Of String, String))
        Using zip As New ZipFile(pkgFile)
            For Each entry As ZipEntry In zip
                Dim parts() As String = entry.Name.Split("/"c)
                ' Zip names use "/" between folders: a lone "Info.plist" matches the first test,
                ' with the extension compared in any case, and "Payload/Notes.app/Info.plist" the
                ' second, compared case-sensitively.
                If entry.IsFile AndAlso ((parts.Length = 1 AndAlso entry.Name.ToLower().EndsWith(".plist")) OrElse
                    (parts.Length = 3 AndAlso parts(0) = "Payload" AndAlso parts(1).EndsWith(".app") AndAlso parts(2) = "Info.plist")) Then
                    Dim target As String = Path.Combine(folder, parts(parts.Length - 1))
                    Directory.CreateDirectory(folder)
                    Using input As Stream = zip.GetInputStream(entry), output As Stream = File.Create(target)
                        input.CopyTo(output)
                    End Using
                    ' The plist's root must be a dictionary, or the cast throws into
                    ' ReadSoftInfo's catch; only string and number values are kept, so arrays,
                    ' nested dictionaries and dates are dropped.
                    For Each item As KeyValuePair(Of String, NSObject) In CType(PropertyListParser.Parse(target), NSDictionary)
                        If TypeOf item.Value Is NSString OrElse TypeOf item.Value Is NSNumber Then values(item.Key) = item.Value.ToString()
                    Next
                    Return
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A .deb is an ar archive; its control.tar (plain, .gz or .xz) holds the control file of "Field: value" lines.
    ''' </summary>
    Private Sub ReadDebControl(ByVal pkgFile As String, ByVal folder As String, ByVal values As Dictionary(Of String, String))
        Using deb As FileStream = File.OpenRead(pkgFile)
            Dim header(59) As Byte
            deb.Position = 8 ' after the "!<arch>" line
            ' Each ar member starts with a 60-byte header; a short read means the archive has
            ' ended, leaving values empty when no control member was met.
            While deb.Read(header, 0, 60) = 60
                ' Bytes 0 to 15 hold the space-padded name; the trailing "/" some ar writers add
                ' is removed, so "control.tar.gz/" matches.
                Dim name As String = Text.Encoding.ASCII.GetString(header, 0, 16).Trim().TrimEnd("/"c)
                ' Bytes 48 to 57 hold the member's size as decimal text; CLng throws on a
                ' malformed field.
                Dim size As Long = CLng(Text.Encoding.ASCII.GetString(header, 48, 10).Trim())
                If name.StartsWith("control.tar") Then
                    Dim member As Stream = deb
                    If name = "control.tar.gz" Then member = New GZipInputStream(deb)
                    If name = "control.tar.xz" Then member = New XZStream(deb)
                    Using tar As New TarInputStream(member, Text.Encoding.UTF8)
                        Dim entry As TarEntry = tar.GetNextEntry()
                        While entry IsNot Nothing
                            ' Entries may be stored as "./control" or "control"; trimming leading
                            ' dots and slashes makes both match.
                            If entry.Name.TrimStart("."c, "/"c) = "control" Then
                                Dim target As String = Path.Combine(folder, "control")
                                Directory.CreateDirectory(folder)
                                Using output As Stream = File.Create(target)
                                    tar.CopyEntryContents(output)
                                End Using
                                For Each line As String In File.ReadAllLines(target)
                                    Dim colon As Integer = line.IndexOf(":"c)
                                    ' Continuation lines start with whitespace and are skipped, as
                                    ' are lines without a colon or starting with one; "Version:
                                    ' 1.0-2" stores "Version" as "1.0-2", and a repeated field
                                    ' overwrites the earlier one.
                                    If colon > 0 AndAlso Not Char.IsWhiteSpace(line(0)) Then values(line.Substring(0, colon)) = line.Substring(colon + 1).Trim()
                                Next
                                Return
                            End If
                            entry = tar.GetNextEntry()
                        End While
                    End Using
                    ' Only the first control member is read; without a control file in it the
                    ' method still returns here.
                    Return
                End If
                ' ar pads members to an even length, so an odd size such as 1,233 skips 1,234
                ' bytes to the next header.
                deb.Position += size + (size Mod 2)
            End While
        End Using
    End Sub
End Module
