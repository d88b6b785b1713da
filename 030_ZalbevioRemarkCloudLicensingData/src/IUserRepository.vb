Option Strict On
Option Explicit On
Imports System
Imports System.Linq.Expressions

''' <summary>
''' Repository for User
''' </summary>
''' <history></history>
Public Interface IUserRepository

    Inherits IRemarkEntityRepository(Of User)

    ''' <summary>
    ''' Return the user matching the one specified or NULL
    ''' </summary>
    ''' <param name="userName">UserName</param>
    ''' <returns></returns>
    Function GetOneByUserName(userName As String) As User
End Interface
