Option Strict On
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Linq.Expressions

''' <summary>
''' Repository for History
''' </summary>
''' <history></history>
Public Interface IHistoryRepository

    Inherits IRemarkEntityRepository(Of History)

    ''' <summary>
    ''' Returns the distinct IP addresses of all Histories.
    ''' </summary>
    ''' <returns></returns>
    Function ListDistinctIPAddresses() As List(Of String)

End Interface
