' Stand-in for the EdmsService server, which can't be had. It answers the operations of
' DorviRel.ServiceReference1.EdmsService: uploads are stored under a folder per AGR_NO, the
' master look-ups come from a small tab-separated data file, and the operations nobody calls
' return Nothing.
Imports System.IO
Imports System.ServiceModel
Imports DorviRel
Imports DorviRel.ServiceReference1

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class StubService
    Implements EdmsService

    Private m_StoreFolder As String
    Private m_MasterFile As String
    ''' <summary>Bytes kept so far per stored file; a file not in the map starts over on its next buffer.</summary>
    Private m_Received As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal storeFolder As String, ByVal masterFile As String)
        m_StoreFolder = storeFolder
        m_MasterFile = masterFile
        Directory.CreateDirectory(m_StoreFolder)
    End Sub

    ''' <summary>
    ''' Hosts a StubService on the address with a BasicHttpBinding large enough for 4 MiB buffers.
    ''' </summary>
    Public Shared Function Open(ByVal address As String, ByVal storeFolder As String, ByVal masterFile As String) As ServiceHost
        Dim binding As New BasicHttpBinding()
        binding.MaxReceivedMessageSize = 64 * 1024 * 1024
        binding.MaxBufferSize = 64 * 1024 * 1024
        binding.ReaderQuotas.MaxArrayLength = 64 * 1024 * 1024
        binding.ReaderQuotas.MaxStringContentLength = 64 * 1024 * 1024
        Dim host As New ServiceHost(New StubService(storeFolder, masterFile))
        host.AddServiceEndpoint(GetType(EdmsService), binding, address)
        host.Open()
        Return host
    End Function

    ''' <summary>The folder that holds the files uploaded for an AGR_NO.</summary>
    Public Function AgrFolder(ByVal sAnkenCode As String) As String
        Return Path.Combine(m_StoreFolder, sAnkenCode)
    End Function

    Private Sub Log(ByVal msg As String)
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & msg)
    End Sub

    Public Sub StartUpload(ByVal sAnkenCode As String) Implements EdmsService.StartUpload
        Log("StartUpload " & sAnkenCode)
        Directory.CreateDirectory(AgrFolder(sAnkenCode))
        For Each key As String In m_Received.Keys.ToList()
            If key.StartsWith(AgrFolder(sAnkenCode) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                m_Received.Remove(key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The client sends full-size buffers and no offset, so only the first lTotalSize bytes received
    ''' for the file are kept. The first buffer after StartUpload or a check starts the file over.
    ''' </summary>
    Public Sub UploadFileBuffer(ByVal sAnkenCode As String, ByVal sFile As String, ByVal oBuffer() As Byte, ByVal lTotalSize As Long) Implements EdmsService.UploadFileBuffer
        Dim sPath As String = Path.Combine(AgrFolder(sAnkenCode), Path.GetFileName(sFile))
        Directory.CreateDirectory(AgrFolder(sAnkenCode))
        Dim received As Long = 0
        If Not m_Received.TryGetValue(sPath, received) Then
            File.WriteAllBytes(sPath, New Byte() {})
            Log("UploadFileBuffer " & sAnkenCode & " " & sFile & " (" & lTotalSize & " bytes)")
        End If
        Dim count As Integer = CInt(Math.Max(0, Math.Min(If(oBuffer Is Nothing, 0, oBuffer.Length), lTotalSize - received)))
        If count > 0 Then
            Using fs As New FileStream(sPath, FileMode.Append, FileAccess.Write)
                fs.Write(oBuffer, 0, count)
            End Using
        End If
        m_Received(sPath) = received + count
    End Sub

    Public Function GetFileCheckInfo_CRC32(ByVal sAnkenCode As String, ByVal ZipFileName As String) As FileCheckInfo Implements EdmsService.GetFileCheckInfo_CRC32
        Return GetFileCheckInfo(sAnkenCode, ZipFileName)
    End Function

    ''' <summary>Size and lower-case CRC32 hex of the stored file; a missing file answers size -1.</summary>
    Public Function GetFileCheckInfo(ByVal sAnkenCode As String, ByVal ZipFileName As String) As FileCheckInfo Implements EdmsService.GetFileCheckInfo
        Dim sPath As String = Path.Combine(AgrFolder(sAnkenCode), Path.GetFileName(ZipFileName))
        m_Received.Remove(sPath)
        Dim info As New FileCheckInfo()
        info.ZipFileName = ZipFileName
        info.FileSize = -1
        info.HashCode = ""
        If File.Exists(sPath) Then
            info.FileSize = New FileInfo(sPath).Length
            Using fs As New FileStream(sPath, FileMode.Open, FileAccess.Read)
                Dim hs As New CRC32()
                info.HashCode = String.Concat(hs.ComputeHash(fs).Select(Function(b) b.ToString("x2")))
                hs.Clear()
            End Using
        End If
        Log("GetFileCheckInfo " & sAnkenCode & " " & ZipFileName & " " & info.FileSize & " " & info.HashCode)
        Return info
    End Function

    ''' <summary>Records the EntryData as Store\&lt;AGR_NO&gt;.xml.</summary>
    Public Sub EndUpload(ByVal oEntry As EntryData) Implements EdmsService.EndUpload
        Log("EndUpload " & oEntry.AGR_NO)
        Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(EntryData))
        Using fs As New FileStream(Path.Combine(m_StoreFolder, oEntry.AGR_NO & ".xml"), FileMode.Create)
            xs.Serialize(fs, oEntry)
        End Using
    End Sub

    ''' <summary>Rows of the master data file whose kind and key match.</summary>
    Private Function Rows(ByVal kind As String, ByVal key As String) As List(Of String())
        Dim result As New List(Of String())
        If Not File.Exists(m_MasterFile) Then
            Return result
        End If
        For Each line As String In File.ReadAllLines(m_MasterFile)
            Dim f() As String = line.Split(ControlChars.Tab)
            If Not line.StartsWith("#") AndAlso f.Length >= 3 AndAlso f(0) = kind AndAlso String.Equals(f(1), key, StringComparison.OrdinalIgnoreCase) Then
                result.Add(f)
            End If
        Next
        Return result
    End Function

    Private Shared Function Field(ByVal f() As String, ByVal i As Integer) As String
        Return If(i < f.Length, f(i), "")
    End Function

    Public Function FindEntryDataTbl(ByVal sAnkenCode As String) As EntryData Implements EdmsService.FindEntryDataTbl
        Dim sPath As String = Path.Combine(m_StoreFolder, sAnkenCode & ".xml")
        If File.Exists(sPath) Then
            Using fs As New FileStream(sPath, FileMode.Open, FileAccess.Read)
                Return CType(New System.Xml.Serialization.XmlSerializer(GetType(EntryData)).Deserialize(fs), EntryData)
            End Using
        End If
        For Each f As String() In Rows("Entry", sAnkenCode)
            Return New EntryData With {.AGR_NO = f(1), .MANAGE_NUMBER = Field(f, 2), .STORAGE_PLACE = Field(f, 3),
                .STORAGE_MANAGEPOST = Field(f, 4), .STORAGE_MANAGER = Field(f, 5), .STORAGE_TERM = Field(f, 6),
                .REGISTRANT_NAME = Field(f, 7), .REGISTRANT_MAILADDRESS = Field(f, 8), .REMARK = Field(f, 9)}
        Next
        Return Nothing
    End Function

    Public Function FindMstIndustryType(ByVal sFileName As String) As MstIndustryType Implements EdmsService.FindMstIndustryType
        For Each f As String() In Rows("IndustryType", sFileName)
            Return New MstIndustryType With {.Industry_Type_Id = f(2), .Industry_Type_Name = Field(f, 3)}
        Next
        Return Nothing
    End Function

    Public Function FindMstBureau(ByVal sAnkenCode As String) As MstBureau Implements EdmsService.FindMstBureau
        For Each f As String() In Rows("Bureau", sAnkenCode)
            Return New MstBureau With {.Nm = f(2)}
        Next
        Return Nothing
    End Function

    Public Function FindMstHarbor(ByVal sAnkenCode As String, ByVal sHarborName As String) As MstHarbor Implements EdmsService.FindMstHarbor
        For Each f As String() In Rows("Harbor", sAnkenCode)
            If f(2) = sHarborName Then
                Return New MstHarbor With {.Harbor_Cd = Field(f, 3)}
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>Never Nothing: an AGR_NO without divisions gets an empty array.</summary>
    Public Function FindMstDivisionList(ByVal sAnkenCode As String) As MstDivision() Implements EdmsService.FindMstDivisionList
        Return Rows("Division", sAnkenCode).Select(Function(f) New MstDivision With {.I_Division_Cd = f(2), .Nm = Field(f, 3)}).ToArray()
    End Function

    ' The operations nobody calls answer Nothing.
    Public Function FindMstDivision(ByVal sAnkenCode As String) As MstDivision Implements EdmsService.FindMstDivision
        Return Nothing
    End Function
    Public Function FindContractTbl(ByVal sAnkenCode As String) As ContractTbl Implements EdmsService.FindContractTbl
        Return Nothing
    End Function
    Public Function FindTblContract_lecs(ByVal sAnkenCode As String) As TblContract Implements EdmsService.FindTblContract_lecs
        Return Nothing
    End Function
    Public Function FindTblContract_bucs(ByVal sAnkenCode As String) As TblContract Implements EdmsService.FindTblContract_bucs
        Return Nothing
    End Function
    Public Function FindChgContractTbl(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As ChgContractTbl Implements EdmsService.FindChgContractTbl
        Return Nothing
    End Function
    Public Function FindTblChgContract_lecs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As TblChgContract Implements EdmsService.FindTblChgContract_lecs
        Return Nothing
    End Function
    Public Function FindTblChgContract_bucs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As TblChgContract Implements EdmsService.FindTblChgContract_bucs
        Return Nothing
    End Function
    Public Function GetMelralioIndexData(ByVal sAnkenCode As String) As IndexData Implements EdmsService.GetMelralioIndexData
        Return Nothing
    End Function
    Public Function FindEntryStateTbl(ByVal sAnkenCode As String) As EntryState Implements EdmsService.FindEntryStateTbl
        Return Nothing
    End Function
End Class
