''' <summary>
''' Holds the settings that locate a scaled score table in an external database: how to connect,
''' which table to read, and which columns hold the primary and secondary minimum and maximum
''' bounds, the score and the grade. Two parallel sets of constants name each setting, one as keys
''' in the KEY=VALUE settings string and one as attributes of the XML element, listed in the same
''' order so each key lines up with its XML name. Other code reads those keys or attributes and
''' fills the public properties. Reset clears an instance so it can be filled again. The
''' Serializable attribute lets .NET serialization copy every property value, the password included.
''' </summary>
<Serializable()> _
Public Class ScaledScoreDatabase

    ' Keys of the KEY=VALUE scaled score settings string (ScaledScore.FromString)...
    Public Const DatabaseName As String = "ScaledScoreDBName"
    Public Const CatalogName As String = "ScaledScoreDBCatalog"
    Public Const TableName As String = "ScaledScoreDBTable"
    Public Const MinimumFieldPrimary As String = "ScaledScoreDBMinFieldPrimary"
    Public Const MaximumFieldPrimary As String = "ScaledScoreDBMaxFieldPrimary"
    Public Const MinimumFieldSecondary As String = "ScaledScoreDBMinFieldSecondary"
    Public Const MaximumFieldSecondary As String = "ScaledScoreDBMaxFieldSecondary"
    Public Const ScoreFieldName As String = "ScaledScoreDBScoreField"
    Public Const ScoreGradeFieldName As String = "ScaledScoreDBScoreGrade"
    Public Const TypeName As String = "ScaledScoreDBType"
    Public Const IsDSNBasedName As String = "ScaledScoreDBDSNBased"
    Public Const IsDirectoryBasedName As String = "ScaledScoreDBDirectoryBased"
    Public Const DataSourceName As String = "ScaledScoreDBDSNName"
    Public Const UserNameName As String = "ScaledScoreDBUser"
    Public Const PasswordName As String = "ScaledScoreDBPassword"
    Public Const ConnectionStringName As String = "ScaledScoreDBConnect"
    Public Const IsUnicodeName As String = "ScaledScoreDBIsUnicode"
    ' Attribute names of the ScaledScores element (ScaledScore.ExportXML/ImportXML)...
    Public Const DatabaseNameXML As String = "Database"
    Public Const CatalogNameXML As String = "Catalog"
    Public Const TableNameXML As String = "Table"
    Public Const MinimumFieldPrimaryXML As String = "MinimumFieldPrimary"
    Public Const MaximumFieldPrimaryXML As String = "MaximumFieldPrimary"
    Public Const MinimumFieldSecondaryXML As String = "MinimumFieldSecondary"
    Public Const MaximumFieldSecondaryXML As String = "MaximumFieldSecondary"
    Public Const ScoreFieldNameXML As String = "ScoreField"
    Public Const ScoreGradeFieldNameXML As String = "ScoreGrade"
    Public Const TypeNameXML As String = "Type"
    Public Const IsDSNBasedNameXML As String = "IsDSNBased"
    Public Const IsDirectoryBasedNameXML As String = "IsDirectoryBased"
    Public Const DataSourceNameXML As String = "DataSource"
    Public Const UserNameNameXML As String = "UserName"
    Public Const PasswordNameXML As String = "Password"
    Public Const ConnectionStringNameXML As String = "ConnectionString"
    Public Const IsUnicodeNameXML As String = "IsUnicode"

    ''' <summary>
    ''' Table, the field names, Username and Password start as String.Empty, but ConnectionString,
    ''' DataSource, Catalog and Name start as Nothing, so code reading a new instance must handle
    ''' both empty and Nothing.
    ''' </summary>
    Public Property Table As String = String.Empty
    Public Property MinFieldPrimary As String = String.Empty
    Public Property MinFieldSecondary As String = String.Empty
    Public Property MaxFieldPrimary As String = String.Empty
    Public Property MaxFieldSecondary As String = String.Empty
    Public Property ScoreField As String = String.Empty
    Public Property ScoreGrade As String = String.Empty
    ''' <summary>
    ''' Both a new instance and Reset set Type to -1, so -1 means that neither the settings string
    ''' nor the XML has supplied a Type.
    ''' </summary>
    Public Property Type As Integer = -1
    Public Property ConnectionString As String
    Public Property DataSource As String
    Public Property Catalog As String
    Public Property Name As String
    Public Property Username As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property IsDSNBased As Boolean
    Public Property IsDirectoryBased As Boolean
    ''' <summary>
    ''' No settings key or XML attribute constant above corresponds to IsConnectionValid.
    ''' </summary>
    Public Property IsConnectionValid As Boolean

    ''' <summary>
    ''' Returns every property to its declared default, except that ConnectionString,
    ''' DataSource, Catalog and Name become String.Empty rather than Nothing as on a new
    ''' instance.
    ''' </summary>
    Public Sub Reset()
        ' These are the backing fields VB creates for the auto-implemented properties, so
        ' assigning them has the same effect as assigning the properties.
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
