Imports DorviRel

''' <summary>
''' CORINS/TECRIS のコード表（CHK_CORINS.CSV）を読み込む。
''' 行は「種別キー,コード,名称」（種別キー: BUNYA, GYOUSYU, SYUBETSU, KOUHOU, SEKOU, HATTYUU, KOUWAN）。
''' </summary>
Public Class CCorinsTecrisManager

    ''' <summary>
    ''' コード→名称のマップ（キー: 種別キー＋コード）
    ''' </summary>
    ''' <param name="csv_path">CSVファイル（フルパス）</param>
    Public Shared Function GetCodeNameMap(ByVal csv_path As String) As Dictionary(Of String, String)
        Return LoadMap(csv_path, 1, 2)
    End Function

    ''' <summary>
    ''' 名称→コードのマップ（キー: 種別キー＋名称）
    ''' </summary>
    ''' <param name="csv_path">CSVファイル（フルパス）</param>
    Public Shared Function GetNameCodeMap(ByVal csv_path As String) As Dictionary(Of String, String)
        Return LoadMap(csv_path, 2, 1)
    End Function

    ''' <summary>
    ''' Shift_JIS の CSV を読む。空行と "//" で始まる行は読み飛ばし、同じキーは最初の行を採る。
    ''' 読めないときは読めた行までのマップを返す（Nothing は返さない）。
    ''' </summary>
    Private Shared Function LoadMap(ByVal csv_path As String, ByVal key_col As Integer, ByVal value_col As Integer) As Dictionary(Of String, String)
        Dim map As New Dictionary(Of String, String)
        ' TECRIS passes only the folder of the table (CTargetNode.CheckCorinsOrTecrisMain); its codes are in the same CHK_CORINS.CSV.
        If IO.Directory.Exists(csv_path) Then
            csv_path &= "\CHK_CORINS.CSV"
        End If
        Try
            Using sr As New IO.StreamReader(csv_path, System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim rec As String = sr.ReadLine()
                    If rec.StartsWith("//") Or rec = "" Then
                        Continue While
                    End If

                    Dim rec_arr() As String = rec.Split(","c)
                    Dim key As String = rec_arr(0) & rec_arr(key_col)
                    If map.ContainsKey(key) = False Then
                        map.Add(key, rec_arr(value_col))
                    End If
                End While
            End Using
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " csv_path=" & csv_path)
        End Try
        Return map
    End Function

End Class
