' Holds one shared on/off selection flag per check item kind. Reading SelectedMap builds the map
' on first use by calling Init, which marks every kind selected. Calling Init again resets every
' flag to True. Dump writes each enum value and name with its current flag.
Imports System.IO

''' <summary>
''' チェック項目管理
''' </summary>
Public Class CCheckItemManager

    ''' <summary>
    ''' チェック項目の定義
    ''' </summary>
    Public Enum ItemKind
        禁則文字チェック                 '0
        必須入力チェック                 '1
        ファイルの実在チェック           '2
        ネーミングルールチェック         '3
        連番チェック                     '4
        ＣＡＤファイルチェック           '5
        ＣＡＤ線種線色チェック           '6
        ' 呼出し元が使う名前（上の７項目の別名）
        AllowChar = 禁則文字チェック
        ''' <summary>
        ''' The aliases reuse the values 0 to 6, so each one maps to the same dictionary key as its
        ''' main item. For example, FILE_NAME and SURVEY both equal 3 and share one flag.
        ''' </summary>
        NotInput = 必須入力チェック
        RefFileCheck = ファイルの実在チェック : FILE_EXIST = ファイルの実在チェック : ParentFilename = ファイルの実在チェック
        Name = ネーミングルールチェック : FILE_NAME = ネーミングルールチェック : OTHERJIGYOUSHA_NAME = ネーミングルールチェック
        FileFormat = ネーミングルールチェック : DataCorrectness = ネーミングルールチェック : SURVEY = ネーミングルールチェック
        SequenceCheck = 連番チェック : CrossCheck = 連番チェック : Format = 連番チェック
        SCHEMA = ＣＡＤファイルチェック
    End Enum

    ''' <summary>
    ''' チェック項目の状態（選択されているか）
    ''' </summary>
    Private Shared m_SelectedMap As Dictionary(Of ItemKind, Boolean) = Nothing
    Public Shared ReadOnly Property SelectedMap() As Dictionary(Of ItemKind, Boolean)
        Get
            If m_SelectedMap Is Nothing Then
                Init()
            End If
            Return m_SelectedMap
        End Get
    End Property

    ''' <summary>
    ''' チェック項目の状態を初期化
    ''' </summary>
    Public Shared Function Init() As Boolean

        m_SelectedMap = New Dictionary(Of ItemKind, Boolean)

        For Each item_kind As Integer In System.Enum.GetValues(GetType(ItemKind))

            ' Values repeated through aliases overwrite the same key, so the map ends with seven
            ' entries, all True.
            m_SelectedMap(CType(item_kind, ItemKind)) = True
        Next

        Return True
    End Function

    ''' <summary>
    ''' デバッグ用情報ダンプ
    ''' </summary>
    ''' <param name="output_filename">出力対象のファイル名</param>
    ''' <returns>成功時 True</returns>
    Public Shared Function Dump(output_filename As String) As Boolean

        Using writer As StreamWriter = CLog.DumpOpen(output_filename, False)

            If writer Is Nothing Then
                Return False 'Dumpオープン失敗
            End If

            ' SelectedMap builds the map with every item selected if nothing has read it yet.
            For Each item_kind As Integer In System.Enum.GetValues(GetType(ItemKind))

                ' Each value is written with the name Enum.GetName returns for it, and its flag is
                ' read through SelectedMap.
                writer.Write("enum_number=" & item_kind)
                writer.Write(" enum_name=" & System.Enum.GetName(GetType(ItemKind), item_kind))
                writer.WriteLine(" value=" & SelectedMap(CType(item_kind, ItemKind)))

            Next

        End Using

        Return True

    End Function

End Class
