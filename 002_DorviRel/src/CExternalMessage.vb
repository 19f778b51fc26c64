Imports System.IO

''' <summary>
''' 外部メッセージ（Files\MESSAGE.TXT）の読込みと取得
''' </summary>
''' <remarks>
''' MESSAGE.TXT は UTF-8 で、1 行に「キー[TAB]メッセージ」を書く。空行と // で始まる行は読み飛ばす。
''' キーは MCode の名前、数値、またはルールデータ用の文字列キーのいずれか。MCode の名前と数値は
''' 同じ番号に揃えて保持するので、Msg(MCode.E0280)、Msg(280)、Msg("280")、Msg("E0280") は同じ文を返す。
''' </remarks>
Public Class CExternalMessage

    ''' <summary>
    ''' メッセージ番号。番号を含む名前はその番号を値とし、番号のない名前は 9000 番台を使う。
    ''' </summary>
    Public Enum MCode As Integer
        ''' <summary>
        ''' Each value is the number that MESSAGE.TXT keys resolve to. A name written as a key in
        ''' the file is turned into this number by NormalizeKey.
        ''' </summary>
        ERR_SEKKEITEN_FORMAT_INVALID_1 = 1
        ERR_SEKKEITEN_FORMAT_INVALID_2 = 2
        ERR_SEKKEITEN_FORMAT_INVALID_3 = 3
        F0006 = 6
        SPEC_E_00007_Message = 7
        SPEC_E_00008_Message = 8
        E0012 = 12
        E0014 = 14
        E0016 = 16
        E0018 = 18
        E0020 = 20
        E0032 = 32
        E0036 = 36
        SPEC_E_00057_Message = 57
        SPEC_E_00058_Message = 58
        SPEC_E_00059_Message = 59
        SPEC_E_00060_Message = 60
        SPEC_E_00061_Message = 61
        SPEC_E_00062_Message = 62
        SPEC_E_00067_Message = 67
        SPEC_E_00068_Message = 68
        E0073 = 73
        E0189 = 189
        E0190 = 190
        E0208 = 208
        E0228 = 228
        E0249 = 249
        No274 = 274
        E0275 = 275
        E0276 = 276
        E0277 = 277
        E0278 = 278
        E0279 = 279
        E0280 = 280
        E0284 = 284
        E0285 = 285
        F286 = 286
        F288 = 288
        No289 = 289
        F291 = 291
        EM0292 = 292
        No294 = 294
        No296 = 296
        No297 = 297
        No298 = 298
        No299 = 299
        No300 = 300
        No301 = 301
        No302 = 302
        No303 = 303
        No304 = 304
        No305 = 305
        MCode306 = 306
        MCode307 = 307
        MCode308 = 308
        MCode309 = 309
        MCode310 = 310
        MCode311 = 311
        MCode312 = 312
        MCode313 = 313
        MCode314 = 314
        MCode315 = 315
        MCode316 = 316
        EM0343 = 343
        EM0344 = 344
        F354 = 354
        EM0355 = 355
        EM0356 = 356
        EM0357 = 357
        EM0358 = 358
        EM0363 = 363
        No364 = 364
        No365 = 365
        No366 = 366
        No367 = 367
        No368 = 368
        EM0369 = 369
        No370 = 370
        MCode374 = 374
        MCode375 = 375
        EM0378 = 378
        EM0379 = 379
        EM0380 = 380
        EM0381 = 381
        EM0382 = 382
        EM0383 = 383
        EM0384 = 384
        EM0385 = 385
        E0386 = 386
        F387 = 387
        F388 = 388
        F389 = 389
        MCode390 = 390
        MCode391 = 391
        MCode392 = 392
        MCode393 = 393
        MCode394 = 394
        MCode395 = 395
        MCode396 = 396
        MCode397 = 397
        MCode398 = 398
        MCode399 = 399
        F403 = 403
        F404 = 404
        F405 = 405
        F406 = 406
        F415 = 415
        F416 = 416
        F417 = 417
        F418 = 418
        F419 = 419
        F420 = 420
        F421 = 421
        No423 = 423
        No424 = 424
        No425 = 425
        No426 = 426
        No427 = 427
        No428 = 428
        F465 = 465
        F466 = 466
        M1000 = 1000
        M1001 = 1001
        M1010 = 1010
        M1011 = 1011

        ' 番号を持たないもの
        FOLDER_NOT_FOUND = 9001
        ''' <summary>
        ''' Entries without a number in their name take values from 9001 upward, so they can never
        ''' collide with the numbered entries above.
        ''' </summary>
        NODE_NOT_FOUND = 9002
        NO_METADATA = 9003
        REQ_WSRRNA = 9004
        REQ_WSRSCD = 9005
        XML_READ_ERROR = 9006
        XML_SCHEMA_VALIDATION_ERR = 9007
        YEAR_NOT_FOUND = 9008
        ERR_SURVEYフォルダではない = 9101
        ERR_サブフォルダが対応していない = 9102
        ERR_フォルダ構成が不正 = 9103
        ERR_不正な文字が含まれている = 9104
        ERR_地理系識別子が不正 = 9105
        ERR_工種分類が空である = 9106
        ERR_施設コードが設定されていない = 9107
        ERR_測点番号の形式が不正 = 9108
        ERR_追加距離標の形式が不正 = 9109
        WRN_以降省略可能になります = 9110
        WRN_要領に登録されていない可能性があります = 9111
    End Enum

    ''' <summary>
    ''' キー（正規化済み）とメッセージ。MCode の名前と数値のキーは番号の文字列にそろえる。
    ''' </summary>
    Private Shared m_Map As New Dictionary(Of String, String)

    '-------------------------------------------------------------
    '	メッセージファイルを読み込む
    '-------------------------------------------------------------
    ''' <summary>
    ''' CFiles.GetFilesDir\MESSAGE.TXT を読み込む。読めなかった場合は False（Msg は代替文を返す）。
    ''' </summary>
    Public Shared Function Load() As Boolean
        ' Each Load starts from an empty map. If reading fails partway, the entries read before
        ' the failure remain in the new map, but False is returned.
        m_Map = New Dictionary(Of String, String)
        ' The file sits in the folder returned by CFiles.GetFilesDir, joined with a literal
        ' backslash.
        Dim load_path As String = CFiles.GetFilesDir & "\MESSAGE.TXT"
        Try
            Using sr As New StreamReader(load_path, System.Text.Encoding.UTF8)
                While sr.Peek() > -1
                    Dim line As String = sr.ReadLine()
                    ' Comment detection ignores leading spaces, so an indented // line is also
                    ' skipped.
                    If line.Trim() = "" OrElse line.TrimStart().StartsWith("//") Then
                        Continue While
                    End If
                    Dim tab_pos As Integer = line.IndexOf(ControlChars.Tab)
                    ' A line with no tab, or with a tab as its first character, has no key. It is
                    ' logged and skipped.
                    If tab_pos <= 0 Then
                        CLog.WriteLine(CLog.Level.Warning, "MESSAGE.TXT 書式誤り:" & line)
                        Continue While
                    End If
                    ' 同じキーが複数あるときは後の行が有効
                    m_Map(NormalizeKey(line.Substring(0, tab_pos).Trim())) = line.Substring(tab_pos + 1).Trim()
                End While
            End Using
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " load_path=" & load_path)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' 数値のキーと MCode の名前は番号の文字列に、それ以外はそのまま返す
    ''' </summary>
    Private Shared Function NormalizeKey(key As String) As String
        Dim no As Integer
        ' Numeric keys are stored in canonical form, so "0280" and " 280" both become "280" and
        ' match Msg(280).
        If Integer.TryParse(key, no) Then
            Return no.ToString()
        End If
        ' The name match is case-sensitive. "E0280" becomes "280", but "e0280" is not a defined
        ' name and is kept as written.
        If [Enum].IsDefined(GetType(MCode), key) Then
            Return CInt([Enum].Parse(GetType(MCode), key)).ToString()
        End If
        ' Any other key, such as a rule-data string key, is stored unchanged and matched exactly.
        Return key
    End Function

    ''' <summary>
    ''' メッセージコードに対応するメッセージを返す
    ''' </summary>
    Public Shared Function Msg(code As MCode) As String
        Return Msg(CInt(code))
    End Function

    ''' <summary>
    ''' メッセージ番号に対応するメッセージを返す。未定義ならその旨の文を返す。
    ''' </summary>
    Public Shared Function Msg(no As Integer) As String
        Dim text As String = Nothing
        ' The lookup uses the number's plain string, which is the same form NormalizeKey stores
        ' for both numbers and MCode names.
        If m_Map.TryGetValue(no.ToString(), text) Then
            Return text
        End If
        ' GetName returns Nothing for a number that is not in MCode. A missing 280 reports
        ' "(E0280)", while a missing 5 reports "(5)".
        Dim name As String = [Enum].GetName(GetType(MCode), no)
        CLog.WriteLine(CLog.Level.Warning, "メッセージ未定義 no=" & no & " name=" & name)
        If name Is Nothing Then
            Return "メッセージが定義されていません。(" & no & ")"
        End If
        Return "メッセージが定義されていません。(" & name & ")"
    End Function

    ''' <summary>
    ''' ルールデータに書かれたキー（文字列キー、数値、MCode の名前）に対応するメッセージを返す。
    ''' 未定義のキーはキーそのものを返すので、ルールデータに文を直接書くこともできる。
    ''' </summary>
    Public Shared Function Msg(key As String) As String
        ' A Nothing key is treated as "", so it gets the same lookup and logging as any other
        ' unknown key.
        If key Is Nothing Then
            key = ""
        End If
        Dim text As String = Nothing
        ' The key is trimmed before normalizing, so " E0280 " finds the same text as Msg(280).
        If m_Map.TryGetValue(NormalizeKey(key.Trim()), text) Then
            Return text
        End If
        CLog.WriteLine(CLog.Level.Warning, "メッセージ未定義 key=" & key)
        ' The untrimmed key is returned as is, so text written directly in rule data passes
        ' through as the message.
        Return key
    End Function

    '-------------------------------------------------------------
    '	デバッグ用ダンプ
    '-------------------------------------------------------------
    ''' <summary>
    ''' 読み込んだ全メッセージを「キー[TAB]メッセージ」で書き出す。MCode の番号には名前を添える。
    ''' </summary>
    Public Shared Function Dump(dump_filename As String) As Boolean
        ' If DumpOpen returns Nothing, nothing is written and False is returned.
        Using writer As StreamWriter = CLog.DumpOpen(dump_filename, False)
            If writer Is Nothing Then
                Return False
            End If
            For Each key As String In m_Map.Keys
                Dim no As Integer
                Dim display_key As String = key
                ' A numeric key that is defined in MCode gets its name added, for example
                ' "280(E0280)". String keys and undefined numbers are written unchanged.
                If Integer.TryParse(key, no) AndAlso [Enum].IsDefined(GetType(MCode), no) Then
                    display_key = key & "(" & [Enum].GetName(GetType(MCode), no) & ")"
                End If
                writer.WriteLine(display_key & ControlChars.Tab & m_Map(key))
            Next
        End Using
        Return True
    End Function

End Class
