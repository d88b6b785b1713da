' Lists the SQL Server instances reported by SqlDataSourceEnumerator as a single delimited string.
' Each row becomes "ServerName\InstanceName", or just ServerName when the instance name is empty.
' Any failure is rethrown wrapped in a new Exception that has an empty message, with the original
' error as its inner exception.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

<ComClass(SQLServers.ClassId, SQLServers.InterfaceId, SQLServers.EventsId)> _
Public Class SQLServers

#Region "COM GUIDs"
    Public Const ClassId As String = "6373AABA-AB58-4EC9-B0C4-4D76EE381BF1"
    Public Const InterfaceId As String = "8CD660A5-5192-45B2-9E00-61CD5CB1FCB9"
    Public Const EventsId As String = "121FFA90-28E8-4F5D-8733-581D4FEF72D8"
#End Region

    ''' <summary>
    ''' Enumerates SQL servers installed on the machine or available on the network
    ''' including SQL LocalDB instances 
    ''' Returns a tab delimited string of server names
    ''' </summary>
    Public Function Enumerate(Optional ByVal sDelimiter As String = Chr(9)) As String
        Try
            Dim dtList As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()
            Dim sBuilder As New Text.StringBuilder()
            For Each dtRow As DataRow In dtList.Rows
                ' The delimiter goes before every entry except the first, so there is no trailing
                ' delimiter. Example: two rows give "A<tab>B\X".
                If (sBuilder.Length > 0) Then
                    sBuilder.Append(sDelimiter)
                End If
                If dtRow("InstanceName").ToString().Length > 0 Then
                    sBuilder.Append(dtRow("ServerName").ToString() & "\" & dtRow("InstanceName").ToString())
                Else
                    sBuilder.Append(dtRow("ServerName").ToString())
                End If
            Next
            Return sBuilder.ToString()
        Catch ex As Exception
            ' Callers must read InnerException to get the actual cause.
            Throw New Exception(String.Empty, ex)
        End Try
    End Function

End Class
