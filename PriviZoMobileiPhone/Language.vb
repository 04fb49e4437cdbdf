''' <summary>
''' 語言類，用於創建語言包
''' </summary>
''' <remarks></remarks>
Public Module Language
    ''' <summary>
    ''' 將從lang.ini文件獲取的關鍵字保存到集合中
    ''' </summary>
    ''' <remarks></remarks>
    Private mcolLanguage As Collection = Nothing

    ''' <summary>
    ''' 載入語言包（My.Resources 的 en_US、zh_CN、zh_TW：&lt;string key="..."&gt;文字&lt;/string&gt;）
    ''' </summary>
    Public Sub Load(ByVal name As String)
        Dim doc As New Xml.XmlDocument()
        ' The resource must exist and hold well-formed XML, or this throws; the loaded set is
        ' replaced only after the whole file is read.
        doc.LoadXml(My.Resources.ResourceManager.GetString(name))
        Dim col As New Collection()
        For Each node As Xml.XmlElement In doc.SelectNodes("//string")
            ' Collection keys ignore case, and a key appearing twice makes Add throw.
            col.Add(node.InnerText, node.GetAttribute("key"))
        Next
        mcolLanguage = col
    End Sub

    ''' <summary>
    ''' 取關鍵字的文字（未載入時用zh_CN），沒有時返回關鍵字本身
    ''' </summary>
    Public Function GetString(ByVal key As String) As String
        ' A lookup before any Load falls back to zh_CN.
        If mcolLanguage Is Nothing Then
            Load("zh_CN")
        End If
        If mcolLanguage.Contains(key) Then
            Return CStr(mcolLanguage(key))
        End If
        Return key
    End Function
End Module
