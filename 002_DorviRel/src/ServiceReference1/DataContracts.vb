Imports System.Runtime.Serialization

' The data-contract part of the service reference: the types EdmsService passes, with the members
' the programs read. The fixed Namespace lets a server built on these same classes agree with the
' client. EntryData is also written into schedule.xml by XmlSerializer (ScheduleList).
Namespace ServiceReference1
    ''' <summary>
    '''     EntryData（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="EntryData", [Namespace]:="urn:EdmsService")>
    Public Class EntryData
        <DataMember()> Public Property AGR_NO As String
        <DataMember()> Public Property MANAGE_NUMBER As String
        <DataMember()> Public Property STORAGE_PLACE As String
        <DataMember()> Public Property STORAGE_MANAGEPOST As String
        <DataMember()> Public Property STORAGE_MANAGER As String
        <DataMember()> Public Property STORAGE_TERM As String
        <DataMember()> Public Property REGISTRANT_NAME As String
        <DataMember()> Public Property REGISTRANT_MAILADDRESS As String
        <DataMember()> Public Property REMARK As String
    End Class

    ''' <summary>
    '''     FileCheckInfo（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="FileCheckInfo", [Namespace]:="urn:EdmsService")>
    Public Class FileCheckInfo
        <DataMember()> Public Property ZipFileName As String
        <DataMember()> Public Property FileSize As Long
        <DataMember()> Public Property HashCode As String
    End Class

    ''' <summary>
    '''     MstIndustryType（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="MstIndustryType", [Namespace]:="urn:EdmsService")>
    Public Class MstIndustryType
        <DataMember()> Public Property Industry_Type_Id As String
        <DataMember()> Public Property Industry_Type_Name As String
    End Class

    ''' <summary>
    '''     MstBureau（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="MstBureau", [Namespace]:="urn:EdmsService")>
    Public Class MstBureau
        <DataMember()> Public Property Nm As String
    End Class

    ''' <summary>
    '''     MstHarbor（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="MstHarbor", [Namespace]:="urn:EdmsService")>
    Public Class MstHarbor
        <DataMember()> Public Property Harbor_Cd As String
    End Class

    ''' <summary>
    '''     MstDivision（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="MstDivision", [Namespace]:="urn:EdmsService")>
    Public Class MstDivision
        <DataMember()> Public Property I_Division_Cd As String
        <DataMember()> Public Property Nm As String
    End Class

    ''' <summary>
    '''     ContractTbl（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="ContractTbl", [Namespace]:="urn:EdmsService")>
    Public Class ContractTbl
    End Class

    ''' <summary>
    '''     TblContract（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="TblContract", [Namespace]:="urn:EdmsService")>
    Public Class TblContract
    End Class

    ''' <summary>
    '''     ChgContractTbl（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="ChgContractTbl", [Namespace]:="urn:EdmsService")>
    Public Class ChgContractTbl
    End Class

    ''' <summary>
    '''     TblChgContract（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="TblChgContract", [Namespace]:="urn:EdmsService")>
    Public Class TblChgContract
    End Class

    ''' <summary>
    '''     IndexData（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="IndexData", [Namespace]:="urn:EdmsService")>
    Public Class IndexData
    End Class

    ''' <summary>
    '''     EntryState（サービスのデータ）
    ''' </summary>
    <DataContract(Name:="EntryState", [Namespace]:="urn:EdmsService")>
    Public Class EntryState
    End Class

End Namespace
