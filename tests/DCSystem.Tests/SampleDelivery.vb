Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports DorviRel
Imports DC_System
Imports Xunit

''' <summary>
''' A temporary copy of the sample delivery tests/data/delivery, opened as the check program opens
''' a delivery folder, so that a test can plant one fault and run the real checks on it.
''' </summary>
Public Class SampleDelivery
    Implements IDisposable

    Private Shared ReadOnly m_Sjis As Encoding = Encoding.GetEncoding("shift_jis")

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "dcsys_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Closes the message boxes that the checks show (CLog.WriteMessage), as a user would. It ticks
    ''' inside their modal loop, so the tests need a display (Xvfb).
    ''' </summary>
    Private WithEvents m_DialogCloser As New Timer With {.Interval = 100}

    Private Sub m_DialogCloser_Tick(sender As Object, e As EventArgs) Handles m_DialogCloser.Tick
        For Each form As Form In Application.OpenForms
            form.Close()
            Exit For
        Next
    End Sub

    ''' <param name="name">folder of tests/data: "delivery" (業務, INDEX_D) or "delivery_c" (工事, INDEX_C)</param>
    Public Sub New(Optional name As String = "delivery")
        CopyDir(Path.Combine(DataDir, name), Root)
    End Sub

    ''' <summary>The folder tests/data, found upwards from the test output.</summary>
    Public Shared Function DataDir() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "data", "delivery"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "data")
    End Function

    Private Shared Sub CopyDir(src As String, dst As String)
        Directory.CreateDirectory(dst)
        For Each f In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(dst, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(src)
            CopyDir(d, Path.Combine(dst, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Full path of a file of the copy, e.g. "REPORT/REPORT.XML".</summary>
    Public Function PathOf(rel As String) As String
        Return Path.Combine(Root, rel.Replace("/"c, Path.DirectorySeparatorChar))
    End Function

    ''' <summary>Plants a fault: replaces one text of a Shift_JIS file of the copy.</summary>
    Public Sub Edit(rel As String, old_text As String, new_text As String)
        Dim text As String = File.ReadAllText(PathOf(rel), m_Sjis)
        Assert.Contains(old_text, text)
        File.WriteAllText(PathOf(rel), text.Replace(old_text, new_text), m_Sjis)
    End Sub

    ''' <summary>Opens the copy as FrmMain does: paths, index XML, check folders, check items.</summary>
    Public Sub Open()
        Directory.CreateDirectory(Root & "_data")
        CEnv.ProgramDataPath = Root & "_data"
        CEnv.SourceFolderPath = Root
        CEnv.FinalSourceFolderPath = Root
        CDeliveryInfo.IndexXmlPath = Directory.GetFiles(Root, "INDEX_*.XML")(0)
        CExternalMessage.Load()
        CEnv.ICON_BIMCIM.Clear()
        m_DialogCloser.Start()
        Assert.True(CCheckFolderManager.Init())
        CCheckItemManager.Init()
    End Sub

    ''' <summary>
    ''' Runs CRuleManager.ExecuteCheck on one XML of the copy and returns the error list. The check
    ''' must run through (True), unless expect_run is False.
    ''' </summary>
    Public Function Check(rel As String, target_key As String, Optional expect_run As Boolean = True) As List(Of CErrFileInfo)
        Dim errs As New List(Of CErrFileInfo)
        Dim rule_manager As New CRuleManager
        rule_manager.BaseFolderName = CEnv.FinalSourceFolderPath
        Assert.Equal(expect_run, rule_manager.ExecuteCheck(PathOf(rel), errs, Nothing, target_key))
        Return errs
    End Function

    ''' <summary>All messages of an error list, one line each, for assertion output.</summary>
    Public Shared Function Lines(errs As List(Of CErrFileInfo)) As String
        Return String.Join(vbLf, errs.SelectMany(Function(f) f.ErrNodeMsgList.Select(Function(m) f.Filename & " " & m.TagName & " " & m.LineNumber & ": " & m.Message)))
    End Function

    ''' <summary>True when the list holds a message of the given message code on the given tag.</summary>
    Public Shared Function Has(errs As List(Of CErrFileInfo), tag As String, code As CExternalMessage.MCode) As Boolean
        Return Has(errs, tag, code.ToString())
    End Function

    ''' <summary>The same for a message key of the message table (MCode name, number or string key).</summary>
    Public Shared Function Has(errs As List(Of CErrFileInfo), tag As String, key As String) As Boolean
        Dim pattern As String = "^" & Regex.Replace(Regex.Escape(CExternalMessage.Msg(key)), "\\\{\d+}", ".*") & "$"
        Return errs.Any(Function(f) f.ErrNodeMsgList.Any(Function(m) m.TagName = tag AndAlso Regex.IsMatch(m.Message, pattern, RegexOptions.Singleline)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_DialogCloser.Dispose()
        For Each folder As String In {Root, Root & "_data"}
            Try
                Directory.Delete(folder, True)
            Catch ex As IOException
            End Try
        Next
    End Sub
End Class
