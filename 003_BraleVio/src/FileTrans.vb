' Uploads every file in a per-number work folder to a remote service, checks each upload against
' the server's size and CRC32, reports progress through events and then clears the folder. Upload
' lists the folder, opens a session with StartUpload and, for each file, calls UploadFile to
' stream it in 4 MB chunks. It then compares the server's size and hash with local values from
' FileInfo and GetCRC32Hash, and sends the file again on a mismatch. StartTransfer, Transferring
' and EndTransfer count whole files, while StartUpload, Uploading and EndUpload count bytes of the
' current file; ErrorTransfer serves both.
Imports System.IO
Imports System.Threading
Imports DorviRel

''' <summary>
''' One instance is shared across a whole run and filled in step by step, so the unit of TotalSize
''' and Size depends on the event: a file count for the transfer events and a byte count for the
''' upload events.
''' </summary>
Public Class EventTransArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' 全ファイルのTotalサイズ
    ''' </summary>
    Public Property TotalSize() As Long
    ''' <summary>
    ''' 既に処理されたファイルのTotalサイズ
    ''' </summary>
    Public Property Size() As Long
    ''' <summary>
    ''' プログレスバーのメッセージ
    ''' </summary>
    Public Property Message() As String
    ''' <summary>
    ''' カレント転送ファイル名
    ''' </summary>
    Public Property FileName() As String
End Class
Public Class FileTrans
    ''' <summary>
    ''' Both the chunk read from disk and the array sent per service call are this size, so a 10 MB
    ''' file is read in three passes of 4, 4 and 2 MB.
    ''' </summary>
    Private Const C_BUFFER_SIZE As Integer = 4 * 1024 * 1024 '4M
#Region "イベント定義"
    Public Delegate Sub StartTransferEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event StartTransfer As StartTransferEventHandler
    Public Delegate Sub TransferringEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event Transferring As TransferringEventHandler
    Public Delegate Sub EndTransferEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event EndTransfer As EndTransferEventHandler
    Public Delegate Sub ErrorTransferEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event ErrorTransfer As ErrorTransferEventHandler
    Public Delegate Sub StartUploadEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event StartUpload As StartUploadEventHandler
    Public Delegate Sub UploadingEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event Uploading As UploadingEventHandler
    Public Delegate Sub EndUploadEventHandler(ByVal sender As Object, ByVal e As EventTransArgs)
    Public Event EndUpload As EndUploadEventHandler
#End Region
    ''' <summary>
    ''' Set only by the constructor; it names the local work folder and identifies the upload to
    ''' every service call.
    ''' </summary>
    Private m_AGR_NO As String
    Public ReadOnly Property AGR_NO() As String
        Get
            Return m_AGR_NO
        End Get
    End Property
    Public Sub New(ByVal sAgrNo As String)
        m_AGR_NO = sAgrNo
    End Sub
    ''' <summary>
    ''' 圧縮ファイルのアップロード
    ''' </summary>
    ''' <remarks>圧縮ファイルをアップロードする</remarks>
    Public Function Upload(ByVal scm As ScheduleManage) As Boolean
        '一時転送電子成果品フォルダ内以下がZIPファイルであることが前提
        Dim workPath As String = IO.Path.Combine(CEnv.ProgramDataPath, Me.AGR_NO)
        ' A missing folder yields an empty list, so StartTransfer still fires with TotalSize 0
        ' before the error below is raised.
        Dim Files() As String = If(IO.Directory.Exists(workPath), IO.Directory.GetFiles(workPath, "*", SearchOption.TopDirectoryOnly), New String() {})

        Dim args As New EventTransArgs
        args.TotalSize = Files.Length
        RaiseEvent StartTransfer(Me, args)

        '電子成果品フォルダがない
        If System.IO.Directory.Exists(workPath) = False Then
            args.Message = "電子成果品フォルダ：" & workPath & "が見つかりません。"
            RaiseEvent ErrorTransfer(Me, args)
            Return False
        End If

        '個別のファイルを一つづつアップロード
        Dim scs As ServiceReference1.EdmsServiceClient = Nothing
        Try
            ' This client holds the session that StartUpload opens and EndUpload finishes, while
            ' UploadFile sends data on its own client.
            scs = New ServiceReference1.EdmsServiceClient()
            scs.StartUpload(Me.AGR_NO)

            For index As Integer = 0 To Files.Length - 1
                Dim retry As Integer = 0

                '----------------------------------------------------------------------------------------------------
                '個別のファイルをアップロードする
                Dim f As String = Files(index)
                ' Each pass uploads the whole file again and then checks it, so a mismatch costs a
                ' full re-send.
                Do
                    args.FileName = f

                    '個別ファイルのアップロード（失敗は UploadFile が ErrorTransfer で知らせる）
                    If Not UploadFile(f) Then
                        Return False
                    End If

                    '個別ファイルのアップロードが終わったらサイズチェックとハッシュチェックする
                    Dim FileSize As Long = (New FileInfo(f)).Length
                    Dim hashCode As String = GetCRC32Hash(f)


                    ' The server finds the file by its bare name, so two files with the same name
                    ' cannot be told apart.
                    Dim ret As ServiceReference1.FileCheckInfo = scs.GetFileCheckInfo_CRC32(Me.AGR_NO, System.IO.Path.GetFileName(f))
                    Dim errMsg As String = ""
                    ' The size is compared first; when it differs, the hash result is not used.
                    If ret.FileSize <> FileSize Then
                        errMsg = "アップロードファイル：" & ret.ZipFileName & "のサイズ情報がサーバとクライアントで相違があります。"
                    ElseIf hashCode <> ret.HashCode Then
                        errMsg = "アップロードファイル：" & ret.ZipFileName & "のハッシュ情報がサーバとクライアントで相違があります。"
                    End If


                    If String.Equals(errMsg, "") Then
                        Exit Do
                    Else
                        retry += 1
                        ' With retry counted per file, mismatches on three passes in a row (retry
                        ' 1, 2, 3) end the run, so a file gets at most three attempts.
                        If 3 <= retry Then
                            args.Message = errMsg
                            RaiseEvent ErrorTransfer(Me, args)
                            Return False
                        End If
                    End If
                Loop
                '----------------------------------------------------------------------------------------------------

                '進捗
                args.Size = index + 1
                RaiseEvent Transferring(Me, args)
            Next

            ' Runs only after every file has passed its checks, and needs a schedule entry for
            ' this number to supply EntryData.
            scs.EndUpload(scm.ScheduleList.FindItem(Me.AGR_NO).EntryData)
            scs.Close()
        Catch ex As Exception
            ' Lines in the message are broken with bare vbCr characters.
            args.Message = ex.Message & vbCr & vbCr & "〇エラー詳細" & vbCr & ex.StackTrace
            RaiseEvent ErrorTransfer(Me, args)
            Return False
        Finally
            ' A failed transfer leaves the client open; a closed one is left as it is.
            If scs IsNot Nothing Then scs.Abort()
        End Try
        ' Raised only when every file uploaded and the session ended without an exception.
        RaiseEvent EndTransfer(Me, args)

        '一時作成したワークフォルダの後処理
        '   なぜか瞬時に消せない事象が発生
        '   -> バックグランドたくししっぱなしだと、クライアントが終了しなかったが...
        Dim delws As New Threading.Thread(AddressOf DeleteWorkFolder)
        ' As a background thread it does not keep the process alive, so deletion may be cut short
        ' when the application exits.
        delws.IsBackground = True
        delws.Start(workPath)

        Return True
    End Function

    'ワークフォルダの削除
    Private Function DeleteWorkFolder(ByVal oParam As Object) As Object
        ' The result is never read by Upload; Thread passes the path in as an Object.
        Dim sWorkPath As String = CStr(oParam)
        Dim cnt As Integer = 1
        Do
            Try
                If System.IO.Directory.Exists(sWorkPath) = True Then
                    '   なぜか瞬時に消せない事象が発生
                    '   -> バックグランドたくししっぱなしだと、クライアントが終了しなかったが...
                    System.IO.Directory.Delete(sWorkPath, True)
                End If
            Catch ex As Exception
                '10回めに失敗したら中止する
                If 10 <= cnt Then
                    ' Ten failed attempts with 15-second waits between them (nine waits, about 135
                    ' seconds) end the loop.
                    Return False
                Else '15秒に一度リトライする
                    Thread.Sleep(15000)
                End If
                cnt += 1
                Continue Do
            End Try
            Exit Do
        Loop
        Return True
    End Function

    ''' <summary>
    ''' ファイルのアップロード
    ''' </summary>
    Private Function UploadFile(ByVal sFile As String) As Boolean
        Dim totalSend As Long = 0
        Dim ret As Long
        Dim retRetry As Integer = 0
        Dim scs As New ServiceReference1.EdmsServiceClient()
        '圧縮ファイルの存在確認
        If System.IO.File.Exists(sFile) = False Then
            ' A missing file returns False without raising any event.
            scs.Abort()
            Return False
        End If
        Dim file As System.IO.FileInfo = New System.IO.FileInfo(sFile)

        Dim args As New EventTransArgs
        args.TotalSize = file.Length
        args.FileName = sFile
        RaiseEvent StartUpload(Me, args)

        '送信
        '   送信ファイルが大きい場合、4M×x回という感じになる
        Using fs As New FileStream(sFile, FileMode.Open, FileAccess.Read)
            Do
                ' A fresh array of the full chunk size is made for each read, while fs.Read
                ' reports in ret how many bytes it filled.
                Dim buffer As Byte() = New Byte(C_BUFFER_SIZE - 1) {}
                ret = fs.Read(buffer, 0, buffer.Length)
                totalSend += ret

                '進捗
                args.Size = totalSend
                ' Uploading fires before the chunk is sent, with Size holding the bytes read so
                ' far out of the file's length.
                RaiseEvent Uploading(Me, args)

                Do '←こんなんで自動リトライ
                    Try
                        ' The file name and total length go with each chunk, so the server can
                        ' place the chunk by name.
                        scs.UploadFileBuffer(Me.m_AGR_NO, System.IO.Path.GetFileName(sFile), buffer, file.Length)
                    Catch ex As Exception
                        ' retRetry is declared once per file, so failures on different chunks add
                        ' up toward the same limit of three.
                        retRetry = retRetry + 1
                        If retRetry < 3 Then
                            Continue Do
                        Else
                            args.Message = ex.Message & vbCr & vbCr & "〇エラー詳細" & vbCr & ex.StackTrace
                            RaiseEvent ErrorTransfer(Me, args)
                            scs.Abort()
                            Return False
                        End If
                    End Try
                    Exit Do
                Loop

                ' Pumps pending window messages between chunks so a form on the calling thread
                ' keeps redrawing during a long upload.
                My.Application.DoEvents()
            Loop Until ret = 0
        End Using
        scs.Close()
        RaiseEvent EndUpload(Me, args)
        Return True
    End Function

    ''' <summary>
    ''' 圧縮ファイルのHASH値取得
    ''' </summary>
    Public Shared Function GetCRC32Hash(ByVal sFileName As String) As String
        ' An empty result never matches a real hash string, so a missing file shows up as a hash
        ' mismatch in Upload.
        If System.IO.File.Exists(sFileName) = False Then
            Return ""
        End If

        Dim bs As Byte()
        Using fs As New System.IO.FileStream( _
            sFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            'HASHオブジェクトの作成
            Dim hs As System.Security.Cryptography.HashAlgorithm = New CRC32()

            'ハッシュ値を計算する
            bs = hs.ComputeHash(fs)

            'HashAlgorithmを閉じる
            hs.Clear()
        End Using

        'ハッシュ値を16進数の文字列に変換
        Dim result As New System.Text.StringBuilder
        For Each b As Byte In bs
            ' Each byte becomes two lowercase hex digits, e.g. 0x0A gives "0a". Upload compares
            ' the result with the server's string case-sensitively.
            result.Append(b.ToString("x2"))
        Next

        Return result.ToString()
    End Function

End Class
