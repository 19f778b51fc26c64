' Checks whether a delivery folder tree rooted at CEnv.FinalSourceFolderPath holds the folders and
' files it needs, in an ICON, ICON\BIMCIM, ICON\CIM or root BIMCIM layout. Each public method
' builds one folder-level CErrFileInfo and passes it to a private check that appends messages to
' it, and the record joins the caller's list only when it holds at least one message. Every
' private check first reads a switch on CCheckFolderManager and adds nothing when that switch is
' off. Exceptions raised while reading the disk are logged and swallowed, so results reach the
' caller only through the list. Option Compare Text makes the = string comparisons here
' case-insensitive.
Option Compare Text

Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.ListViewItem
Imports DorviRel

Public Class CheckExistFolderAndFiles
    ''' <summary>
    ''' Holds the return value of the most recent ICON\BIMCIM structure check made by
    ''' CheckICONAndBIMCIMFolder; it starts as True.
    ''' </summary>
    Private retValBIMCIM As Boolean = True
    ''' <summary>
    ''' Holds the return value of the most recent ICON\CIM structure check made by
    ''' CheckICONAndCIMFolder; it starts as True.
    ''' </summary>
    Private retValCIM As Boolean = True

    ''' <summary>
    ''' R4年度版必須フォルダ・ファイル⑥の存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckEssentialRootBIMCIMFiles(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        ' The record names the root BIMCIM folder; the private check below fills it with one
        ' message per missing required file in BIMCIM\DOCUMENT.
        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = "BIMCIM"
        err_file_info.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        err_file_info.Fullpath = CEnv.FinalSourceFolderPath & "\" & "BIMCIM"
        CheckExistEssentialBIMCIMFiles_R04_03(err_file_info)
        ' An empty record is dropped, so a folder with no problems never shows up in the caller's
        ' error list.
        If err_file_info.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        ' Always True; the outcome is carried only by what was added to result_err_list.
        Return True
    End Function

    ''' <summary>
    ''' Checks four required document kinds in BIMCIM\DOCUMENT and adds one message per kind that is
    ''' missing, so between zero and four messages result.
    ''' </summary>
    Private Function CheckExistEssentialBIMCIMFiles_R04_03(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        ' When the root BIMCIM check is switched off, the record stays empty and the caller
        ' discards it.
        If (CCheckFolderManager.rootBIMCIMCheckBoxFlag = False) Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            ' The same target node object is attached to every message from this check.
            Dim tnode As New CTargetNode
            tnode.Name = "ファイル"
            tnode.Value = "-"

            Dim relativePath As String = "BIMCIM\DOCUMENT"
            ' Gives "BIMCIM/DOCUMENT" for display in the messages, while basePath keeps
            ' backslashes for disk access.
            Dim relativePathForDisplay As String = relativePath.Replace("\", "/")
            Dim basePath As String = CEnv.FinalSourceFolderPath & "\" & relativePath

            ' The character classes make the name match case-insensitive, so "check.pdf" and
            ' "CHECK.PDF" both pass; if DOCUMENT does not exist, ExistsMatchedFile throws and the
            ' Catch below skips every remaining test.
            If Not ExistsMatchedFile(basePath, "^[cC][hH][eE][cC][kK].[pP][dD][fF]$") Then
                ' The external message text is formatted with the display path as its first
                ' argument and the expected file label as its second.
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "CHECK.PDF"), {tnode}))
            End If
            ' Accepts PRICON with either an .xls or an .xlsx extension, in any letter case.
            If Not ExistsMatchedFile(basePath, "^[pP][rR][iI][cC][oO][nN].([xX][lL][sS]|[xX][lL][sS][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "PRICON.XLS（XLSX）"), {tnode}))
            End If
            ' The serial suffix is two digits from 01 to 99: "BIMCIMPLA00_01.PDF" and
            ' "BIMCIMPLA00_10.PDF" match and "BIMCIMPLA00_00.PDF" does not.
            If Not ExistsMatchedFile(basePath, "^[bB][iI][mM][cC][iI][mM][pP][lL][aA]00_(0[1-9]|[1-9][0-9]).[pP][dD][fF]$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "BIMCIM実施計画書（PDF）"), {tnode}))
            End If
            ' Accepts a report numbered 01 to 99 with a .pdf, .doc or .docx extension, so
            ' "bimcimrep_05.DOCX" passes and "BIMCIMREP_5.PDF" does not.
            If Not ExistsMatchedFile(basePath, "^[bB][iI][mM][cC][iI][mM][rR][eE][pP]_(0[1-9]|[1-9][0-9]).([pP][dD][fF]|[dD][oO][cC]|[dD][oO][cC][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "BIMCIM実施報告書（PDF）"), {tnode}))
            End If

        Catch ex As System.Exception
            ' Only the message is logged; any messages added before the exception stay in the
            ' record, and the checks after the failing one do not run.
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        ' Always True, even when files are missing or an exception was caught.
        Return True

    End Function

    ''' <summary>
    ''' R3年度版必須フォルダ・ファイル⑥の存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckEssentialBIMCIMFiles(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = "BIMCIM"
        err_file_info.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        ' In this layout BIMCIM sits under ICON rather than at the root of the source folder.
        err_file_info.Fullpath = CEnv.FinalSourceFolderPath & "\" & "ICON\" & "BIMCIM"
        CheckExistEssentialBIMCIMFiles_R03_03(err_file_info)
        If err_file_info.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return True
    End Function

    ''' <summary>
    ''' Runs the same four file tests as the root BIMCIM check, but against ICON\BIMCIM\DOCUMENT and
    ''' gated by BIMCIMCheckBoxFlag.
    ''' </summary>
    Private Function CheckExistEssentialBIMCIMFiles_R03_03(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        If (CCheckFolderManager.BIMCIMCheckBoxFlag = False) Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim tnode As New CTargetNode
            tnode.Name = "ファイル"
            tnode.Value = "-"

            Dim relativePath As String = "ICON\BIMCIM\DOCUMENT"
            ' Gives "ICON/BIMCIM/DOCUMENT" for the messages.
            Dim relativePathForDisplay As String = relativePath.Replace("\", "/")
            Dim basePath As String = CEnv.FinalSourceFolderPath & "\" & relativePath

            ' A missing ICON\BIMCIM\DOCUMENT folder makes this first call throw, so no file
            ' message is produced and the Catch only logs.
            If Not ExistsMatchedFile(basePath, "^[cC][hH][eE][cC][kK].[pP][dD][fF]$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "CHECK.PDF"), {tnode}))
            End If
            If Not ExistsMatchedFile(basePath, "^[pP][rR][iI][cC][oO][nN].([xX][lL][sS]|[xX][lL][sS][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "PRICON.XLS（XLSX）"), {tnode}))
            End If
            If Not ExistsMatchedFile(basePath, "^[bB][iI][mM][cC][iI][mM][pP][lL][aA]00_(0[1-9]|[1-9][0-9]).[pP][dD][fF]$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "BIMCIM実施計画書（PDF）"), {tnode}))
            End If
            If Not ExistsMatchedFile(basePath, "^[bB][iI][mM][cC][iI][mM][rR][eE][pP]_(0[1-9]|[1-9][0-9]).([pP][dD][fF]|[dD][oO][cC]|[dD][oO][cC][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "BIMCIM実施報告書（PDF）"), {tnode}))
            End If

        Catch ex As System.Exception
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return True

    End Function

    ''' <summary>
    ''' Reports whether any file directly inside basePath has a name matching the regular
    ''' expression; files in subfolders are not examined.
    ''' </summary>
    Private Function ExistsMatchedFile(ByVal basePath As String, ByVal pattern As String) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim isExisted As Boolean = False
        Dim di As New DirectoryInfo(basePath)
        ' GetFiles with no arguments lists only the top directory, and it throws when basePath
        ' does not exist, leaving the caller's Try to handle that.
        Dim fis() As FileInfo = di.GetFiles()
        For Each fi As FileInfo In fis
            ' Stops at the first match, so one matching file is enough however many others are
            ' present.
            If Regex.IsMatch(fi.Name, pattern) Then
                isExisted = True
                Exit For
            End If
        Next

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return isExisted
    End Function

    ''' <summary>
    ''' R4年度版フォルダ・ファイル⑤の存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckRootBIMCIMFolder(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        ' The record describes the root BIMCIM folder; its private check looks at the folder
        ' structure rather than at specific file names.
        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = "BIMCIM"
        err_file_info.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        err_file_info.Fullpath = CEnv.FinalSourceFolderPath & "\" & "BIMCIM"
        CheckExistRootBIMCIMSubFolderAndFile(err_file_info)
        If err_file_info.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        ' ret is never changed here, so the method always returns True.
        Return ret
    End Function

    ''' <summary>
    ''' 業務管理基本データの存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckICONAndBIMCIMFolder(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        ' The ICON record and the ICON\BIMCIM record below are filled independently, so both can
        ' be added, ICON first.
        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = "ICON"
        err_file_info.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        err_file_info.Fullpath = CEnv.FinalSourceFolderPath & "\" & "ICON"
        CheckExistICONSubFolderAndFile(err_file_info)
        If err_file_info.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info)
        End If

        Dim err_file_info2 As New CErrFileInfo
        err_file_info2.Filename = "BIMCIM"
        err_file_info2.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        err_file_info2.Fullpath = CEnv.FinalSourceFolderPath & "\" & "ICON\" & "BIMCIM"
        ' The result of the structure check is kept in the field; this method still returns True
        ' whatever it is.
        retValBIMCIM = CheckExistBIMCIMSubFolderAndFile(err_file_info2)
        If err_file_info2.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info2)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return ret
    End Function

    ''' <summary>
    ''' Adds at most one message: a folder message when ICON has no subfolder, otherwise a file
    ''' message when no file lies below ICON's subfolders.
    ''' </summary>
    Private Function CheckExistICONSubFolderAndFile(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        If CCheckFolderManager.ICONCheckBoxFlag = False Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim basePath As String = CEnv.FinalSourceFolderPath & "\" & "ICON"
            ' ExistsSubFolder throws if ICON itself is missing, and the Catch then logs without
            ' adding a message.
            If Not ExistsSubFolder(basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "フォルダ"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00057_Message)),
                                                        {tnode}))
            ElseIf Not ExistsFile(basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "ファイル"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00058_Message)),
                                                        {tnode}))
            End If

        Catch ex As System.Exception
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return True
    End Function

    ''' <summary>
    ''' R4年度版フォルダ・ファイル⑤内のフォルダ・ファイルの存在チェック
    ''' </summary>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    Private Function CheckExistRootBIMCIMSubFolderAndFile(ByVal err_file_info As CErrFileInfo) As Boolean

        ' Adds at most one message and returns False exactly when one is added.
        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        ' With the switch off the method returns True and adds nothing.
        If CCheckFolderManager.rootBIMCIMCheckBoxFlag = False Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim basic_folder_path As String = CEnv.FinalSourceFolderPath & "\" & "BIMCIM"
            Dim basePath As String = basic_folder_path & "\" & "DOCUMENT"
            ' DOCUMENT is tested first, so ExistsFile below runs only when BIMCIM and its DOCUMENT
            ' folder exist on disk.
            If Not Directory.Exists(basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "フォルダ"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00067_Message)),
                                                         {tnode}))
                ret = False
            ElseIf Not ExistsFile(basic_folder_path, basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "ファイル"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00068_Message)),
                                                         {tnode}))
                ret = False
            End If

        Catch ex As System.Exception
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        ' True when the switch is off, when both tests pass, or when an exception was caught
        ' before any message was added.
        Return ret
    End Function
    ''' <summary>
    ''' Same structure check as the root BIMCIM version, applied to ICON\BIMCIM with messages 00059
    ''' and 00060 and gated by BIMCIMCheckBoxFlag.
    ''' </summary>
    Private Function CheckExistBIMCIMSubFolderAndFile(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        If CCheckFolderManager.BIMCIMCheckBoxFlag = False Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim basic_folder_path As String = CEnv.FinalSourceFolderPath & "\" & "ICON" & "\" & "BIMCIM"
            Dim basePath As String = basic_folder_path & "\" & "DOCUMENT"
            ' The folder message takes precedence; when DOCUMENT is missing the file test is never
            ' made.
            If Not Directory.Exists(basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "フォルダ"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00059_Message)),
                                                         {tnode}))
                ret = False
            ElseIf Not ExistsFile(basic_folder_path, basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "ファイル"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00060_Message)),
                                                         {tnode}))
                ret = False
            End If

        Catch ex As System.Exception
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return ret
    End Function
    ''' <summary>
    ''' True when basePath has at least one immediate subdirectory; nested levels are not searched.
    ''' </summary>
    Private Function ExistsSubFolder(ByVal basePath As String) As Boolean
        Dim di As New DirectoryInfo(basePath)
        Return (di.GetDirectories("*", SearchOption.TopDirectoryOnly).Length > 0)
    End Function

    ''' <summary>
    ''' Counts every file at any depth below basePath, then subtracts those whose containing folder
    ''' is basePath itself or excludedPath, and reports whether any remain.
    ''' </summary>
    Private Function ExistsFile(ByVal basePath As String, Optional ByVal excludedPath As String = "") As Boolean
        Dim di As New DirectoryInfo(basePath)
        ' AllDirectories makes the search recursive; like the other directory reads, it throws
        ' when basePath does not exist.
        Dim fis() As FileInfo = di.GetFiles("*", SearchOption.AllDirectories)

        Dim ret As Boolean
        Dim RemainingCount As Integer = fis.Length
        For Each fi As FileInfo In fis
            ' Under Option Compare Text these comparisons ignore case, so a folder path differing
            ' only in letter case from basePath is still excluded.
            If (getFolderPath(fi) = basePath) Or (getFolderPath(fi) = excludedPath) Then
                RemainingCount -= 1
            End If
        Next
        ' Example: three files in total, two of them lying directly in basePath, leave a count of
        ' 1, so the result is True.
        If RemainingCount > 0 Then
            ret = True
        Else
            ret = False
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Strips the backslash and the file name from the full path, so "D:\src\ICON\BIMCIM\a.txt"
    ''' gives "D:\src\ICON\BIMCIM".
    ''' </summary>
    Private Function getFolderPath(ByVal fi As FileInfo) As String
        Return fi.FullName.Replace("\" & fi.Name, "")
    End Function

    ''' <summary>
    ''' R3年度版必須フォルダ・ファイル⑤の存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckEssentialCIMFiles(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim err_file_info As New CErrFileInfo
        err_file_info.Filename = "CIM"
        err_file_info.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        ' The CIM folder is expected under ICON; the record collects missing-file messages for
        ' ICON\CIM\DOCUMENT.
        err_file_info.Fullpath = CEnv.FinalSourceFolderPath & "\" & "ICON\" & "CIM"
        CheckExistEssentialCIMFiles_H31_03(err_file_info)
        If err_file_info.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return True
    End Function

    ''' <summary>
    ''' Runs the same four kinds of file test as the BIMCIM versions, with CIM-prefixed plan and
    ''' report names, against ICON\CIM\DOCUMENT and gated by CIMCheckBoxFlag.
    ''' </summary>
    Private Function CheckExistEssentialCIMFiles_H31_03(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        If (CCheckFolderManager.CIMCheckBoxFlag = False) Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim tnode As New CTargetNode
            tnode.Name = "ファイル"
            tnode.Value = "-"

            Dim relativePath As String = "ICON\CIM\DOCUMENT"
            Dim relativePathForDisplay As String = relativePath.Replace("\", "/")
            Dim basePath As String = CEnv.FinalSourceFolderPath & "\" & relativePath

            If Not ExistsMatchedFile(basePath, "^[cC][hH][eE][cC][kK].[pP][dD][fF]$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "CHECK.PDF"), {tnode}))
            End If
            If Not ExistsMatchedFile(basePath, "^[pP][rR][iI][cC][oO][nN].([xX][lL][sS]|[xX][lL][sS][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00007_Message), relativePathForDisplay, "PRICON.XLS（XLSX）"), {tnode}))
            End If
            ' Accepts a plan named CIMPLA00_ followed by a serial from 01 to 99 and a .pdf
            ' extension, so "cimpla00_03.pdf" passes and "CIMPLA00_00.PDF" does not.
            If Not ExistsMatchedFile(basePath, "^[cC][iI][mM][pP][lL][aA]00_(0[1-9]|[1-9][0-9]).[pP][dD][fF]$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "CIM実施計画書（PDF）"), {tnode}))
            End If
            ' Same serial rule as the plan; .pdf, .doc and .docx are all accepted for the report.
            If Not ExistsMatchedFile(basePath, "^[cC][iI][mM][rR][eE][pP]_(0[1-9]|[1-9][0-9]).([pP][dD][fF]|[dD][oO][cC]|[dD][oO][cC][xX])$") Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00008_Message), relativePathForDisplay, "CIM実施報告書（PDF）"), {tnode}))
            End If

        Catch ex As System.Exception
            ' A missing ICON\CIM\DOCUMENT folder ends up here with no messages added for this
            ' folder.
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return True

    End Function

    ''' <summary>
    ''' 業務管理基本データの存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckICONAndCIMFolder(ByVal result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        ' Unlike CheckICONAndBIMCIMFolder, no ICON-level record is built here; only the ICON\CIM
        ' structure is checked.
        Dim err_file_info2 As New CErrFileInfo
        err_file_info2.Filename = "CIM"
        err_file_info2.ErrorType = CErrorListViewItem.lvErrorType.FOLDER
        err_file_info2.Fullpath = CEnv.FinalSourceFolderPath & "\" & "ICON\" & "CIM"
        ' The check's result goes into retValCIM, while this method returns True in every case.
        retValCIM = CheckExistCIMSubFolderAndFile(err_file_info2)
        If err_file_info2.ErrNodeMsgCount > 0 Then
            result_err_list.Add(err_file_info2)
        End If

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        Return ret
    End Function

    ''' <summary>
    ''' Same structure check as the BIMCIM versions, applied to ICON\CIM with messages 00061 and
    ''' 00062; it returns False only when a message was added.
    ''' </summary>
    Private Function CheckExistCIMSubFolderAndFile(ByVal err_file_info As CErrFileInfo) As Boolean

        CLog.WriteLine(CLog.Level.TRACE, "start")

        Dim ret As Boolean = True

        If CCheckFolderManager.CIMCheckBoxFlag = False Then
            CLog.WriteLine(CLog.Level.TRACE, "finish")
            Return True
        End If

        Try
            Dim basic_folder_path As String = CEnv.FinalSourceFolderPath & "\" & "ICON" & "\" & "CIM"
            Dim basePath As String = basic_folder_path & "\" & "DOCUMENT"
            ' When ICON\CIM\DOCUMENT is missing only the folder message is added and the file test
            ' is skipped.
            If Not Directory.Exists(basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "フォルダ"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00061_Message)),
                                                         {tnode}))
                ret = False
            ElseIf Not ExistsFile(basic_folder_path, basePath) Then
                Dim tnode As New CTargetNode
                tnode.Name = "ファイル"
                tnode.Value = "-"
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.SPEC_E_00062_Message)),
                                                         {tnode}))
                ret = False
            End If

        Catch ex As System.Exception
            CLog.WriteLine(CLog.Level.EXCEPTION, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.TRACE, "finish")

        ' ret stays True when the switch is off, when both tests pass, or when ExistsFile threw
        ' before any message was added.
        Return ret
    End Function


End Class
