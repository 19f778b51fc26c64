Imports System.Security.Cryptography

''' <summary>
''' CRC-32（IEEE、多項式 0xEDB88320）のハッシュ。結果は上位バイトから４バイト
''' </summary>
Public Class CRC32
    Inherits HashAlgorithm

    ''' <summary>
    ''' The table is built once per process and shared by all instances. Entry n is the CRC of the
    ''' single byte n after eight reflected shift steps.
    ''' </summary>
    Private Shared ReadOnly m_Table() As UInteger = MakeTable()

    Private m_Crc As UInteger

    Public Sub New()
        HashSizeValue = 32
        Initialize()
    End Sub

    Private Shared Function MakeTable() As UInteger()
        Dim table(255) As UInteger
        For n As UInteger = 0 To 255
            Dim c As UInteger = n
            For k As Integer = 0 To 7
                If (c And 1UI) <> 0 Then
                    c = &HEDB88320UI Xor (c >> 1)
                Else
                    c = c >> 1
                End If
            Next
            table(CInt(n)) = c
        Next
        Return table
    End Function

    Public Overrides Sub Initialize()
        ' The register starts at all ones. HashFinal inverts it again.
        m_Crc = &HFFFFFFFFUI
    End Sub

    Protected Overrides Sub HashCore(array() As Byte, ibStart As Integer, cbSize As Integer)
        For i As Integer = ibStart To ibStart + cbSize - 1
            ' Bytes are processed low bit first: the low byte of the register XOR the input byte
            ' selects a table entry, which is XORed into the register shifted right by 8.
            m_Crc = m_Table(CInt((m_Crc Xor array(i)) And &HFFUI)) Xor (m_Crc >> 8)
        Next
    End Sub

    Protected Overrides Function HashFinal() As Byte()
        Dim crc As UInteger = m_Crc Xor &HFFFFFFFFUI
        ' The result is stored high byte first. For the ASCII text "123456789" the standard CRC-32
        ' is CBF43926, giving the bytes CB F4 39 26.
        Return New Byte() {CByte(crc >> 24), CByte((crc >> 16) And &HFFUI), CByte((crc >> 8) And &HFFUI), CByte(crc And &HFFUI)}
    End Function

End Class
