''' <summary>
''' Pairs a key string with a product, held both by ID and by reference, and a flag that starts
''' False.
''' </summary>
<Serializable>
Public Class LicenseKey
    Inherits RemarkEntityBase

    Public Sub New()
        Product = Nothing
        IsAssigned = False
    End Sub

    Public Overridable Property ProductID As Guid

    Public Overridable Property Product As Product

    Public Overridable Property LicenseKey As String

    Public Overridable Property IsAssigned As Boolean

End Class
