Option Strict On
Option Explicit On
Imports System
Imports System.Linq.Expressions

''' <summary>
''' Repository for Update
''' </summary>
''' <history></history>
Public Interface IUpdateRepository

    Inherits IRemarkEntityRepository(Of Update)

    Function GetOneByFileName(fileName As String) As Update

End Interface
