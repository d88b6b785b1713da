' Holds the settings for one scaled-score lookup and moves them in and out of text and XML files.
' The settings are which value is looked up, up to two lookup criteria with optional learning
' objectives, display precision and the database table settings. ToString and the first FromString
' form a pair built on Utilities' XML setting serialization, the second FromString parses
' delimited KEY=VALUE text, and ExportXML/ImportXML write and read a two-level XML file. Every
' path stores the connection string, username and password encrypted through Utilities and
' decrypts them on the way back in, converting them from hex to Unicode when a Unicode flag is
' set. IsValid checks a loaded configuration against its database settings and an answer Key.
Imports System.IO
Imports System.Xml

<Serializable()> Public Class ScaledScore
    ' Constructor...
    Public Sub New()
        ' Strings start empty rather than Nothing; Values and both criteria are left at their zero
        ' member None, and Precision stays at -1 from its field initializer.
        Me.Name = String.Empty
        Me.LearningObjectivePrimary = String.Empty
        Me.LearningObjectiveSecondary = String.Empty
        Me.Database = New ScaledScoreDatabase
        ' IsUnicode is captured once from Utilities.IsUnicodeInUse at construction; Reset does not
        ' change it, and the delimited FromString can overwrite it from input.
        Me.IsUnicode = Utilities.IsUnicodeInUse()
    End Sub
#Region " Enumerations "
    ''' <summary>
    ''' Enumerated list of lookup criteria
    ''' </summary>
    Public Enum ScaledScoreCriteria
        ''' <summary>
        ''' The numeric values are what gets persisted: ExportXML writes CInt of the member and the
        ''' readers convert back with Val, so renumbering members changes the meaning of stored
        ''' settings. Text with no leading number reads as 0, which is None.
        ''' </summary>
        None = 0
        Overall = 1
        Objective = 2
        Subjective = 3
        LearningObjective = 4
    End Enum
    ''' <summary>
    ''' Enumerated list of lookup values
    ''' </summary>
    Public Enum ScaledScoreValues
        ''' <summary>
        ''' Stored as integers in the same way as the criteria. IsValid treats None as no lookup at
        ''' all and rejects Percentile when either criterion is Objective or Subjective.
        ''' </summary>
        None = 0
        Total = 1
        Percent = 2
        Percentile = 3
    End Enum
#End Region
    ''' <summary>
    ''' Resets all public properties to their default values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Writes the backing fields directly, and clears the database settings through their own
        ' Reset; IsUnicode is left as it was. The Catch only rethrows, so exceptions reach the
        ' caller unchanged, the same pattern used by every method below.
        Try
            _Name = String.Empty
            _Values = ScaledScoreValues.None
            _CriteriaPrimary = ScaledScoreCriteria.None
            _CriteriaSecondary = ScaledScoreCriteria.None
            _LearningObjectivePrimary = String.Empty
            _LearningObjectiveSecondary = String.Empty
            _Precision = -1
            _Database.Reset()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Create a copy of this object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Copy() As ScaledScore
        Try
            Return Utilities.Copy(Me)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Displays a string representation of this object for storage in .ini file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Try
            ' ToString works by mutating this object: the three plain values are kept in locals,
            ' the fields are overwritten with Utilities.Encrypt output, the whole object is
            ' serialized, and the locals are written back.
            Dim ConnectionString As String = _Database.ConnectionString
            Dim Username As String = _Database.Username
            Dim Password As String = _Database.Password

            _Database.ConnectionString = Utilities.Encrypt(_Database.ConnectionString)
            _Database.Username = Utilities.Encrypt(_Database.Username)
            _Database.Password = Utilities.Encrypt(_Database.Password)

            ' Serialization happens while the fields hold ciphertext, so the returned string
            ' carries the encrypted forms of the three credentials, which FromString reverses with
            ' Utilities.Decrypt.
            Dim s As String = Utilities.SerializeComplexSettingString(Of ScaledScore)(Me)

            ' Writing the saved locals back returns the object to its pre-call state, so calling
            ' ToString again does not encrypt already-encrypted values.
            _Database.ConnectionString = ConnectionString
            _Database.Username = Username
            _Database.Password = Password

            ' Return the string...
            Return s
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Deserialize and create a new ScaledScore object using the XML string
    ''' </summary>
    ''' <param name="ScaledScoreToString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromString(ScaledScoreToString As String) As ScaledScore
        ' Returns Nothing when the input is null, empty or whitespace, or when the serializer
        ' yields Nothing; otherwise the credential fields are post-processed by decrypting first,
        ' then converting hex to Unicode.
        Try
            ' Define locals...
            Dim Deserialized As ScaledScore = Nothing

            ' Validate parameters...
            If Not String.IsNullOrWhiteSpace(ScaledScoreToString) Then
                ' Restore from string using XML deserializer...
                Deserialized = Utilities.DeserializeComplexSettingString(Of ScaledScore)(ScaledScoreToString)
                ' Each credential is decrypted only when non-blank, so an empty value stays empty
                ' instead of being passed to Utilities.Decrypt. HexToUnicode runs after decryption
                ' and only when the deserialized object's IsUnicode flag is true.
                If Deserialized IsNot Nothing Then
                    ' Process database setting...
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.ConnectionString) Then
                        Deserialized.Database.ConnectionString = Utilities.Decrypt(Deserialized.Database.ConnectionString)
                        If Deserialized.IsUnicode Then Deserialized.Database.ConnectionString = Utilities.HexToUnicode(Deserialized.Database.ConnectionString)
                    End If
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.Username) Then
                        Deserialized.Database.Username = Utilities.Decrypt(Deserialized.Database.Username)
                        If Deserialized.IsUnicode Then Deserialized.Database.Username = Utilities.HexToUnicode(Deserialized.Database.Username)
                    End If
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.Password) Then
                        Deserialized.Database.Password = Utilities.Decrypt(Deserialized.Database.Password)
                        If Deserialized.IsUnicode Then Deserialized.Database.Password = Utilities.HexToUnicode(Deserialized.Database.Password)
                    End If
                End If
            End If

            ' Return the value...
            Return Deserialized
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Deserialize and create a new ScaledScore object using the string
    ''' </summary>
    ''' <param name="ScaledScoreToString">String to parse</param>
    ''' <param name="Delimiter">String delimiter</param>
    ''' <returns></returns>
    ''' <remarks>Assumes a format of [KEY=VALUE][DELIMITER]...[KEY=VALUE]</remarks>
    Public Shared Function FromString(ScaledScoreToString As String, Delimiter As Char) As ScaledScore
        ' Parses text such as ScaledScoreName=Math;ScaledScorePrecision=2 with ';' as delimiter.
        ' Keys are compared after trimming and upper-casing, so scaledscorename=Math matches too;
        ' pieces with no '=' and unknown keys are skipped, and a key that appears twice keeps its
        ' last value.
        Try
            ' Define locals...
            Dim Deserialized As ScaledScore = Nothing
            Dim PropertiesArray(), PropertiesValueArray(), Line As String

            ' Validate parameters...
            If Not String.IsNullOrWhiteSpace(ScaledScoreToString) Then
                ' A whitespace delimiter such as a space or tab makes the method return Nothing,
                ' as does blank input, because Deserialized is only created past both checks.
                If Not String.IsNullOrWhiteSpace(Delimiter.ToString) Then
                    ' Starting from a freshly constructed object means any key absent from the
                    ' text keeps the constructor default, for example Precision -1, and IsUnicode
                    ' starts from Utilities.IsUnicodeInUse.
                    Deserialized = New ScaledScore

                    ' Split string into key/value pair array...
                    PropertiesArray = ScaledScoreToString.Split(Delimiter)

                    For Each Line In PropertiesArray
                        ' Split key/value pair, assign result to string array...
                        PropertiesValueArray = Line.Split(New Char() {"="c}, 2)
                        If PropertiesValueArray.Length > 1 Then
                            ' Remove leading and trailing spaces from value...
                            PropertiesValueArray(1) = Trim(PropertiesValueArray(1))
                            ' Determine what key we are setting...
                            Select Case PropertiesValueArray(0).Trim.ToUpper
                                Case ScaledScoreNameKey.ToUpper
                                    Deserialized.Name = PropertiesValueArray(1).Trim

                                Case ScaledScoreCriteriaPrimaryKey.ToUpper
                                    ' Val reads the leading number and gives 0 for text without
                                    ' one, so '2' selects Objective, '2x' also gives 2, and 'abc'
                                    ' falls back to None.
                                    Deserialized.CriteriaPrimary = CType(Val(PropertiesValueArray(1).Trim), ScaledScore.ScaledScoreCriteria)

                                Case ScaledScoreCriteriaSecondaryKey.ToUpper
                                    Deserialized.CriteriaSecondary = CType(Val(PropertiesValueArray(1).Trim), ScaledScore.ScaledScoreCriteria)

                                Case ScaledScoreValuesKey.ToUpper
                                    Deserialized.Values = CType(Val(PropertiesValueArray(1).Trim), ScaledScore.ScaledScoreValues)

                                Case ScaledScoreLearningObjectivePrimaryKey.ToUpper
                                    Deserialized.LearningObjectivePrimary = PropertiesValueArray(1).Trim

                                Case ScaledScoreLearningObjectiveSecondaryKey.ToUpper
                                    Deserialized.LearningObjectiveSecondary = PropertiesValueArray(1).Trim

                                Case ScaledScorePrecisionKey.ToUpper
                                    ' Assigning through the Precision property applies its clamp,
                                    ' so 12 becomes 9 and -5 becomes -1.
                                    Deserialized.Precision = CType(Val(PropertiesValueArray(1).Trim), Integer)

                                ' Database keys are the shared names on ScaledScoreDatabase and
                                ' are matched in the same case-insensitive way as this class's own
                                ' keys.
                                Case ScaledScoreDatabase.DatabaseName.ToUpper
                                    Deserialized.Database.Name = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.CatalogName.ToUpper
                                    Deserialized.Database.Catalog = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.TableName.ToUpper
                                    Deserialized.Database.Table = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.MinimumFieldPrimary.ToUpper
                                    Deserialized.Database.MinFieldPrimary = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.MaximumFieldPrimary.ToUpper
                                    Deserialized.Database.MaxFieldPrimary = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.MinimumFieldSecondary.ToUpper
                                    Deserialized.Database.MinFieldSecondary = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.MaximumFieldSecondary.ToUpper
                                    Deserialized.Database.MaxFieldSecondary = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.ScoreFieldName.ToUpper
                                    Deserialized.Database.ScoreField = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.ScoreGradeFieldName.ToUpper
                                    Deserialized.Database.ScoreGrade = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.TypeName.ToUpper
                                    ' Type takes the Val result converted to Integer, so '1' gives
                                    ' 1 and text without a number gives 0.
                                    Deserialized.Database.Type = CType(Val(PropertiesValueArray(1).Trim), Integer)

                                Case ScaledScoreDatabase.IsDSNBasedName.ToUpper
                                    ' Flags are true for any non-zero number, so 1 and -1 (how
                                    ' ExportXML writes True) both read as true, and missing or
                                    ' non-numeric text reads as false.
                                    Deserialized.Database.IsDSNBased = (Val(PropertiesValueArray(1).Trim) <> 0)

                                Case ScaledScoreDatabase.IsDirectoryBasedName.ToUpper
                                    Deserialized.Database.IsDirectoryBased = (Val(PropertiesValueArray(1).Trim) <> 0)

                                Case ScaledScoreDatabase.DataSourceName.ToUpper
                                    Deserialized.Database.DataSource = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.UserNameName.ToUpper
                                    Deserialized.Database.Username = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.PasswordName.ToUpper
                                    Deserialized.Database.Password = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.ConnectionStringName.ToUpper
                                    Deserialized.Database.ConnectionString = PropertiesValueArray(1).Trim

                                Case ScaledScoreDatabase.IsUnicodeName.ToUpper
                                    ' IsUnicode is only acted on after the loop, so its position
                                    ' in the text relative to the credential keys does not matter.
                                    Deserialized.IsUnicode = (Val(PropertiesValueArray(1).Trim) <> 0)

                            End Select
                        End If
                    Next
                    ' Process database setting...
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.ConnectionString) Then
                        ' The same decrypt-then-hex order as the XML FromString, so credential
                        ' values in the text are expected in Utilities.Encrypt form; blank values
                        ' are left untouched.
                        Deserialized.Database.ConnectionString = Utilities.Decrypt(Deserialized.Database.ConnectionString)
                        If Deserialized.IsUnicode Then Deserialized.Database.ConnectionString = Utilities.HexToUnicode(Deserialized.Database.ConnectionString)
                    End If
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.Username) Then
                        Deserialized.Database.Username = Utilities.Decrypt(Deserialized.Database.Username)
                        If Deserialized.IsUnicode Then Deserialized.Database.Username = Utilities.HexToUnicode(Deserialized.Database.Username)
                    End If
                    If Not String.IsNullOrWhiteSpace(Deserialized.Database.Password) Then
                        Deserialized.Database.Password = Utilities.Decrypt(Deserialized.Database.Password)
                        If Deserialized.IsUnicode Then Deserialized.Database.Password = Utilities.HexToUnicode(Deserialized.Database.Password)
                    End If
                End If
            End If

            ' Return the value...
            Return Deserialized
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Exports a ScaledScore object to disk using XML serialization
    ''' </summary>
    ''' <param name="FileName">Name of file to export to</param>
    ''' <returns>True if object exported, otherwise False</returns>
    ''' <remarks></remarks>
    Public Function ExportXML(FileName As String) As Boolean
        Try
            ' A blank FileName skips everything and the function returns the default False;
            ' otherwise it returns True once XmlDocument.Save completes, and save errors propagate
            ' to the caller.
            If Not String.IsNullOrWhiteSpace(FileName) Then
                Dim XMLDocument As XmlDocument = New XmlDocument
                ' Layout written: a root ScaledScoresLookup element with Type=ScaledScores and
                ' Version attributes, holding one ScaledScores child whose attributes carry every
                ' setting. ImportXML checks the root name, the Type value and the child name, so
                ' all three must stay in step.
                Dim XMLParent As XmlElement = XMLDocument.CreateElement(XMLElementNameParent)
                ' Add parent name and version as attributes...
                XMLParent.SetAttribute(XMLAttributeNameTypeName, XMLElementNameScaledScores)
                ' Version is the running application's major and minor numbers joined by a dot;
                ' ImportXML does not read it back.
                XMLParent.SetAttribute(XMLAttributeNameVersionName, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor)
                XMLDocument.AppendChild(XMLParent)

                Dim XMLChild As XmlElement = XMLDocument.CreateElement(XMLElementNameScaledScores)
                XMLChild.SetAttribute(XMLAttributeNameScaledScoreName, _Name)
                ' Enums are written as their integer values, which ImportXML turns back into
                ' members with Val.
                XMLChild.SetAttribute(ScaledScoreCriteriaPrimaryNameXML, CInt(_CriteriaPrimary).ToString)
                XMLChild.SetAttribute(ScaledScoreCriteriaSecondaryNameXML, CInt(_CriteriaSecondary).ToString)
                XMLChild.SetAttribute(ScaledScoreValuesNameXML, CInt(_Values).ToString)
                XMLChild.SetAttribute(ScaledScoreLearningObjectivePrimaryNameXML, _LearningObjectivePrimary)
                XMLChild.SetAttribute(ScaledScoreLearningObjectiveSecondaryNameXML, _LearningObjectiveSecondary)
                XMLChild.SetAttribute(ScaledScorePrecisionNameXML, _Precision.ToString)
                XMLChild.SetAttribute(ScaledScoreDatabase.DatabaseNameXML, _Database.Name)
                XMLChild.SetAttribute(ScaledScoreDatabase.CatalogNameXML, _Database.Catalog)
                XMLChild.SetAttribute(ScaledScoreDatabase.TableNameXML, _Database.Table)
                XMLChild.SetAttribute(ScaledScoreDatabase.MinimumFieldPrimaryXML, _Database.MinFieldPrimary)
                XMLChild.SetAttribute(ScaledScoreDatabase.MaximumFieldPrimaryXML, _Database.MaxFieldPrimary)
                XMLChild.SetAttribute(ScaledScoreDatabase.MinimumFieldSecondaryXML, _Database.MinFieldSecondary)
                XMLChild.SetAttribute(ScaledScoreDatabase.MaximumFieldSecondaryXML, _Database.MaxFieldSecondary)
                XMLChild.SetAttribute(ScaledScoreDatabase.ScoreFieldNameXML, _Database.ScoreField)
                XMLChild.SetAttribute(ScaledScoreDatabase.ScoreGradeFieldNameXML, _Database.ScoreGrade)
                XMLChild.SetAttribute(ScaledScoreDatabase.TypeNameXML, _Database.Type.ToString)
                ' CInt of a Boolean gives -1 for True and 0 for False; the reader only tests for
                ' non-zero.
                XMLChild.SetAttribute(ScaledScoreDatabase.IsDSNBasedNameXML, CInt(_Database.IsDSNBased).ToString)
                XMLChild.SetAttribute(ScaledScoreDatabase.IsDirectoryBasedNameXML, CInt(_Database.IsDirectoryBased).ToString)
                XMLChild.SetAttribute(ScaledScoreDatabase.DataSourceNameXML, _Database.DataSource)
                ' Username, password and connection string are written as Utilities.Encrypt
                ' output, and ImportXML decrypts them.
                XMLChild.SetAttribute(ScaledScoreDatabase.UserNameNameXML, Utilities.Encrypt(_Database.Username))
                XMLChild.SetAttribute(ScaledScoreDatabase.PasswordNameXML, Utilities.Encrypt(_Database.Password))
                XMLChild.SetAttribute(ScaledScoreDatabase.ConnectionStringNameXML, Utilities.Encrypt(_Database.ConnectionString))
                ' The flag written is the current Utilities.IsUnicodeInUse result, not this
                ' object's IsUnicode property.
                XMLChild.SetAttribute(ScaledScoreDatabase.IsUnicodeNameXML, CInt(Utilities.IsUnicodeInUse).ToString)
                ' LastChild is the root element appended above, so the settings element becomes
                ' its only child.
                XMLDocument.LastChild.AppendChild(XMLChild)
                XMLDocument.Save(FileName)
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Imports a single instance of this class from a XML formatted file on disk
    ''' </summary>
    ''' <param name="FileName">File name</param>
    ''' <returns>True if property value was imported, False otherwise</returns>
    ''' <remarks></remarks>
    Public Function ImportXML(FileName As String) As Boolean
        Try
            ' Returns True only when the file exists, its root element is ScaledScoresLookup, its
            ' Type attribute equals ScaledScores ignoring case, and a ScaledScores child is
            ' present; in every other case this object is left unchanged and False is returned.
            ' Load and parse errors are rethrown.
            If File.Exists(FileName) Then
                Dim XMLDocument As XmlDocument
                Dim XMLAttribute, XMLChildNode, XMLParentNode As XmlNode

                ' Load XML document from disk...
                XMLDocument = New XmlDocument
                XMLDocument.Load(FileName)
                ' Select parent node...
                XMLParentNode = XMLDocument.SelectSingleNode(XMLElementNameParent)
                ' SelectSingleNode with a bare name on the document matches only the root element,
                ' so a file whose root has another name is rejected here.
                If XMLParentNode IsNot Nothing Then
                    ' Select attribute node...
                    XMLAttribute = XMLParentNode.Attributes.GetNamedItem(XMLAttributeNameTypeName)
                    If XMLAttribute IsNot Nothing Then
                        ' Test paramaters...
                        If String.Compare(XMLAttribute.InnerText, XMLElementNameScaledScores, True) = 0 Then
                            ' Select node...
                            XMLChildNode = XMLParentNode.SelectSingleNode(XMLElementNameScaledScores)
                            ' Reset runs only after the file has been recognised, so an unrelated
                            ' file cannot wipe the current settings; after it, any attribute
                            ' missing from the file leaves its default rather than the previous
                            ' value.
                            If XMLChildNode IsNot Nothing Then
                                ' Reset...
                                Reset()

                                ' Read value of settings...
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(XMLAttributeNameScaledScoreName)
                                If XMLAttribute IsNot Nothing Then _Name = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreCriteriaPrimaryNameXML)
                                ' Missing attributes are simply skipped because Reset already set
                                ' the defaults; numeric attributes go through Val exactly as in
                                ' FromString.
                                If XMLAttribute IsNot Nothing Then _CriteriaPrimary = CType(Val(XMLAttribute.InnerText), ScaledScoreCriteria)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreCriteriaSecondaryNameXML)
                                If XMLAttribute IsNot Nothing Then _CriteriaSecondary = CType(Val(XMLAttribute.InnerText), ScaledScoreCriteria)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreValuesNameXML)
                                If XMLAttribute IsNot Nothing Then _Values = CType(Val(XMLAttribute.InnerText), ScaledScoreValues)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreLearningObjectivePrimaryNameXML)
                                If XMLAttribute IsNot Nothing Then _LearningObjectivePrimary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreLearningObjectiveSecondaryNameXML)
                                If XMLAttribute IsNot Nothing Then _LearningObjectiveSecondary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScorePrecisionNameXML)
                                ' Precision is written to the backing field, so the property's -1
                                ' to 9 clamp is not applied and a stored 15 stays 15. Reading
                                ' .Value instead of .InnerText gives the same text for an
                                ' attribute.
                                If XMLAttribute IsNot Nothing Then _Precision = CType(Val(XMLAttribute.Value), Integer)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.DatabaseNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.Name = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.CatalogNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.Catalog = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.TableNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.Table = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.MinimumFieldPrimaryXML)
                                If XMLAttribute IsNot Nothing Then _Database.MinFieldPrimary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.MaximumFieldPrimaryXML)
                                If XMLAttribute IsNot Nothing Then _Database.MaxFieldPrimary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.MinimumFieldSecondaryXML)
                                If XMLAttribute IsNot Nothing Then _Database.MinFieldSecondary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.MaximumFieldSecondaryXML)
                                If XMLAttribute IsNot Nothing Then _Database.MaxFieldSecondary = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.ScoreFieldNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.ScoreField = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.ScoreGradeFieldNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.ScoreGrade = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.TypeNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.Type = CType(Val(XMLAttribute.InnerText), Integer)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.IsDSNBasedNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.IsDSNBased = (Val(XMLAttribute.InnerText) <> 0)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.IsDirectoryBasedNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.IsDirectoryBased = (Val(XMLAttribute.InnerText) <> 0)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.DataSourceNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.DataSource = XMLAttribute.InnerText
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.UserNameNameXML)
                                ' Credentials are decrypted straight from the attribute text, with
                                ' no blank check as FromString has.
                                If XMLAttribute IsNot Nothing Then _Database.Username = Utilities.Decrypt(XMLAttribute.InnerText)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.PasswordNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.Password = Utilities.Decrypt(XMLAttribute.InnerText)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.ConnectionStringNameXML)
                                If XMLAttribute IsNot Nothing Then _Database.ConnectionString = Utilities.Decrypt(XMLAttribute.InnerText)
                                XMLAttribute = XMLChildNode.Attributes.GetNamedItem(ScaledScoreDatabase.IsUnicodeNameXML)
                                ' The hex-to-Unicode step runs after all three credentials are
                                ' decrypted and only when the file's own flag is non-zero; this
                                ' object's IsUnicode property is neither consulted nor updated.
                                If XMLAttribute IsNot Nothing Then
                                    If Val(XMLAttribute.InnerText) <> 0 Then
                                        _Database.Username = Utilities.HexToUnicode(_Database.Username)
                                        _Database.Password = Utilities.HexToUnicode(_Database.Password)
                                        _Database.ConnectionString = Utilities.HexToUnicode(_Database.ConnectionString)
                                    End If
                                End If
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns True if the properties of this object are valid, otherwise False
    ''' </summary>
    ''' <param name="oKey">Answer Key object containing database schema information</param>
    ''' <param name="oException">Exception</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsValid(oKey As Key, ByRef oException As Exception) As Boolean
        ' Validation is a chain of checks; the first that fails puts its message into oException
        ' and the rest are skipped. With Values = None no check runs, so the result is False with
        ' oException left Nothing, which means no lookup rather than an error.
        Try
            ' Reset...
            oException = Nothing
            Select Case _Values
                Case ScaledScoreValues.None
                    ' No scaled score lookup...
                Case Else
                    ' Percentile cannot be combined with Objective or Subjective in either slot.
                    ' For example Values = Percentile, CriteriaPrimary = Overall,
                    ' CriteriaSecondary = Subjective fails here, while Percentile with Overall and
                    ' LearningObjective goes on to the database checks.
                    If _Values = ScaledScoreValues.Percentile AndAlso (_CriteriaPrimary = ScaledScoreCriteria.Objective OrElse _CriteriaPrimary = ScaledScoreCriteria.Subjective OrElse _CriteriaSecondary = ScaledScoreCriteria.Objective OrElse _CriteriaSecondary = ScaledScoreCriteria.Subjective) Then
                        ' Percentile score...
                        oException = New Exception(My.Resources.ExceptionPercentileLookup)
                    Else
                        ' Validate lookup criteria...
                        If _CriteriaPrimary <> ScaledScoreCriteria.None Then
                            ' Database checks run in order: a valid connection with Type not below
                            ' 0, a non-blank connection string, a score field, then the primary
                            ' minimum and maximum fields, whose two failures share one message.
                            If _Database.IsConnectionValid AndAlso _Database.Type > -1 Then
                                If Not String.IsNullOrWhiteSpace(_Database.ConnectionString) Then
                                    If Not String.IsNullOrWhiteSpace(_Database.ScoreField) Then
                                        If Not String.IsNullOrWhiteSpace(_Database.MinFieldPrimary) Then
                                            If Not String.IsNullOrWhiteSpace(_Database.MaxFieldPrimary) Then
                                                ' oKey is dereferenced only when a criterion is
                                                ' LearningObjective, because OrElse skips the Find
                                                ' call otherwise; in that case the named objective
                                                ' must be found in oKey.Objectives.
                                                If _CriteriaPrimary <> ScaledScoreCriteria.LearningObjective OrElse oKey.Objectives.Find(_LearningObjectivePrimary) IsNot Nothing Then
                                                    If _CriteriaSecondary <> ScaledScoreCriteria.None Then
                                                        ' Secondary fields matter only when a secondary
                                                        ' criterion is set; then both the minimum and
                                                        ' maximum secondary field names must be non-blank,
                                                        ' otherwise the secondary min/max message is
                                                        ' recorded.
                                                        If Not String.IsNullOrWhiteSpace(_Database.MinFieldSecondary) And Not String.IsNullOrWhiteSpace(_Database.MaxFieldSecondary) Then
                                                            ' The empty Then branch is the success path: nothing
                                                            ' is recorded when the secondary criterion is not
                                                            ' LearningObjective or its objective is found.
                                                            If _CriteriaSecondary <> ScaledScoreCriteria.LearningObjective OrElse oKey.Objectives.Find(_LearningObjectiveSecondary) IsNot Nothing Then
                                                            Else
                                                                oException = New Exception(String.Format(My.Resources.ExceptionMissingObjective, Name, LearningObjectiveSecondary))
                                                            End If
                                                        Else
                                                            oException = New Exception(My.Resources.ExceptionMissingSecondaryMinMaxScaledScoreField)
                                                        End If
                                                    End If
                                                Else
                                                    oException = New Exception(String.Format(My.Resources.ExceptionMissingObjective, Name, LearningObjectivePrimary))
                                                End If
                                            Else
                                                oException = New Exception(My.Resources.ExceptionMissingPrimaryMinMaxScaledScoreField)
                                            End If
                                        Else
                                            oException = New Exception(My.Resources.ExceptionMissingPrimaryMinMaxScaledScoreField)
                                        End If
                                    Else
                                        oException = New Exception(My.Resources.ExceptionMissingScaledScoreField)
                                    End If
                                Else
                                    oException = New Exception(My.Resources.ExceptionInvalidDatabaseConnection)
                                End If
                            Else
                                oException = New Exception(My.Resources.ExceptionInvalidDatabaseConnection)
                            End If
                        Else
                            oException = New Exception(My.Resources.ExceptionInvalidPrimaryDatabaseLookupCriteria)
                        End If
                    End If
            End Select
            ' Both conditions are needed: Values = Total with every check passing gives True, a
            ' recorded exception gives False, and Values = None gives False with no exception.
            Return oException Is Nothing AndAlso _Values <> ScaledScoreValues.None
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region " Properties "
    ' Member variables...
    Private oDB As ScaledScoreDatabase
    Private eScaledScoreValues As ScaledScoreValues
    Private eScaledScoreCriteriaPrimary As ScaledScoreCriteria
    Private eScaledScoreCriteriaSecondary As ScaledScoreCriteria
    Private sScaledScoreName, sLearningObjectivePrimary, sLearningObjectiveSecondary As String
    ' Key constants...
    Private Const ScaledScoreNameKey As String = "ScaledScoreName"
    ''' <summary>
    ''' Key names for the delimited FromString, matched case-insensitively; changing the text of one
    ''' means strings written with the old name no longer set that setting.
    ''' </summary>
    Private Const ScaledScoreCriteriaPrimaryKey As String = "ScaledScoreCriteriaPrimary"
    Private Const ScaledScoreCriteriaSecondaryKey As String = "ScaledScoreCriteriaSecondary"
    Private Const ScaledScoreValuesKey As String = "ScaledScoreValues"
    Private Const ScaledScoreLearningObjectivePrimaryKey As String = "ScaledScoreLearningObjectivePrimary"
    Private Const ScaledScoreLearningObjectiveSecondaryKey As String = "ScaledScoreLearningObjectiveSecondary"
    Private Const ScaledScorePrecisionKey As String = "ScaledScorePrecision"
    ' XML constants...
    Private Const XMLElementNameParent As String = "ScaledScoresLookup"
    ''' <summary>
    ''' Element and attribute names shared by ExportXML and ImportXML; renaming any of them makes
    ''' earlier exported files either fail to import or leave that setting at its Reset default.
    ''' </summary>
    Private Const XMLElementNameScaledScores As String = "ScaledScores"
    Private Const XMLAttributeNameTypeName As String = "Type"
    Private Const XMLAttributeNameVersionName As String = "Version"
    Private Const XMLAttributeNameScaledScoreName As String = "Name"
    Private Const ScaledScoreCriteriaPrimaryNameXML As String = "Criteria1"
    Private Const ScaledScoreCriteriaSecondaryNameXML As String = "Criteria2"
    Private Const ScaledScoreValuesNameXML As String = "Values"
    Private Const ScaledScoreLearningObjectivePrimaryNameXML As String = "LearningObjectivePrimary"
    Private Const ScaledScoreLearningObjectiveSecondaryNameXML As String = "LearningObjectiveSecondary"
    Private Const ScaledScorePrecisionNameXML As String = "Precision"
    ' Precision limits...
    Private _Precision As Integer = -1
    ''' <summary>
    ''' Name of the ScaledScore lookup table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name As String
    ''' <summary>
    ''' Lookup values
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Values As ScaledScoreValues
    ''' <summary>
    ''' Primary lookup criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CriteriaPrimary As ScaledScoreCriteria
    ''' <summary>
    ''' Secondary lookup criteria
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CriteriaSecondary As ScaledScoreCriteria
    ''' <summary>
    ''' Primary learning objective
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LearningObjectivePrimary As String
    ''' <summary>
    ''' Secondary learning objective
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LearningObjectiveSecondary As String
    ''' <summary>
    ''' Associated database table used for looking up the appropriate scaled score against 1 or 2 user determined values (defined by the ScaleScoreCriteria properities)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Database As ScaledScoreDatabase
    ''' <summary>
    ''' Number of decimal places the value should be formatted to
    ''' </summary>
    ''' <value>Valid values range from -1 to 9. -1: Will not format the value. 0: Whole number, 1 to 9: Number of decimal places</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Precision() As Integer
        Get
            Return _Precision
        End Get
        Set(value As Integer)
            ' Clamps to the documented -1 to 9 range: 12 stores 9, -5 stores -1, and 3 stores 3.
            value = Math.Max(value, -1)
            value = Math.Min(value, 9)
            _Precision = value
        End Set
    End Property
    ''' <summary>
    ''' True if we are dealing with Unicode set data, otherwise False. Used in serialize/deserialize
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property IsUnicode As Boolean
#End Region

End Class
