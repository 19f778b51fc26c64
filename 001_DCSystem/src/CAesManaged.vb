Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports DorviRel

''' <summary>
''' 暗号機能管理クラス
''' </summary>
Public Class CAesManaged
    ''' <summary>
    ''' Keyデータ
    ''' </summary>
    Private m_BytesKey() As Byte

    ''' <summary>
    ''' 初期化ベクターデータ
    ''' </summary>
    Private m_BytesIV() As Byte

    ''' <summary>
    ''' Read only Keyデータ
    ''' </summary>
    Public ReadOnly Property BytesKey As Byte()
        Get
            Return Me.m_BytesKey
        End Get
    End Property

    ''' <summary>
    ''' 初期化ベクター
    ''' </summary>
    Public Property BytesIV As Byte()
        Get
            ' Nothing until GenerateIV runs or a caller assigns it. EncryptStringToBytes,
            ' DecryptStringFromBytes and both save methods read it, so one of those must happen
            ' first, and decryption needs the same IV that encryption used.
            Return Me.m_BytesIV
        End Get
        Set(ByVal value As Byte())
            ' To decrypt data saved by setPrivateKey or setPrivateKeyZip, assign here the 16 bytes
            ' stored ahead of the ciphertext.
            Me.m_BytesIV = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Only the key is loaded at construction, not the IV, so call GenerateIV or set BytesIV
        ' before encrypting.
        Me.Init()
    End Sub

    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    Private Sub Init()
        ' A failure is only logged, so the object is still built with m_BytesKey left as Nothing,
        ' and later encrypt or decrypt calls then fail when they assign the key.
        Try
            ' キーの取得
            Me.m_BytesKey = getBytesKey()

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' 初期化ベクター生成
    ''' </summary>
    ''' <returns>初期化ベクター</returns>
    Public Function GenerateIV() As Byte()
        Using aesAlg As New AesManaged()
            ' Each call produces a fresh random IV; AES uses a 128-bit block, so the IV is 16
            ' bytes.
            aesAlg.GenerateIV()
            ' The IV is kept in the field so that the following EncryptStringToBytes and
            ' setPrivateKey or setPrivateKeyZip calls use and store this same IV.
            Me.m_BytesIV = aesAlg.IV

            Return aesAlg.IV
        End Using
    End Function

    ''' <summary>
    ''' キーデータの取得
    ''' </summary>
    ''' <returns>キーデータ</returns>
    ''' <remarks>キーは1つに決定するためアプリケーションに埋め込む</remarks>
    Private Function getBytesKey() As Byte()
        ' The embedded Base64 key is decoded only on the first call and cached afterwards, so
        ' every instance ends up with the same key value.
        If IsNothing(Me.m_BytesKey) Then
            Me.m_BytesKey = System.Convert.FromBase64String("AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA=")
        End If
        Return Me.m_BytesKey
    End Function

    ''' <summary>
    ''' 秘密鍵の保存
    ''' </summary>
    ''' <param name="encrypted">暗号化されたバイナリデータ</param>
    ''' <param name="sourceDirectory">保存先のディレクトリパス</param>
    ''' <returns>true : 保存成功  /  false : 保存失敗</returns>
    Public Function setPrivateKey(encrypted As Byte(), sourceDirectory As String) As Boolean
        ' When encrypted is Nothing, nothing is written and True is still returned. Otherwise the
        ' IV is written first, so m_BytesIV must be set or the write throws and False is returned.
        If False = IsNothing(encrypted) Then
            ' FileMode.Create replaces any existing certificate file in the directory. The layout
            ' is IV then ciphertext, so 16 + 32 bytes gives a 48-byte file.
            Try
                ' Create file to write to. 
                Using fs As New System.IO.FileStream(sourceDirectory + "\certificate", FileMode.Create, FileAccess.Write)

                    ' 初期ベクターを１６バイト書き込む
                    fs.Write(Me.m_BytesIV, 0, Me.m_BytesIV.Length)

                    ' 暗号化したバイナリデータを書き込む、
                    fs.Write(encrypted, 0, encrypted.Length)

                    ' 終わったらバッファをクローズします
                End Using
            Catch ex As Exception
                CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.Message)
                ' 保存失敗
                Return False
            End Try
        End If

        ' 保存成功
        Return True
    End Function

    ''' <summary>
    ''' Stores the IV and ciphertext in the comment of an existing zip archive rather than in a
    ''' separate file. The constructor opens the archive, so a missing file raises an error that is
    ''' logged and returned as False. With Nothing as encrypted, the archive is untouched and True
    ''' is returned.
    ''' </summary>
    Public Function setPrivateKeyZip(encrypted As Byte(), dest_file_name As String) As Boolean

        If False = IsNothing(encrypted) Then
            Try
                Using zipFile As ICSharpCode.SharpZipLib.Zip.ZipFile = New ICSharpCode.SharpZipLib.Zip.ZipFile(dest_file_name)
                    If Not zipFile Is Nothing Then
                        ' BeginUpdate and CommitUpdate bracket the change; without CommitUpdate
                        ' the new comment is not written to the archive.
                        zipFile.BeginUpdate()

                        ' バイナリを文字列(base64)に変換し、zipコメント部に格納する
                        Dim strBase64 As String = System.Convert.ToBase64String(CombineByteArrays(Me.m_BytesIV, encrypted))
                        ' Base64 turns every 3 bytes into 4 characters, so a 16-byte IV plus 32
                        ' bytes of ciphertext (48 bytes) becomes a 64-character comment. A reader
                        ' must decode it and split off the first 16 bytes as the IV.
                        zipFile.SetComment(strBase64)

                        zipFile.CommitUpdate()
                    End If
                End Using

            Catch ex As Exception
                CLog.WriteLine(CLog.Level.ERR_CRITICAL, ex.Message)
                ' 保存失敗
                Return False
            End Try
        End If

        ' 保存成功
        Return True
    End Function

    ''' <summary>
    ''' 直列に2つのバイナリデータをくっつける
    ''' </summary>
    ''' <param name="firstArray">前に入れるデータ</param>
    ''' <param name="secondArray">後ろに入れるデータ</param>
    ''' <returns>直列で2つをくっつけたバイナリデータ</returns>
    Private Function CombineByteArrays(firstArray As Byte(), secondArray As Byte()) As Byte()
        ' VB array declarations give the last index, hence the minus 1: with 16 and 32 bytes the
        ' bound is 47, a 48-element array. Neither argument may be Nothing.
        Dim toReturn(firstArray.Length + secondArray.Length - 1) As Byte
        System.Array.Copy(firstArray, toReturn, firstArray.Length)
        ' The second array starts right after the first, at index 16 in that example.
        System.Array.Copy(secondArray, 0, toReturn, firstArray.Length, secondArray.Length)
        Return toReturn
    End Function

    ''' <summary>
    ''' 文字列の暗号化～バイナリデータへ
    ''' </summary>
    ''' <param name="plainText">暗号化する対象の文字列</param>
    ''' <returns>暗号化したバイナリデータ</returns>
    Public Function EncryptStringToBytes(plainText As String) As Byte()
        ' Empty or Nothing input is logged and returns Nothing rather than an empty array.
        If String.IsNullOrEmpty(plainText) Then
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, "plainText is empty.")
            Return Nothing
        End If

        ' AesManaged オブジェクトを作成する。
        ' using ブロックを抜けるときに Dispose() は自動的に呼ばれる。
        Using aesAlg As New AesManaged()
            ' Key(秘密鍵)とIV(初期ベクトル)を指定する。
            aesAlg.Key = Me.m_BytesKey
            ' Both values must be set before CreateEncryptor; m_BytesIV holds whatever GenerateIV
            ' or the BytesIV setter last stored.
            aesAlg.IV = Me.m_BytesIV

            ' 暗号化オブジェクトを作成する。
            Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV)
                Using msEncrypt As New MemoryStream()
                    Using csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
                        ' Disposing the StreamWriter flushes it and closes the CryptoStream, which
                        ' writes the final padded block, so msEncrypt must be read only after this
                        ' block ends. With the default PKCS7 padding the output is a multiple of
                        ' 16 bytes: 5 UTF-8 bytes encrypt to 16, and 16 bytes to 32.
                        Using swEncrypt As New StreamWriter(csEncrypt)
                            '引数の plainText の内容をストリームに書き込む。
                            swEncrypt.Write(plainText)
                        End Using

                        ' 暗号化したバイナリデータを取得する。
                        Dim encrypted As Byte() = msEncrypt.ToArray()

                        ' ToArray works even though the MemoryStream was closed above, and
                        ' returning from inside the Using blocks disposes the remaining objects on
                        ' exit.
                        Return encrypted
                    End Using
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' バイナリデータの復号化～文字列へ
    ''' </summary>
    ''' <param name="cipherText">復号化する対象のバイナリデータ</param>
    ''' <returns>復号化した文字列</returns>
    Public Function DecryptStringFromBytes(cipherText As Byte()) As String
        ' Nothing or empty input yields an empty string here, whereas EncryptStringToBytes yields
        ' Nothing for empty input.
        If cipherText Is Nothing OrElse cipherText.Length <= 0 Then
            CLog.WriteLine(CLog.Level.ERR_CRITICAL, "cipherText is empty.")
            Return ""
        End If

        Dim plaintext As String = Nothing

        ' AesManaged オブジェクトを作成する。
        ' using ブロックを抜けるときに Dispose() は自動的に呼ばれる。
        Using aesAlg As New AesManaged()
            ' Key(秘密鍵)とIV(初期ベクトル)を指定する。
            aesAlg.Key = Me.m_BytesKey
            ' Key and IV must match those used to encrypt. A wrong IV garbles only the first
            ' block; a wrong key usually fails during padding removal with a
            ' CryptographicException that is not caught here.
            aesAlg.IV = Me.m_BytesIV

            ' 復号化オブジェクトを作成する。
            Dim decryptor As ICryptoTransform = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV)

            Using msDecrypt As New MemoryStream(cipherText)
                Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                    ' StreamReader decodes as UTF-8 by default, matching the StreamWriter used in
                    ' EncryptStringToBytes, and ReadToEnd pulls every block through the decryptor.
                    Using srDecrypt As New StreamReader(csDecrypt)
                        '復号化したデータを文字列データとする
                        plaintext = srDecrypt.ReadToEnd()

                        Return plaintext
                    End Using
                End Using
            End Using
        End Using
    End Function

End Class
