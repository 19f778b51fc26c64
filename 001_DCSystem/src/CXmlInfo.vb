' Holds one item captured from an XML tree: its text value, a sequential line number and an
' optional child entry that carries the element's text. Dump opens a dump file through the logging
' helper and indents by nesting level.
Imports System
Imports System.IO
Imports System.Xml

Public Class CXmlInfo

    Public Property Value As String
    Public Property NodeType As XmlNodeType
    Public Property LineNumber As Integer
    Public Property Child As CXmlInfo

    'Dumpファイル書き込み
    Public Function Dump(ByVal dump_filename As String) As Boolean
        Using Writer As StreamWriter = DorviRel.CLog.DumpOpen(dump_filename, False)
            ' A null writer from DumpOpen means the dump file could not be opened, which is
            ' reported as False.
            If Writer Is Nothing Then
                Return False
            End If
            Call Dump(Writer, 0)
        End Using
        Return True
    End Function

    Public Function Dump(ByVal sw As StreamWriter, ByVal level_number As Integer) As Boolean
        '階層数分、頭に[ tab ]をつける
        DorviRel.CUtility.Indent(sw, level_number)

        Return True
    End Function

End Class
