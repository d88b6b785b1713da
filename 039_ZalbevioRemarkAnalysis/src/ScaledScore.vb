Option Explicit On

Imports System
Imports System.Globalization
Imports Zalbevio.Remark.Security
Imports Microsoft.VisualBasic


''' <summary>
''' Holds the settings for looking up a scaled score from a database: which kind of value is wanted,
''' which one or two criteria drive the lookup, which learning objectives those criteria name, and
''' the connection and field names kept in DB. ToString and FromString turn the whole set into one
''' delimited string of name/value items and back, with the user, password and connect string
''' encrypted inside that string.
''' </summary>
Public Class ScaledScore
    Inherits ItemBase

    Public Property Name As String

    ''' <summary>
    ''' A ScaledScoreDB is created with each object and cannot be replaced from outside; Clear
    ''' resets it in place, while Copy stores a duplicate through the _DB backing field.
    ''' </summary>
    Public ReadOnly Property DB As New ScaledScoreDB

    Public Property ValueType As Key.RQSScaledScoreValues


    Public Property CriteriaPrimary As Key.RQSScaledScoreCriteria

    Public Property CriteriaSecondary As Key.RQSScaledScoreCriteria

    Public Property ObjectivePrimaryID As String

    Public Property ObjectiveSecondaryID As String

    Public Property Precision As Integer

    Public Sub New()
        Me.Name = ""
        Me.ValueType = Key.RQSScaledScoreValues.None
        Me.CriteriaPrimary = Key.RQSScaledScoreCriteria.None
        Me.CriteriaSecondary = Key.RQSScaledScoreCriteria.None
        Me.ObjectivePrimaryID = ""
        Me.ObjectiveSecondaryID = ""
        ' -1 is the starting Precision here and in Clear; Validate never looks at Precision, so -1
        ' passes validation.
        Me.Precision = -1
    End Sub

    ''' <summary>
    ''' Reads a string in the format ToString writes with its default tab item delimiter; the
    ''' parameterless constructor runs first, and FromString then clears and refills every field.
    ''' </summary>
    Public Sub New(ScaledScore As String)
        Me.New()
        Me.FromString(ScaledScore, vbTab)
    End Sub

    ''' <summary>
    ''' No key is passed, so learning objective IDs are not checked against any key groups, and
    ''' throwException stays False, so a bad setup yields False instead of an exception.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            'Return true if the configuration is valid
            Return Me.Validate(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The duplicate gets its own ScaledScoreDB through DB.Copy, so editing the copy's connection
    ''' settings leaves this object's DB untouched; inherited Properties entries are copied only
    ''' when there are any.
    ''' </summary>
    Public Function Copy() As ScaledScore
        Dim s As New ScaledScore
        s.CriteriaPrimary = Me.CriteriaPrimary
        s.CriteriaSecondary = Me.CriteriaSecondary
        ' DB has no setter, so the duplicate is placed through its backing field.
        s._DB = Me.DB.Copy
        s.Name = Me.Name
        s.ObjectivePrimaryID = Me.ObjectivePrimaryID
        s.ObjectiveSecondaryID = Me.ObjectiveSecondaryID
        s.Precision = Me.Precision
        s.ValueType = Me.ValueType
        If Me.Properties.Any Then
            Call s.Properties.AddArray(Me.Properties.Keys, Me.Properties.Items)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Checks the settings in a fixed order and stops at the first problem, returning False, or
    ''' throwing an exception with the message resource for that problem when throwException is
    ''' True. A key, when given, lets learning objective IDs be checked against key.Groups;
    ''' forLearningObjective limits the criteria to a primary Overall lookup with no secondary.
    ''' Example: DBScore with primary Overall, secondary None, DB.Valid True, DBType 0, a non-empty
    ''' Connect, ScoreField "Score" and blank min/max fields passes every test and returns True.
    ''' </summary>
    Public Function Validate(Optional key As Key = Nothing _
                             , Optional ByVal forLearningObjective As Boolean = False _
                             , Optional ByVal throwException As Boolean = False _
                             ) As Boolean
        ' validates the scaled score to ensure that everything is in order
        Select Case Me.ValueType
            ' Only these three value types go on to the checks below; None or any other ValueType
            ' falls to the Case Else at the end.
            Case Analysis.Key.RQSScaledScoreValues.DBPercentile _
               , Analysis.Key.RQSScaledScoreValues.DBScore _
               , Analysis.Key.RQSScaledScoreValues.DBGrade
                ' A percentile lookup may not use Objective or Subjective as either criterion, and
                ' this is tested before anything about the database.
                If Me.ValueType = Analysis.Key.RQSScaledScoreValues.DBPercentile Then
                    If Me.CriteriaPrimary = Analysis.Key.RQSScaledScoreCriteria.Objective _
                       OrElse Me.CriteriaPrimary = Analysis.Key.RQSScaledScoreCriteria.Subjective _
                       OrElse Me.CriteriaSecondary = Analysis.Key.RQSScaledScoreCriteria.Objective _
                       OrElse Me.CriteriaSecondary = Analysis.Key.RQSScaledScoreCriteria.Subjective Then
                        If throwException Then
                            Throw New System.Exception(My.Resources.ExceptionPercentilesAsScaledScoreLookupValue)
                        End If
                        Return False
                    End If
                End If
                ' A scaled score used for a learning objective must look up by Overall alone; a
                ' primary of anything else or any secondary besides None fails here.
                If forLearningObjective Then
                    If Me.CriteriaPrimary <> Analysis.Key.RQSScaledScoreCriteria.Overall Then
                        If throwException Then
                            Throw New System.Exception(My.Resources.ExceptionScaledScoreInvalidPrimaryLookupForLearningObjective)
                        End If
                        Return False
                    End If
                    If Me.CriteriaSecondary <> Analysis.Key.RQSScaledScoreCriteria.None Then
                        If throwException Then
                            Throw New System.Exception(My.Resources.ExceptionScaledScoreInvalidSecondaryLookupForLearningObjective)
                        End If
                        Return False
                    End If
                End If
                ' The primary criterion must be one of these four; None or any other value goes to
                ' the Case Else below.
                Select Case Me.CriteriaPrimary
                    Case Analysis.Key.RQSScaledScoreCriteria.LearningObjective _
                        , Analysis.Key.RQSScaledScoreCriteria.Objective _
                        , Analysis.Key.RQSScaledScoreCriteria.Overall _
                        , Analysis.Key.RQSScaledScoreCriteria.Subjective
                        ' The database must be marked Valid, have a DBType above the -1 starting
                        ' value and a non-empty connect string before any field names are
                        ' examined.
                        If Me.DB.Valid AndAlso Me.DB.DBType > -1 AndAlso [Shared].Len(Me.DB.Connect) > 0 Then
                            If Me.DB.ScoreField.Length > 0 Then
                                ' Fails only when the max field is named and the min field is
                                ' blank; both blank or both named passes. Example: MinFieldPrimary
                                ' "" with MaxFieldPrimary "High" returns False.
                                If Me.DB.MinFieldPrimary.Length <= 0 AndAlso Me.DB.MaxFieldPrimary.Length > 0 Then
                                    If throwException Then
                                        Throw New System.Exception(My.Resources.ExceptionScaledScoreMissingPrimaryMinMaxScoreField)
                                    End If
                                    Return False
                                End If
                                If Me.CriteriaPrimary = Analysis.Key.RQSScaledScoreCriteria.LearningObjective Then
                                    ' With no key, the primary objective ID is accepted without
                                    ' any check.
                                    If key IsNot Nothing Then
                                        If Not key.Groups.ContainsKey(Me.ObjectivePrimaryID) Then
                                            If throwException Then
                                                Throw New System.Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionLearningObjectiveReferencedByScaledScoreNotFound, Me.ObjectivePrimaryID))
                                            End If
                                            Return False
                                        End If
                                    End If
                                End If
                                ' A secondary of None, or any value outside these four, skips the
                                ' secondary checks entirely and the method reaches Return True.
                                Select Case Me.CriteriaSecondary
                                    Case Analysis.Key.RQSScaledScoreCriteria.LearningObjective _
                                        , Analysis.Key.RQSScaledScoreCriteria.Objective _
                                        , Analysis.Key.RQSScaledScoreCriteria.Overall _
                                        , Analysis.Key.RQSScaledScoreCriteria.Subjective
                                        ' The same min/max rule as for the primary fields, applied
                                        ' to the secondary fields.
                                        If Me.DB.MinFieldSecondary.Length <= 0 AndAlso Me.DB.MaxFieldSecondary.Length > 0 Then
                                            If throwException Then
                                                Throw New System.Exception(My.Resources.ExceptionScaledScoreMissingSecondaryMinMaxScoreField)
                                            End If
                                            Return False
                                        End If
                                        ' As with the primary, a missing key skips the existence
                                        ' check for the secondary objective ID.
                                        If Me.CriteriaSecondary = Analysis.Key.RQSScaledScoreCriteria.LearningObjective _
                                            AndAlso key IsNot Nothing _
                                            AndAlso Not key.Groups.Exists(Me.ObjectiveSecondaryID) Then
                                            If throwException Then
                                                Throw New System.Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionLearningObjectiveReferencedByScaledScoreNotFound, Me.ObjectiveSecondaryID))
                                            End If
                                            Return False
                                        End If
                                End Select
                            Else
                                If throwException Then
                                    Throw New System.Exception(My.Resources.ExceptionInvalidScaledScoreFieldName)
                                End If
                                Return False
                            End If
                        Else
                            If throwException Then
                                Throw New System.Exception(My.Resources.ExceptionInvalidScaledScoreDatabaseConnection)
                            End If
                            Return False
                        End If
                    Case Else
                        If throwException Then
                            Throw New System.Exception(My.Resources.ExceptionInvalidScaledScorePrimaryLookupCriteria)
                        End If
                        Return False
                End Select
            Case Else
                If throwException Then
                    Throw New System.Exception(My.Resources.ExceptionInvalidScaledScoreType)
                End If
                Return False
        End Select
        ' Reached only after every check on the chosen path has passed.
        Return True
    End Function

    ''' <summary>
    ''' Returns the object to its constructor state and also empties the inherited Properties, which
    ''' is first tested for Nothing.
    ''' </summary>
    Public Sub Clear()
        If Properties IsNot Nothing Then
            Properties.Clear()
        End If
        Me.Name = ""
        Me.ValueType = Key.RQSScaledScoreValues.None
        Me.CriteriaPrimary = Key.RQSScaledScoreCriteria.None
        Me.CriteriaSecondary = Key.RQSScaledScoreCriteria.None
        Me.ObjectivePrimaryID = ""
        Me.ObjectiveSecondaryID = ""
        Me.Precision = -1
        ' DB is reset in place because it cannot be replaced, so any code holding this DB object
        ' sees the cleared values.
        Me.DB.Reset()
    End Sub

    ' return the representation of the scaled score as a string that can be read into the scaled score object
    Public Overloads Function ToString(Optional ByVal delimiter As String = "=", Optional ByVal itemDelimter As String = vbTab) As String
        ' Each setting is written as name, delimiter, value and itemDelimter in a fixed order,
        ' with enums and Booleans as integers; the last item, the connect string, has no trailing
        ' itemDelimter. FromString always splits name from value at "=", so only output made with
        ' the default delimiter can be read back.
        Dim t As String
        ' FromString gets its TDes from the same [Shared].GetTDes call to decrypt User, Password
        ' and Connect.
        Dim des As TDes = [Shared].GetTDes()

        ToString = ""

        t = "ScaledScoreName" & delimiter & Me.Name & itemDelimter

        ' Criteria and value type are written as their integer values, which FromString turns back
        ' into the enums.
        t = t & "ScaledScoreCriteriaPrimary" & delimiter & CInt(Me.CriteriaPrimary) & itemDelimter
        t = t & "ScaledScoreCriteriaSecondary" & delimiter & CInt(Me.CriteriaSecondary) & itemDelimter
        t = t & "ScaledScoreValues" & delimiter & CInt(Me.ValueType) & itemDelimter
        t = t & "ScaledScoreLearningObjectivePrimary" & delimiter & Me.ObjectivePrimaryID & itemDelimter
        t = t & "ScaledScoreLearningObjectiveSecondary" & delimiter & Me.ObjectiveSecondaryID & itemDelimter
        t = t & "ScaledScorePrecision" & delimiter & Me.Precision & itemDelimter

        t = t & "ScaledScoreDBName" & delimiter & Me.DB.Name & itemDelimter
        t = t & "ScaledScoreDBCatalog" & delimiter & Me.DB.Catalog & itemDelimter
        t = t & "ScaledScoreDBTable" & delimiter & Me.DB.Table & itemDelimter
        t = t & "ScaledScoreDBMinFieldPrimary" & delimiter & Me.DB.MinFieldPrimary & itemDelimter
        t = t & "ScaledScoreDBMaxFieldPrimary" & delimiter & Me.DB.MaxFieldPrimary & itemDelimter
        t = t & "ScaledScoreDBMinFieldSecondary" & delimiter & Me.DB.MinFieldSecondary & itemDelimter
        t = t & "ScaledScoreDBMaxFieldSecondary" & delimiter & Me.DB.MaxFieldSecondary & itemDelimter
        t = t & "ScaledScoreDBScoreField" & delimiter & Me.DB.ScoreField & itemDelimter
        t = t & "ScaledScoreDBScoreGrade" & delimiter & Me.DB.ScoreGrade & itemDelimter
        t = t & "ScaledScoreDBType" & delimiter & Me.DB.DBType & itemDelimter
        ' CInt of a Boolean gives -1 for True and 0 for False; FromString treats any nonzero value
        ' as True, so -1 reads back as True.
        t = t & "ScaledScoreDBDSNBased" & delimiter & CInt(Me.DB.DSNBased) & itemDelimter
        t = t & "ScaledScoreDBDirectoryBased" & delimiter & CInt(Me.DB.DirectoryBased) & itemDelimter
        t = t & "ScaledScoreDBDSNName" & delimiter & Me.DB.DSNName & itemDelimter

        ' Only the user, password and connect string are encrypted; every other value is written
        ' as plain text.
        t = t & "ScaledScoreDBUser" & delimiter & [Shared].Encrypt(des, Me.DB.User) & itemDelimter
        t = t & "ScaledScoreDBPassword" & delimiter & [Shared].Encrypt(des, Me.DB.Password) & itemDelimter
        t = t & "ScaledScoreDBConnect" & delimiter & [Shared].Encrypt(des, Me.DB.Connect)

        ToString = t
    End Function

    ''' <summary>
    ''' The delimiter separates items; the name/value separator inside each item is always "=".
    ''' </summary>
    Public Sub FromString(scaledScore As String, Optional delimiter As String = vbTab)
        ' if there are items, then extract them
        Dim extraStrings As String()

        ' Clearing first means any name absent from the string keeps its default, such as
        ' Precision -1 and DBType -1.
        Me.Clear()

        extraStrings = [Shared].Split(scaledScore, delimiter, -1)
        For i As Integer = extraStrings.GetLowerBound(0) To extraStrings.GetUpperBound(0)
            Dim t As String()

            ' Each item must yield exactly a name and a value; an item with no "=" gives a single
            ' part and is skipped.
            t = [Shared].Split(extraStrings(i), "=", 2)
            If t.GetUpperBound(0) = 1 Then
                'got the variable and the value
                ' get rid of any spaces or carriage returns from the value (just left and right trim)
                t(1) = [Shared].Trim(t.Last)
                ' Names are compared after UCase, so "scaledscorename=Math" is accepted; names not
                ' listed here are ignored.
                Select Case [Shared].UCase(t.First)
                    Case [Shared].UCase("ScaledScoreName")
                        Me.Name = t.Last
                    Case [Shared].UCase("ScaledScoreCriteriaPrimary")
                        ' The number is cast to the enum with no range check; an out-of-range
                        ' ValueType or CriteriaPrimary is later refused by Validate's Case Else,
                        ' while an out-of-range secondary only skips the secondary checks.
                        Me.CriteriaPrimary = CType(CInt([Shared].Val(t.Last)), Analysis.Key.RQSScaledScoreCriteria)
                    Case [Shared].UCase("ScaledScoreCriteriaSecondary")
                        Me.CriteriaSecondary = CType(CInt([Shared].Val(t.Last)), Analysis.Key.RQSScaledScoreCriteria)
                    Case [Shared].UCase("ScaledScoreValues")
                        Me.ValueType = CType(CInt([Shared].Val(t.Last)), Analysis.Key.RQSScaledScoreValues)
                    Case [Shared].UCase("ScaledScoreLearningObjectivePrimary")
                        Me.ObjectivePrimaryID = t.Last
                    Case [Shared].UCase("ScaledScoreLearningObjectiveSecondary")
                        Me.ObjectiveSecondaryID = t.Last
                    Case [Shared].UCase("ScaledScorePrecision")
                        Me.Precision = CInt([Shared].Val(t.Last))
                    Case [Shared].UCase("ScaledScoreDBName")
                        Me.DB.Name = t.Last
                    Case [Shared].UCase("ScaledScoreDBCatalog")
                        Me.DB.Catalog = t.Last
                    Case [Shared].UCase("ScaledScoreDBTable")
                        Me.DB.Table = t.Last
                    Case [Shared].UCase("ScaledScoreDBMinFieldPrimary")
                        Me.DB.MinFieldPrimary = t.Last
                    Case [Shared].UCase("ScaledScoreDBMaxFieldPrimary")
                        Me.DB.MaxFieldPrimary = t.Last
                    Case [Shared].UCase("ScaledScoreDBMinFieldSecondary")
                        Me.DB.MinFieldSecondary = t.Last
                    Case [Shared].UCase("ScaledScoreDBMaxFieldSecondary")
                        Me.DB.MaxFieldSecondary = t.Last
                    Case [Shared].UCase("ScaledScoreDBScoreField")
                        Me.DB.ScoreField = t.Last
                    Case [Shared].UCase("ScaledScoreDBScoreGrade")
                        Me.DB.ScoreGrade = t.Last
                    Case [Shared].UCase("ScaledScoreDBType")
                        Me.DB.DBType = CInt([Shared].Val(t.Last))
                    Case [Shared].UCase("ScaledScoreDBDSNBased")
                        ' Any nonzero number reads as True, which matches the -1 ToString writes
                        ' for True.
                        Me.DB.DSNBased = [Shared].Val(t.Last) <> 0
                    Case [Shared].UCase("ScaledScoreDBDirectoryBased")
                        Me.DB.DirectoryBased = [Shared].Val(t.Last) <> 0
                    Case [Shared].UCase("ScaledScoreDBDSNName")
                        Me.DB.DSNName = t.Last
                    Case [Shared].UCase("ScaledScoreDBUser")
                        ' User, Password and Connect hold encrypted text at this point; decryption
                        ' waits until after the loop, so the order of items in the string does not
                        ' matter.
                        Me.DB.User = t.Last
                    Case [Shared].UCase("ScaledScoreDBPassword")
                        Me.DB.Password = t.Last
                    Case [Shared].UCase("ScaledScoreDBConnect")
                        Me.DB.Connect = t.Last
                End Select
            End If
        Next
        Dim des As TDes = [Shared].GetTDes()
        ' Blank values are not passed to Decrypt, so an empty connect string or empty credentials
        ' read back as empty.
        If Not String.IsNullOrWhiteSpace(Me.DB.Connect) Then
            Me.DB.Connect = [Shared].Decrypt(des, Me.DB.Connect)
        End If
        ' DB credentials support user and password specification in disconnected mode
        If Not String.IsNullOrWhiteSpace(Me.DB.User) Then
            Me.DB.User = [Shared].Decrypt(des, Me.DB.User)
        End If
        If Not String.IsNullOrWhiteSpace(Me.DB.Password) Then
            Me.DB.Password = [Shared].Decrypt(des, Me.DB.Password)
        End If

    End Sub

End Class

''' <summary>
''' Connection and field-name settings for one scaled score lookup; ScaledScore.Validate requires
''' Valid True, DBType above -1, a non-empty Connect and a non-empty ScoreField.
''' </summary>
Public Class ScaledScoreDB

    Public Property Name As String 'the actual name of the scaled score value that we will get from a database
    Public Property Catalog As String     'the name, or specifier, for the database where our scale score resides (this could be a path to the file that contains the db, or it could be an actual relational DB)
    Public Property Table As String 'the table where the data can be found (only applies to relational databases)
    Public Property MinFieldPrimary As String  'the field that contains the min score for this primary score
    Public Property MaxFieldPrimary As String 'the field that contains the max score for this primary score
    Public Property MinFieldSecondary As String 'the field that contains the min score for this secondary score
    Public Property MaxFieldSecondary As String 'the field that contains the max score for this secondary score
    Public Property ScoreField As String 'the field that contains the name of the field that contains the value we want from within some range
    Public Property ScoreGrade As String 'the name of the field that contains the grade correlating to the ScoreField value
    Public Property DBType As Integer 'an integer that represents the kind of database we are working with
    Public Property Connect As String 'the actual string to use to connect to the database
    Public Property DirectoryBased As Boolean 'whether or not the path to the data file is user-specified
    Public Property DSNBased As Boolean 'whether or not separate DSN is used to access the data
    Public Property DSNName As String 'the name of the DSN to use if the DSNBased property is TRUE
    Public Property User As String 'the user name to use for the connection
    Public Property Password As String 'the password to use for the connection
    ''' <summary>
    ''' Nothing in this class computes Valid; it starts True, and Validate refuses the lookup when
    ''' it is False.
    ''' </summary>
    Public Property Valid As Boolean


    Public Sub New()
        Name = ""
        Catalog = ""
        Table = ""
        MinFieldPrimary = ""
        MaxFieldPrimary = ""
        MinFieldSecondary = ""
        MaxFieldSecondary = ""
        ScoreField = ""
        ScoreGrade = ""
        ' -1 marks that no database type has been chosen; Validate accepts only values above -1.
        DBType = -1
        Connect = ""
        DSNName = ""
        User = ""
        Password = ""
        Valid = True
    End Sub
    ''' <summary>
    ''' Every property is carried over, including Valid, so the new object passes or fails Validate
    ''' the same way this one does.
    ''' </summary>
    Public Function Copy() As ScaledScoreDB
        Return New ScaledScoreDB With {
                .Catalog = Me.Catalog _
            , .Connect = Me.Connect _
            , .DirectoryBased = Me.DirectoryBased _
            , .DSNBased = Me.DSNBased _
            , .DSNName = Me.DSNName _
            , .MaxFieldPrimary = Me.MaxFieldPrimary _
            , .MaxFieldSecondary = Me.MaxFieldSecondary _
            , .MinFieldPrimary = Me.MinFieldPrimary _
            , .MinFieldSecondary = Me.MinFieldSecondary _
            , .Name = Me.Name _
            , .Password = Me.Password _
            , .ScoreField = Me.ScoreField _
            , .ScoreGrade = Me.ScoreGrade _
            , .Table = Me.Table _
            , .DBType = Me.DBType _
            , .User = Me.User _
            , .Valid = Me.Valid
        }
    End Function

    ''' <summary>
    ''' Writes the backing fields directly to restore the constructor's values, and also sets
    ''' DirectoryBased and DSNBased back to False, which the constructor leaves at their default
    ''' False.
    ''' </summary>
    Public Sub Reset()
        _Name = ""
        _Catalog = ""
        _Table = ""
        _MinFieldPrimary = ""
        _MaxFieldPrimary = ""
        _MinFieldSecondary = ""
        _MaxFieldSecondary = ""
        _ScoreField = ""
        _ScoreGrade = ""
        _DBType = -1
        _Connect = ""
        _DirectoryBased = False
        _DSNBased = False
        _DSNName = ""
        _User = ""
        _Password = ""
        _Valid = True
    End Sub
End Class
