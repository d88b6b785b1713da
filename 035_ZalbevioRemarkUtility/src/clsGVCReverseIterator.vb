Option Strict On
Option Infer On

''' <summary>
''' An iterator to walk backwards through an enumerable collection.
''' </summary>
''' <remarks>
''' The constructor walks the items of the collection and adds them, most recent item first,
''' to the internal ArrayList. Then we can just iterate through its entire list when asked.
''' </remarks>
Public Class clsGVCReverseIterator
    Implements IEnumerable

    Private oItems As New ArrayList
    Private oGetEnum As New Object 'object used as a point of synchronization

    ''' <summary>
    ''' Copies the items once, so later changes to the source are not seen. Inserting each item
    ''' at the front reverses the order: A, B, C is stored as C, B, A. A null collection throws.
    ''' </summary>
    Public Sub New(ByVal oCollection As IEnumerable)
        For Each oItem As Object In oCollection
            oItems.Insert(0, oItem)
        Next
    End Sub

    ''' <summary>
    ''' An enumerator to walk the items of the ArrayList instance
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        'synchronisation prevents returned enumerators from tampering with each other
        SyncLock oGetEnum
            Return oItems.GetEnumerator()
        End SyncLock
    End Function
End Class
