Option Strict On
Option Explicit On
Imports System
Imports System.Linq.Expressions

''' <summary>
''' Repository for Authorization
''' </summary>
''' <history></history>
Public Interface IAuthorizationRepository
    Inherits IRemarkEntityRepository(Of Authorization)

    ''' <summary>
    ''' Returns one matching Authorization, if any, given credentials
    ''' </summary>
    ''' <param name="clientID">ClientID of Application</param>
    ''' <param name="userID">User GUID</param>
    ''' <param name="grantType">Grant type</param>
    ''' <returns>Matching authorization</returns>
    Function GetAuthorization(clientID As String, userID As System.Guid, grantType As String) As Authorization

End Interface
