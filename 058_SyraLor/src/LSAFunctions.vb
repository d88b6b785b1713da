' Declares the Windows LSA policy calls and the structures they marshal, used to open a local
' security policy, resolve an account name to a SID and grant that SID account rights.
' LsaOpenPolicy yields the handle that LsaAddAccountRights needs and that LsaClose releases, while
' FreeSid and IsValidSid act on SID pointers.
Option Strict On
Option Explicit On
#Region "Imports statements"
Imports System.ServiceProcess
#End Region

Module LSAFunctions

#Region "Enums"
    ''' <summary>
    ''' Access masks for LsaOpenPolicy; each value is a single bit, so several are combined with Or
    ''' into DesiredAccess.
    ''' </summary>
    Friend Enum LSAAccessPolicy As Long
        POLICY_VIEW_LOCAL_INFORMATION = &H1
        POLICY_VIEW_AUDIT_INFORMATION = &H2
        POLICY_GET_PRIVATE_INFORMATION = &H4
        POLICY_TRUST_ADMIN = &H8
        POLICY_CREATE_ACCOUNT = &H10
        POLICY_CREATE_SECRET = &H20
        POLICY_CREATE_PRIVILEGE = &H40
        POLICY_SET_DEFAULT_QUOTA_LIMITS = &H80
        POLICY_SET_AUDIT_REQUIREMENTS = &H100
        POLICY_AUDIT_LOG_ADMIN = &H200
        POLICY_SERVER_ADMIN = &H400
        POLICY_LOOKUP_NAMES = &H800
        POLICY_NOTIFICATION = &H1000
    End Enum
#End Region

#Region "Structures"
    Friend Structure LSA_OBJECT_ATTRIBUTES
        Public Length As Integer
        Public RootDirectory As IntPtr
        Public ObjectName As LSA_UNICODE_STRING
        Public Attributes As UInteger
        Public SecurityDescriptor As IntPtr
        Public SecurityQualityOfService As IntPtr
    End Structure

    ''' <summary>
    ''' Length and MaximumLength count bytes, not characters, so a five-character Unicode string has
    ''' Length 10; Buffer points to unmanaged text.
    ''' </summary>
    Friend Structure LSA_UNICODE_STRING
        Public Length As UShort
        Public MaximumLength As UShort
        Public Buffer As IntPtr
    End Structure
#End Region

#Region "Function Declarations"
    ''' <summary>
    ''' Returns an NTSTATUS code rather than a Boolean, where zero means success.
    ''' </summary>
    Friend Declare Auto Function LsaOpenPolicy Lib "advapi32.dll" (ByRef SystemName As LSA_UNICODE_STRING, _
    ByRef ObjectAttributes As LSA_OBJECT_ATTRIBUTES, _
    ByVal DesiredAccess As Integer, _
    ByRef PolicyHandle As IntPtr) _
    As UInt32

    Friend Declare Auto Function LsaAddAccountRights Lib "advapi32.dll" (ByVal PolicyHandle As IntPtr, _
    ByVal AccountSid As IntPtr, _
    ByVal UserRights() As LSA_UNICODE_STRING, _
    ByVal CountOfRights As Integer) _
    As UInt32

    Friend Declare Auto Sub FreeSid Lib "advapi32.dll" (ByVal pSid As IntPtr)
    ''' <summary>
    ''' cbsid and cbdomainLength are passed ByRef so the call can report the sizes it needs when the
    ''' supplied buffers are too small.
    ''' </summary>
    Friend Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal lpSystemName As String, _
    ByVal lpAccountName As String, _
    ByVal psid As IntPtr, _
    ByRef cbsid As Integer, _
    ByVal domainName As System.Text.StringBuilder, _
    ByRef cbdomainLength As Integer, _
    ByRef use As Integer) _
    As Boolean

    Friend Declare Auto Function IsValidSid Lib "advapi32.dll" (ByVal pSid As IntPtr) As Boolean
    Friend Declare Auto Function LsaClose Lib "advapi32.dll" (ByVal ObjectHandle As IntPtr) As Long
#End Region
End Module
