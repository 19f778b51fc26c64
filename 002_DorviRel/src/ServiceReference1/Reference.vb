' Declares a SOAP client for a remote service. The EdmsService interface lists each operation with
' its action URI, and EdmsServiceClient implements every one by passing the same arguments to a
' channel that ClientBase builds from an endpoint. Arguments go out through Channel, and each
' reply is read back into the declared return type, such as ContractTbl or EntryData. Every lookup
' except FindMstIndustryType takes sAnkenCode. The client keeps no state of its own beyond the
' ClientBase channel and does not enforce any order among the upload calls.
Namespace ServiceReference1
    
    ''' <summary>
    ''' Namespace is the empty string and ConfigurationName is ServiceReference1.EdmsService, so a
    ''' configured endpoint must name exactly that contract for the configuration-based constructors
    ''' to find it. Each Action is urn:EdmsService/ plus the operation name, and each ReplyAction
    ''' adds Response. The service dispatches on these strings, so renaming a method without keeping
    ''' its Action breaks the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="", ConfigurationName:="ServiceReference1.EdmsService")>  _
    Public Interface EdmsService
        
        ''' <summary>
        ''' No operation is marked one-way, so every call is request-reply, Subs included. The
        ''' caller blocks until the service answers, and a service fault surfaces as an exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/StartUpload", ReplyAction:="urn:EdmsService/StartUploadResponse")>  _
        Sub StartUpload(ByVal sAnkenCode As String)
        
        ''' <summary>
        ''' Each call carries one whole Byte array together with lTotalSize in a single message. The
        ''' binding's message size limits apply to that one buffer, not to lTotalSize.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/UploadFileBuffer", ReplyAction:="urn:EdmsService/UploadFileBufferResponse")>  _
        Sub UploadFileBuffer(ByVal sAnkenCode As String, ByVal sFile As String, ByVal oBuffer() As Byte, ByVal lTotalSize As Long)
        
        ''' <summary>
        ''' Both check-info operations take the same two strings and return FileCheckInfo. They
        ''' differ only in their Action, so the kind of check is decided on the service side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/GetFileCheckInfo_CRC32", ReplyAction:="urn:EdmsService/GetFileCheckInfo_CRC32Response")>  _
        Function GetFileCheckInfo_CRC32(ByVal sAnkenCode As String, ByVal ZipFileName As String) As FileCheckInfo
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/GetFileCheckInfo", ReplyAction:="urn:EdmsService/GetFileCheckInfoResponse")>  _
        Function GetFileCheckInfo(ByVal sAnkenCode As String, ByVal ZipFileName As String) As FileCheckInfo
        
        ''' <summary>
        ''' Takes an EntryData rather than a code, the same type FindEntryDataTbl returns, so a
        ''' record read from the service can be passed back here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/EndUpload", ReplyAction:="urn:EdmsService/EndUploadResponse")>  _
        Sub EndUpload(ByVal oEntry As EntryData)
        
        ''' <summary>
        ''' Returns ContractTbl, a different type from the TblContract that the _lecs and _bucs
        ''' variants below share. Those two variants differ only in their Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindContractTbl", ReplyAction:="urn:EdmsService/FindContractTblResponse")>  _
        Function FindContractTbl(ByVal sAnkenCode As String) As ContractTbl
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindTblContract_lecs", ReplyAction:="urn:EdmsService/FindTblContract_lecsResponse")>  _
        Function FindTblContract_lecs(ByVal sAnkenCode As String) As TblContract
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindTblContract_bucs", ReplyAction:="urn:EdmsService/FindTblContract_bucsResponse")>  _
        Function FindTblContract_bucs(ByVal sAnkenCode As String) As TblContract
        
        ''' <summary>
        ''' iChangeTimesMax is forwarded unchanged. The client does no range check, so zero or
        ''' negative values reach the service as given.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindChgContractTbl", ReplyAction:="urn:EdmsService/FindChgContractTblResponse")>  _
        Function FindChgContractTbl(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As ChgContractTbl
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindTblChgContract_lecs", ReplyAction:="urn:EdmsService/FindTblChgContract_lecsResponse")>  _
        Function FindTblChgContract_lecs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As TblChgContract
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindTblChgContract_bucs", ReplyAction:="urn:EdmsService/FindTblChgContract_bucsResponse")>  _
        Function FindTblChgContract_bucs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As TblChgContract
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/GetMelralioIndexData", ReplyAction:="urn:EdmsService/GetMelralioIndexDataResponse")>  _
        Function GetMelralioIndexData(ByVal sAnkenCode As String) As IndexData
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindEntryStateTbl", ReplyAction:="urn:EdmsService/FindEntryStateTblResponse")>  _
        Function FindEntryStateTbl(ByVal sAnkenCode As String) As EntryState
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindEntryDataTbl", ReplyAction:="urn:EdmsService/FindEntryDataTblResponse")>  _
        Function FindEntryDataTbl(ByVal sAnkenCode As String) As EntryData
        
        ''' <summary>
        ''' This is the only lookup keyed by a file name instead of sAnkenCode.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindMstIndustryType", ReplyAction:="urn:EdmsService/FindMstIndustryTypeResponse")>  _
        Function FindMstIndustryType(ByVal sFileName As String) As MstIndustryType
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindMstBureau", ReplyAction:="urn:EdmsService/FindMstBureauResponse")>  _
        Function FindMstBureau(ByVal sAnkenCode As String) As MstBureau
        
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindMstDivision", ReplyAction:="urn:EdmsService/FindMstDivisionResponse")>  _
        Function FindMstDivision(ByVal sAnkenCode As String) As MstDivision
        
        ''' <summary>
        ''' Returns an array, while FindMstDivision returns a single MstDivision for the same
        ''' argument.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindMstDivisionList", ReplyAction:="urn:EdmsService/FindMstDivisionListResponse")>  _
        Function FindMstDivisionList(ByVal sAnkenCode As String) As MstDivision()
        
        ''' <summary>
        ''' Both parameters are strings, so swapping sAnkenCode and sHarborName still compiles but
        ''' sends the wrong values to each key.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:EdmsService/FindMstHarbor", ReplyAction:="urn:EdmsService/FindMstHarborResponse")>  _
        Function FindMstHarbor(ByVal sAnkenCode As String, ByVal sHarborName As String) As MstHarbor
        
    End Interface
    
    ''' <summary>
    ''' Channel creation, opening and lifetime belong to ClientBase. An instance should be closed
    ''' after use. After a communication exception its channel is faulted, so it must be aborted
    ''' rather than reused. DebuggerStepThrough makes the debugger step over these forwarding
    ''' methods.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class EdmsServiceClient
        Inherits System.ServiceModel.ClientBase(Of DorviRel.ServiceReference1.EdmsService)
        Implements DorviRel.ServiceReference1.EdmsService
        
        ''' <summary>
        ''' Uses the configured endpoint whose contract matches ConfigurationName. ClientBase throws
        ''' if no such endpoint exists or if more than one does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the configured endpoint by its name, which is needed when several endpoints
        ''' share this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding and behaviors from the named endpoint but replaces its address with
        ''' the remoteAddress string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the EndpointAddress object can also carry identity and
        ''' headers along with the URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration; the binding and address are both supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Every method passes its arguments unchanged to Channel, which ClientBase creates and
        ''' opens on first use. The first call on an instance therefore also pays for opening the
        ''' connection.
        ''' </summary>
        Public Sub StartUpload(ByVal sAnkenCode As String) Implements DorviRel.ServiceReference1.EdmsService.StartUpload
            MyBase.Channel.StartUpload(sAnkenCode)
        End Sub
        
        ''' <summary>
        ''' lTotalSize is a Long, so totals above the Integer range fit, while oBuffer remains
        ''' limited by the message size of one call.
        ''' </summary>
        Public Sub UploadFileBuffer(ByVal sAnkenCode As String, ByVal sFile As String, ByVal oBuffer() As Byte, ByVal lTotalSize As Long) Implements DorviRel.ServiceReference1.EdmsService.UploadFileBuffer
            MyBase.Channel.UploadFileBuffer(sAnkenCode, sFile, oBuffer, lTotalSize)
        End Sub
        
        Public Function GetFileCheckInfo_CRC32(ByVal sAnkenCode As String, ByVal ZipFileName As String) As DorviRel.ServiceReference1.FileCheckInfo Implements DorviRel.ServiceReference1.EdmsService.GetFileCheckInfo_CRC32
            Return MyBase.Channel.GetFileCheckInfo_CRC32(sAnkenCode, ZipFileName)
        End Function
        
        Public Function GetFileCheckInfo(ByVal sAnkenCode As String, ByVal ZipFileName As String) As DorviRel.ServiceReference1.FileCheckInfo Implements DorviRel.ServiceReference1.EdmsService.GetFileCheckInfo
            Return MyBase.Channel.GetFileCheckInfo(sAnkenCode, ZipFileName)
        End Function
        
        ''' <summary>
        ''' The whole EntryData graph is serialized into the request, so every field the caller set
        ''' is sent.
        ''' </summary>
        Public Sub EndUpload(ByVal oEntry As DorviRel.ServiceReference1.EntryData) Implements DorviRel.ServiceReference1.EdmsService.EndUpload
            MyBase.Channel.EndUpload(oEntry)
        End Sub
        
        ''' <summary>
        ''' Returns whatever the service's reply deserializes to. The client adds no caching, so
        ''' repeated calls with the same sAnkenCode each make a round trip.
        ''' </summary>
        Public Function FindContractTbl(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.ContractTbl Implements DorviRel.ServiceReference1.EdmsService.FindContractTbl
            Return MyBase.Channel.FindContractTbl(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' Same argument and return type as FindTblContract_bucs; only the Action selects which one
        ''' runs.
        ''' </summary>
        Public Function FindTblContract_lecs(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.TblContract Implements DorviRel.ServiceReference1.EdmsService.FindTblContract_lecs
            Return MyBase.Channel.FindTblContract_lecs(sAnkenCode)
        End Function
        
        Public Function FindTblContract_bucs(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.TblContract Implements DorviRel.ServiceReference1.EdmsService.FindTblContract_bucs
            Return MyBase.Channel.FindTblContract_bucs(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' Passes sAnkenCode and iChangeTimesMax in contract order. This overload returns
        ''' ChgContractTbl, not the TblChgContract of the next two methods.
        ''' </summary>
        Public Function FindChgContractTbl(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As DorviRel.ServiceReference1.ChgContractTbl Implements DorviRel.ServiceReference1.EdmsService.FindChgContractTbl
            Return MyBase.Channel.FindChgContractTbl(sAnkenCode, iChangeTimesMax)
        End Function
        
        Public Function FindTblChgContract_lecs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As DorviRel.ServiceReference1.TblChgContract Implements DorviRel.ServiceReference1.EdmsService.FindTblChgContract_lecs
            Return MyBase.Channel.FindTblChgContract_lecs(sAnkenCode, iChangeTimesMax)
        End Function
        
        Public Function FindTblChgContract_bucs(ByVal sAnkenCode As String, ByVal iChangeTimesMax As Integer) As DorviRel.ServiceReference1.TblChgContract Implements DorviRel.ServiceReference1.EdmsService.FindTblChgContract_bucs
            Return MyBase.Channel.FindTblChgContract_bucs(sAnkenCode, iChangeTimesMax)
        End Function
        
        Public Function GetMelralioIndexData(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.IndexData Implements DorviRel.ServiceReference1.EdmsService.GetMelralioIndexData
            Return MyBase.Channel.GetMelralioIndexData(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' FindEntryStateTbl and FindEntryDataTbl take the same sAnkenCode but return different
        ''' types, EntryState and EntryData.
        ''' </summary>
        Public Function FindEntryStateTbl(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.EntryState Implements DorviRel.ServiceReference1.EdmsService.FindEntryStateTbl
            Return MyBase.Channel.FindEntryStateTbl(sAnkenCode)
        End Function
        
        Public Function FindEntryDataTbl(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.EntryData Implements DorviRel.ServiceReference1.EdmsService.FindEntryDataTbl
            Return MyBase.Channel.FindEntryDataTbl(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' sFileName is sent as is; the client does not trim or validate it.
        ''' </summary>
        Public Function FindMstIndustryType(ByVal sFileName As String) As DorviRel.ServiceReference1.MstIndustryType Implements DorviRel.ServiceReference1.EdmsService.FindMstIndustryType
            Return MyBase.Channel.FindMstIndustryType(sFileName)
        End Function
        
        Public Function FindMstBureau(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.MstBureau Implements DorviRel.ServiceReference1.EdmsService.FindMstBureau
            Return MyBase.Channel.FindMstBureau(sAnkenCode)
        End Function
        
        Public Function FindMstDivision(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.MstDivision Implements DorviRel.ServiceReference1.EdmsService.FindMstDivision
            Return MyBase.Channel.FindMstDivision(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' Returns the array exactly as deserialized, so callers iterate the result rather than
        ''' reading one record.
        ''' </summary>
        Public Function FindMstDivisionList(ByVal sAnkenCode As String) As DorviRel.ServiceReference1.MstDivision() Implements DorviRel.ServiceReference1.EdmsService.FindMstDivisionList
            Return MyBase.Channel.FindMstDivisionList(sAnkenCode)
        End Function
        
        ''' <summary>
        ''' Arguments go out in declared order, sAnkenCode first and then sHarborName.
        ''' </summary>
        Public Function FindMstHarbor(ByVal sAnkenCode As String, ByVal sHarborName As String) As DorviRel.ServiceReference1.MstHarbor Implements DorviRel.ServiceReference1.EdmsService.FindMstHarbor
            Return MyBase.Channel.FindMstHarbor(sAnkenCode, sHarborName)
        End Function
    End Class
End Namespace
