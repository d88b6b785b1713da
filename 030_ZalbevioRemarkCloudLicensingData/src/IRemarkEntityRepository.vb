Option Strict On
Option Explicit On
Imports System
Imports System.Linq.Expressions
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Represents a mechanism that is used to save, delete, and retrieve domain objects.
''' </summary>
''' <typeparam name="T">The type of entity that this repository is responsible for.</typeparam>
''' <remarks></remarks>
''' <history></history>
Public Interface IRemarkEntityRepository(Of T As {RemarkEntityBase, New})

    Inherits IDisposable

    ''' <summary>
    ''' Retrieves an object of type T, based on the input query expression
    ''' </summary>
    ''' <param name="where">The query expression to query by.</param>
    ''' <returns>An object of type T.</returns>
    ''' <remarks></remarks>
    Function [Get](where As Expression(Of Func(Of T, Boolean))) As T

    ''' <summary>
    ''' Returns a specific object uniquely identified by the ID parameter provided.
    ''' </summary>
    ''' <param name="ID">GUID</param>
    ''' <returns>An instance of type T</returns>
    ''' <remarks>An exact match needs to be provided (no null arguments allowed)</remarks>
    ''' <history></history>
    Function GetOneByID(ID As Guid) As T

    ''' <summary>
    ''' Provides a mechanism to explicitly build an IQueryable mechanism that any external parties can use to 
    ''' dynamically and confidently build/refine their query expression without actually executing the query
    ''' against the repository.
    ''' </summary>
    ''' <param name="where">
    ''' A predicate / lambda expression intended for filtering the objects in the repository.  If you are developing
    ''' a repository and you want to VALIDATE the input expression against the inner workings of your repository,
    ''' you can use this code snippet to cause the query to fully generate and run against the data store with no
    ''' results (and potential faults) to force the expression's validation without returning results:
    '''
    '''       ' Build the IQueryable
    '''       Dim query As IQueryable(Of T) = ...
    '''
    '''       ' Test the IQueryable to see if it generates correctly
    '''       If ValidateAgainstRepository Then query.Take(0).ToList 
    ''' </param>
    ''' <param name="orderBy">[Optional] Sorting instructions to apply to the results.</param>
    ''' <param name="skip">[Optional] Indicates results retrieval paging (skipping records).</param>
    ''' <param name="take">[Optional] Indicates results retrieval paging (taking records).</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Function Query(Optional where As Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional orderBy As List(Of OrderBySpec(Of T)) = Nothing,
                   Optional skip As Integer = -1,
                   Optional take As Integer = -1) As IQueryable(Of T)

    ''' <summary>
    ''' Retrieves a list of all available objects of type T, assumes no order to the results.
    ''' </summary>
    ''' <returns>A list of available objects of type T.</returns>
    ''' 
    Function List(Optional where As Expression(Of Func(Of T, Boolean)) = Nothing,
                  Optional orderBy As List(Of OrderBySpec(Of T)) = Nothing,
                  Optional skip As Integer = -1,
                  Optional take As Integer = -1) As IList(Of T)

    ''' <summary>
    ''' Retrieves a dictionary of all available objects of type T, assumes no order to the results.
    ''' </summary>
    ''' <returns></returns>
    ''' 
    Function Dictionary(Optional where As Expression(Of Func(Of T, Boolean)) = Nothing,
                  Optional orderBy As List(Of OrderBySpec(Of T)) = Nothing,
                  Optional skip As Integer = -1,
                  Optional take As Integer = -1) As IDictionary(Of Guid, T)

    ''' <summary>
    ''' Saves (inserts if the item does not exist, updates if it does) a list of objects of type T 
    ''' as one transaction.
    ''' </summary>
    ''' <param name="entities">A list of objects of type T</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Sub Save(entities As List(Of T))

    ''' <summary>
    ''' Saves (inserts if the item does not exist, updates if it does) the specific object of type T.
    ''' </summary>
    ''' <param name="entity">An object of type T</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Sub Save(entity As T)

    ''' <summary>
    ''' Deletes a specific object of type T from the repository.
    ''' </summary>
    ''' <param name="entity">An object of type T</param>
    ''' <remarks>This repository relies on the provider to implement physical removal or logical removal.</remarks>
    ''' <history></history>
    Sub Delete(entity As T)

    ''' <summary>
    '''  Deletes a specific object uniquely identified by the ID parameter provided.
    ''' </summary>
    ''' <param name="ID">GUID</param>
    ''' <remarks>This repository relies on the provider to implement physical removal or logical removal.</remarks>
    ''' <history></history>
    Sub Delete(ID As Guid)

    ''' <summary>
    ''' Deletes a list of objects of type T from the repository as one transaction.
    ''' </summary>
    ''' <param name="entities">An IList of objects of type T</param>
    ''' <remarks>This repository relies on the provider to implement physical removal or logical removal.</remarks>
    ''' <history></history>
    Sub Delete(entities As IList(Of T))

    ''' <summary>
    ''' Gets the total number of objects of type T or the total number
    ''' of objects of type T that match a particular query.
    ''' </summary>
    ''' <param name="where">[Optional] If specified, the query to compute the count for</param>
    ''' <returns>The number of elements that match the count operation</returns>
    ''' <history></history>
    Function Count(Optional where As Expression(Of Func(Of T, Boolean)) = Nothing) As Long

    ''' <summary>
    ''' Does an object of type T exist in the data store that matches the passed-in query?
    ''' </summary>
    ''' <param name="where">A lambda expression or null (Nothing in VB.NET) if only testing for existence.</param>
    ''' <returns>True if an object of type T matches, FALSE otherwise.</returns>
    ''' <history></history>
    Function Exists(where As Expression(Of Func(Of T, Boolean))) As Boolean

End Interface
