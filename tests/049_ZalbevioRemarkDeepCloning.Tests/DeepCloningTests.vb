Imports System.Reflection

Public Class DeepCloningTests

    ''' <summary>
    ''' A cloneable type whose DeepClone forgets Child, as a new property left out of DeepClone would be.
    ''' </summary>
    Public Class Node
        Implements IDeepCloneable(Of Node)

        Public Property Name As String
        Public Property Child As Node
        Public ReadOnly Property Depth As Integer

        Public Function DeepClone() As Node Implements IDeepCloneable(Of Node).DeepClone
            Return New Node With {.Name = Name}
        End Function
    End Class

    <Fact>
    Public Sub InvariantNamesTheWritablePropertiesDeepCloneLeavesOut()
        Dim invariant As New DeepCloneInvariant(Of Node)({"Name"})
        invariant.Enforce()

        Dim message = CStr(invariant.GetType().GetMethod("CreateErrorMessage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(invariant, Nothing))
        Assert.Contains("Node.DeepClone does not copy over the following properties: Child.", message)
    End Sub

End Class
