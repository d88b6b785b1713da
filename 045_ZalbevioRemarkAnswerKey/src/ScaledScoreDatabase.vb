<Serializable()> _
Public Class ScaledScoreDatabase

    Public Property Table As String = String.Empty
    Public Property MinFieldPrimary As String = String.Empty
    Public Property MinFieldSecondary As String = String.Empty
    Public Property MaxFieldPrimary As String = String.Empty
    Public Property MaxFieldSecondary As String = String.Empty
    Public Property ScoreField As String = String.Empty
    Public Property ScoreGrade As String = String.Empty
    Public Property Type As Integer = -1
    Public Property ConnectionString As String
    Public Property DataSource As String
    Public Property Catalog As String
    Public Property Name As String
    Public Property Username As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property IsDSNBased As Boolean
    Public Property IsDirectoryBased As Boolean
    Public Property IsConnectionValid As Boolean

    ''' <summary>
    ''' Returns every property to its declared default, except that ConnectionString,
    ''' DataSource, Catalog and Name become String.Empty rather than Nothing as on a new
    ''' instance.
    ''' </summary>
    Public Sub Reset()
        _Type = -1
        _Table = String.Empty
        _Name = String.Empty
        _Catalog = String.Empty
        _ConnectionString = String.Empty
        _DataSource = String.Empty
        _MinFieldPrimary = String.Empty
        _MaxFieldPrimary = String.Empty
        _MinFieldSecondary = String.Empty
        _MaxFieldSecondary = String.Empty
        _ScoreField = String.Empty
        _ScoreGrade = String.Empty
        _Username = String.Empty
        _Password = String.Empty
        _IsDirectoryBased = False
        _IsDSNBased = False
        _IsConnectionValid = False
    End Sub
End Class
