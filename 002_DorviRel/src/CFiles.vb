''' <summary>
''' データファイルのフォルダ（いずれも末尾の \ なし）
''' </summary>
Public Class CFiles

    ''' <summary>
    ''' 設定ファイルのフォルダ（SELECT_CHECK_FOLDER.XML、SELECT_FIELD.XML、MESSAGE.TXT など）
    ''' </summary>
    Public Shared Function GetFilesDir() As String
        Return CEnv.InstallPath & "\Files"
    End Function

    ''' <summary>
    ''' ルールXMLのフォルダ
    ''' </summary>
    Public Shared Function GetRuleDir() As String
        Return CEnv.InstallPath & "\Rule"
    End Function

    ''' <summary>
    ''' ビュー定義XML・XSLのフォルダ
    ''' </summary>
    Public Shared Function GetViewDir() As String
        Return CEnv.InstallPath & "\View"
    End Function

    ''' <summary>
    ''' 測量成果電子納品要領のプロパティファイルのフォルダ（無い場合 Nothing）
    ''' </summary>
    Public Shared Function GetSurveyDir() As String
        Dim dir As String = CEnv.InstallPath & "\Survey"
        If Not IO.Directory.Exists(dir) Then
            Return Nothing
        End If
        Return dir
    End Function

    ''' <summary>
    ''' 図面の種類（CHK_ZUMENKIND*.csv）のフォルダ
    ''' </summary>
    ''' <param name="doctype_system_id">対象XMLのDOCTYPEのSYSTEM識別子</param>
    Public Shared Function GetDrawingDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Drawing"
    End Function

    ''' <summary>
    ''' INDEX_C.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexCDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\C"
    End Function

    ''' <summary>
    ''' INDEX_EC.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexECDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\EC"
    End Function

    ''' <summary>
    ''' INDEX_MC.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexMCDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\MC"
    End Function

    ''' <summary>
    ''' INDEX_D.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexDDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\D"
    End Function

    ''' <summary>
    ''' INDEX_ED.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexEDDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\ED"
    End Function

    ''' <summary>
    ''' INDEX_MD.XML 用の CHK_CORINS.CSV のフォルダ
    ''' </summary>
    Public Shared Function GetIndexMDDir(doctype_system_id As String) As String
        Return CEnv.InstallPath & "\Index\MD"
    End Function

End Class
