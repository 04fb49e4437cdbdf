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
End Module
