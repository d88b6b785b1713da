' Holds an ordered list of grade labels with minimum scores, and maps a numeric score to a grade.
' Items come in through the parallel-array or delimited-string Add overloads, or through
' ImportXML, which replaces the whole list and the name. Validate checks the order that
' CalculateGrade depends on: labels must be non-blank and unique, and minimum scores must fall
' strictly from first to last, with the last at or below zero. The two ToString helpers and the
' XML export write MinScore in invariant culture, so Val can read those values back.
Imports System.Xml
<Serializable()>
Public Class GradeScale
    Inherits List(Of GradeScaleItem)

    Property Name As String

    ''' <summary>
    ''' Grades and MinScores are paired by position, so both must have the same length and the same
    ''' lower bound; otherwise nothing is added and the result is False. Val reads the leading
    ''' number of each score, so non-numeric text becomes 0. Any exception also yields False.
    ''' </summary>
    Public Overloads Function Add(ByVal Grades() As String, ByVal MinScores() As String) As Boolean
        Try
            If (Grades.Length = MinScores.Length) Then
                If (Grades.GetLowerBound(0) = MinScores.GetLowerBound(0)) Then
                    For i As Integer = Grades.GetLowerBound(0) To Grades.GetUpperBound(0)
                        MyBase.Add(New GradeScaleItem(Grades(i), Val(MinScores(i))))
                    Next
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Splits both strings on the same delimiter and passes the pieces to the array overload, so
    ''' "A;B;F" with "90;80;0" and ';' adds three items.
    ''' </summary>
    Public Overloads Function Add(ByVal Grades As String, ByVal MinScores As String, ByVal Delimiter As Char) As Boolean
        If (Not String.IsNullOrEmpty(Grades)) Then
            Return Me.Add(Grades.Split(New Char() {Delimiter}), MinScores.Split(New Char() {Delimiter}))
        End If
        ' Nothing converts to False for a Boolean result, so a null or empty Grades string adds
        ' nothing.
        Return Nothing
    End Function
    Public Function GradesToString(ByVal Delimiter As Char) As String
        Try
            Dim _Return As New Text.StringBuilder
            For Each Score As GradeScaleItem In Me
                _Return.Append(Score.Grade & Delimiter)
            Next
            ' Every label is followed by the delimiter, and TrimEnd removes the trailing ones: A
            ' and B give "A;B;" and then "A;B".
            Return _Return.ToString.TrimEnd(New Char() {Delimiter})
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    Public Function MinScoresToString(ByVal Delimiter As Char) As String
        Try
            Dim _Return As New Text.StringBuilder
            For Each Score As GradeScaleItem In Me
                ' Invariant culture always writes '.' as the decimal point, which is the form Val
                ' expects when the string is passed back to Add.
                _Return.Append(Score.MinScore.ToString(System.Globalization.CultureInfo.InvariantCulture) & Delimiter)
            Next
            Return _Return.ToString.TrimEnd(New Char() {Delimiter})
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function Copy() As GradeScale
        Try
            Return Utilities.Copy(Me)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' On failure, InvalidIndex gives the position of the offending item. For example, 90, 80, 0
    ''' passes; 90, 90 fails at index 1; and 90, 50 fails after the loop with index 1, because the
    ''' lowest minimum is above zero.
    ''' </summary>
    Public Function Validate(ByRef ExceptionMessage As String,
                        ByRef InvalidIndex As Integer) As Boolean
        Try
            Dim _Return As Boolean = True
            Dim Index As Integer
            Dim Labels As New List(Of String)
            Dim MinScore As Double
            ' -1 marks that no item has been checked yet, so the first item's MinScore is always
            ' accepted.
            MinScore = -1
            For Each Item As GradeScaleItem In Me
                If (String.IsNullOrWhiteSpace(Item.Grade)) Then
                    _Return = False
                    InvalidIndex = Index
                    ExceptionMessage = My.Resources.ExceptionMissingGrade
                    Exit For
                Else
                    If (Labels.Contains(Item.Grade)) Then
                        _Return = False
                        InvalidIndex = Index
                        ExceptionMessage = My.Resources.ExceptionDuplicateGradeLabel
                        Exit For
                    Else
                        ' Each MinScore must be strictly below the previous one, which keeps the
                        ' list in descending order for CalculateGrade.
                        If (MinScore = -1 OrElse MinScore > Item.MinScore) Then
                            MinScore = Item.MinScore
                            Labels.Add(Item.Grade)
                        Else
                            _Return = False
                            InvalidIndex = Index
                            ExceptionMessage = My.Resources.ExceptionScaleValues
                            Exit For
                        End If
                    End If
                End If
                Index += 1
            Next
            If (_Return) Then
                ' For an empty list MinScore is still -1, so this check fails and InvalidIndex
                ' becomes -1.
                If (MinScore = -1 OrElse MinScore > 0) Then
                    _Return = False
                    InvalidIndex = Index - 1
                    ExceptionMessage = My.Resources.ExceptionScaleValues
                End If
            End If
            Return _Return
        Catch ex As Exception
            ExceptionMessage = ex.Message
            ' Nothing converts to False, and ExceptionMessage carries the exception's text.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the first item whose minimum the score reaches, which is the correct grade only when
    ''' the list is in descending order. With A 90, B 80 and F 0, a score of 85 gives B.
    ''' </summary>
    Public Function CalculateGrade(ByVal Score As Double) As String
        Dim _Return As String = String.Empty
        Try
            For Each Item As GradeScaleItem In Me
                If (Score >= Item.MinScore) Then
                    _Return = Item.Grade
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        Finally
            ' If no minimum is reached, the grade falls back to the last item, so with the scale
            ' above a score of -5 gives F. An empty list returns an empty string.
            If (String.IsNullOrEmpty(_Return)) Then
                If (Me.Count > 0) Then
                    _Return = Me(Me.Count - 1).Grade
                End If
            End If
        End Try
        Return _Return
    End Function

    ''' <summary>
    ''' Returns False for a blank file name or an empty list; otherwise it returns whether the file
    ''' exists after saving.
    ''' </summary>
    Public Function ExportXML(ByVal FileName As String) As Boolean
        Try
            If (Not String.IsNullOrWhiteSpace(FileName)) Then
                If (Me.Count > 0) Then
                    Dim XmlDoc As XmlDocument
                    Dim XmlNode, CurrentNode As XmlElement
                    XmlDoc = New XmlDocument
                    XmlNode = XmlDoc.CreateElement("Data")
                    XmlNode.SetAttribute("Type", "GradeScaleDefinitions")
                    ' Only the major and minor parts of the application version are written, for
                    ' example "2.1".
                    XmlNode.SetAttribute("Version", My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor)
                    XmlDoc.AppendChild(XmlNode)

                    XmlNode = XmlDoc.CreateElement("GradeScaleDefinitions")
                    XmlNode.SetAttribute("GradeScaleName", Me._Name)
                    For Each Item As GradeScaleItem In Me
                        CurrentNode = XmlDoc.CreateElement("KeyData")
                        CurrentNode.SetAttribute("Grade", Item.Grade)
                        CurrentNode.SetAttribute("MinScore", Item.MinScore.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        XmlNode.AppendChild(CurrentNode)
                    Next
                    ' LastChild is the Data root appended above, so the definitions element is
                    ' nested inside it.
                    XmlDoc.LastChild.AppendChild(XmlNode)

                    XmlDoc.Save(FileName)
                    Return System.IO.File.Exists(FileName)
                End If
            End If
            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function ImportXML(ByVal FileName As String) As Boolean
        Try
            If (Not String.IsNullOrWhiteSpace(FileName)) Then
                If (System.IO.File.Exists(FileName)) Then
                    Dim XmlDoc As XmlDocument
                    Dim XmlNode, XmlAttribute, CurrentNode As XmlNode
                    Dim Item As GradeScaleItem
                    XmlDoc = New XmlDocument
                    ' With no resolver, external resources such as DTDs referenced by the file are
                    ' not fetched during Load.
                    XmlDoc.XmlResolver = Nothing
                    XmlDoc.Load(FileName)
                    XmlNode = XmlDoc.SelectSingleNode("Data")
                    If (XmlNode IsNot Nothing) Then
                        XmlAttribute = XmlNode.Attributes.GetNamedItem("Type")
                        If (XmlAttribute IsNot Nothing) Then
                            ' The Type value is compared ignoring case.
                            If (String.Compare(XmlAttribute.InnerText, "GradeScaleDefinitions", True) = 0) Then
                                CurrentNode = XmlNode.SelectSingleNode("GradeScaleDefinitions")
                                If (CurrentNode IsNot Nothing) Then
                                    ' The name and the items are cleared only after the root, its
                                    ' Type and the definitions element have all been found, so a
                                    ' file that fails these checks leaves the current scale
                                    ' unchanged.
                                    _Name = Nothing
                                    Me.Clear()
                                    XmlAttribute = CurrentNode.Attributes.GetNamedItem("GradeScaleName")
                                    If (XmlAttribute IsNot Nothing) Then
                                        _Name = XmlAttribute.InnerText
                                    End If
                                    ' Each child node becomes an item whatever its element name.
                                    ' If an attribute is missing, the item keeps its default: a
                                    ' Nothing grade or a MinScore of 0.
                                    For Each DataNode As XmlNode In CurrentNode.ChildNodes
                                        Item = New GradeScaleItem
                                        XmlAttribute = DataNode.Attributes.GetNamedItem("Grade")
                                        If (XmlAttribute IsNot Nothing) Then
                                            Item.Grade = XmlAttribute.InnerText
                                        End If
                                        XmlAttribute = DataNode.Attributes.GetNamedItem("MinScore")
                                        If (XmlAttribute IsNot Nothing) Then
                                            Item.MinScore = Val(XmlAttribute.Value)
                                        End If
                                        MyBase.Add(Item)
                                    Next
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Nothing converts to False when the file is missing or does not have the expected
            ' structure.
            Return Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
