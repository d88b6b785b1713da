Option Strict On
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Linq.Expressions

''' <summary>
''' Repository for fetching GeoLocation instances from the system.
''' </summary>
Public Interface IGeoLocationRepository
    Inherits IRemarkEntityRepository(Of GeoLocation)


    ''' <summary>
    ''' Returns a specific object with the IPAddress provided.
    ''' </summary>
    ''' <param name="IPAddress">IP address - i.e. 127.0.0.1</param>
    ''' <returns>An instance of type GeoLocation</returns>
    ''' <remarks>An exact match needs to be provided (no wildcards allowed)</remarks>
    ''' <history></history>
    Function GetOneByIPAddress(IPAddress As String) As GeoLocation

    ''' <summary>
    ''' Returns a dictionary of objects keyed by IP address.
    ''' </summary>
    ''' <returns>An instance of type System.Collections.Generic.Dictionary(Of String, GeoLocation)</returns>
    Function DictionaryByIPAddress() As Dictionary(Of String, GeoLocation)

End Interface
