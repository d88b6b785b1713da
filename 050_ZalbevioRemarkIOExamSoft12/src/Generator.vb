' Exports a grid of scanned answer data to a comma-separated file, using a Remark template to
' decide which grid columns are graded objective questions. Save drives the work: it loads the
' template named by the host IO object, finds the student ID and test version columns (prompting
' the user if needed), filters the answer columns, and writes each row to a temporary file. It
' then shows the collected warnings and copies the file to the destination. StandardizeAnswer and
' ConvertToStandardSchema turn raw answers into letters A–J. Errors go through the nested
' ErrorHandler, which uses the host error object stored by SetError, or else a log file or a
' message box.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports Open.Collections
Imports Zalbevio.Remark.Template
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> _
<ComClass(Generator.ClassId, Generator.InterfaceId, Generator.EventsId)> _
<Guid("e0be9ce2-a666-42b0-a5e7-1ffa65a49e96")> _
Public Class Generator

#Region "  Member Variables   "

    Public Const ClassId As String = "e0be9ce2-a666-42b0-a5e7-1ffa65a49e96"
    Public Const InterfaceId As String = "c22e7d90-0ed4-48e4-b21c-615539b11f2b"
    Public Const EventsId As String = "4fcf0d7c-32da-41b2-ae77-7c8e1112296f"

    Private _PreparedData As List(Of List(Of String))
    ''' <summary>
    ''' Warnings gathered during one export and shown before the file is written; Save clears it at
    ''' the start of every call, and BuildDataGrid appends to it as well.
    ''' </summary>
    Private _AssumptionMessages As New List(Of String)
    Private _AcceptedAnswerChoices As Char() = {"A"c, "B"c, "C"c, "D"c, "E"c, "F"c, "G"c, "H"c, "I"c, "J"c}
    ''' <summary>
    ''' Only a single character from A to D counts as a valid test version; anything else is written
    ''' as version A and flagged.
    ''' </summary>
    Private _AcceptedTestVersionChoices As Char() = {"A"c, "B"c, "C"c, "D"c}

    ''' <summary>
    ''' Column layout of each written record: student ID at 0, test version at 1, an always-empty
    ''' field at 2, and answers from 3 onward.
    ''' </summary>
    Private Const iDataStudentIDIndex As Integer = 0
    Private Const iDataTestVersionIndex As Integer = 1
    Private Const iDataBlankIndex As Integer = 2
    Private Const iDataFirstQuestionIndex As Integer = 3

#End Region

#Region "  Nested Classes  "

    ''' <summary>
    ''' Routes errors and pre-save warnings either to the host's error object or to the user; oError
    ''' is Shared, so one SetError call applies to every Generator instance.
    ''' </summary>
    Friend Class ErrorHandler
        ''' <summary>
        ''' Late-bound host error object; it is expected to expose Style, Silent and RaiseError.
        ''' </summary>
        Public Shared Property oError As Object

        ''' <summary>
        ''' The message is formatted from the ExceptionMessage resource. If a host error object is
        ''' set, the error is raised through it; otherwise the text is appended to Error.log in the
        ''' application base directory. If either path throws, a message box is shown instead,
        ''' unless the host object is present and silent.
        ''' </summary>
        Public Shared Sub DisplayError(ByVal iLineNumber As Integer _
                            , ByVal sMessage As String _
                            , ByVal sLocation As String _
                            , ByVal iErrorNumber As Integer)
            Try
                Dim sReplacedMessage As String = String.Format(My.Resources.ExceptionMessage _
                                                        , vbNewLine & vbNewLine _
                                                        , CStr(iErrorNumber) _
                                                        , sMessage _
                                                        , vbNewLine & vbNewLine & sLocation _
                                                        , vbNewLine & iLineNumber)
                If (oError IsNot Nothing) Then
                    ' Style is set to 0 before raising on the host object, with level 1 passed to
                    ' RaiseError.
                    oError.Style = 0
                    oError.RaiseError(iErrorNumber, 1, sMessage, sLocation & ",  Line:" & iLineNumber, My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
                Else
                    Dim sErrorFile As String = AppDomain.CurrentDomain.BaseDirectory & "Error.log"
                    Using swWriter As StreamWriter = New StreamWriter(sErrorFile, True)
                        swWriter.WriteLine(sReplacedMessage)
                        swWriter.Close()
                    End Using
                End If
            Catch ex As Exception
                If oError Is Nothing OrElse Not oError.Silent Then
                    MessageBox.Show(String.Format(My.Resources.ExceptionMessage, vbNewLine & vbNewLine _
                            , CStr(iErrorNumber) _
                            , sMessage _
                            , vbNewLine & vbNewLine & sLocation _
                            , vbNewLine & iLineNumber), My.Application.Info.Title, MessageBoxButtons.OK)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Joins all warnings, each followed by an extra blank line. It returns True when saving
        ''' should go on. In silent mode the text is raised on the host with code 0 and level 2, and
        ''' saving continues. Otherwise OK continues and Cancel stops. Any failure, including no
        ''' error object having been set, returns False, so the save is cancelled.
        ''' </summary>
        Public Shared Function DisplayPreSaveWarnings(ByRef oMessages As List(Of String)) As Boolean
            Try
                Dim oMessage As New Text.StringBuilder
                For Each sMessage As String In oMessages
                    oMessage.AppendLine(sMessage & vbNewLine)
                Next sMessage
                If oError.Silent Then
                    oError.RaiseError(0, 2, oMessage.ToString)
                    Return True
                Else
                    Return (MessageBox.Show(oMessage.ToString, My.Resources.ResultMessageBoxTitle _
                                                    , MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK)
                End If
            Catch ex As Exception
                DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, My.Application.Info.Title, enumExceptionType.CustomError)
                Return False
            End Try
        End Function        'END DisplayPreSaveWarnings
    End Class   'END class ErrorHandler

#End Region

#Region "  Generator Functions  "

    ''' <summary>
    ''' Returns True only when the destination file was written. Every failure is reported through
    ''' ErrorHandler and yields False. SetError should be called first, because the column prompt
    ''' and the warning dialog both read ErrorHandler.oError.
    ''' </summary>
    Public Function Save(ByRef oIO As System.Object, ByVal oGrid As System.Object) As Boolean
        Dim bResult As Boolean
        Dim iColStudentIDIndex As Integer, iColTestVersionIndex As Integer, iRow As Integer, iCol As Integer
        Dim iQuestionIndex As Integer
        Dim bMissingIDRecord As Boolean, bInvalidVersionRecord As Boolean, bTemplateIsInvalid As Boolean
        Dim bCancelled As Boolean
        Try
            ' Warnings must not carry over from an earlier export.
            _AssumptionMessages.Clear()
            ' The template is disposed when this block ends, including on an early Return.
            Using oTemplate As Template.Template = Template.Template.Get("YOUR_SIGNATURE", "YOUR_PASSWORD")
                Dim sTemplateFileName As String = oIO.TemplateName
                ' A missing template file or a failed Read throws TemplateLoadFailed. The general
                ' Exception handler below reports it, and Save returns False.
                If (File.Exists(sTemplateFileName) AndAlso oTemplate.Read(sTemplateFileName, False)) Then
                    Dim sCurrentRecord As New Text.StringBuilder
                    ' When no usable student ID column is found or chosen, Save returns False
                    ' without writing anything or raising an error.
                    If Not FindStudentIDAndTestVersionRooIndexes(oIO, oTemplate, iColStudentIDIndex, iColTestVersionIndex) Then Return False
                    ' The ID and version columns are excluded from the answer loop so their values
                    ' are written only in the first two fields of each record.
                    If (iColStudentIDIndex > 0) Then
                        oIO.Columns(iColStudentIDIndex).FieldInclude = False
                    End If
                    If (iColTestVersionIndex > 0) Then
                        oIO.Columns(iColTestVersionIndex).FieldInclude = False
                    End If
                    ' Grid columns are 1-based, and GetField takes a zero-based index, hence
                    ' iColIndex - 1.
                    For iColIndex As Object = 1 To oIO.Columns.Count
                        Dim oField As Field = oTemplate.GetField(iColIndex - 1, iRow, iCol, iQuestionIndex)
                        With oIO.Columns(iColIndex)
                            If .FieldInclude AndAlso oField IsNot Nothing AndAlso oField.Questions.Exists(iQuestionIndex) Then
                                ' A column stays included only if its template question is graded
                                ' objective and has fewer than 10 answer choices. For example, a
                                ' column whose question has 12 choices is dropped and the
                                ' invalid-template warning is raised.
                                oIO.Columns(iColIndex).FieldInclude = (oIO.Columns(iColIndex).FieldInclude AndAlso oField.Questions(iQuestionIndex).IsGradedObjective AndAlso oIO.Columns(iColIndex).AnswerList.Count < 10)
                                If (Not oIO.Columns(iColIndex).FieldInclude) Then
                                    bTemplateIsInvalid = True
                                End If
                            End If
                        End With
                    Next iColIndex
                    If (bTemplateIsInvalid) Then
                        _AssumptionMessages.Add(My.Resources.InvalidTemplateWarning)
                    End If
                    If (iColTestVersionIndex < 1) Then
                        _AssumptionMessages.Add(My.Resources.MissingTestVersionMessage)
                    End If
                    ' Writing to a temporary file first means the destination is replaced only
                    ' after every row has been exported and the user has confirmed; the Finally
                    ' block deletes the temporary file in every case.
                    Dim sTempFileName As String = FileIO.FileSystem.GetTempFileName()
                    Try
                    Using swWriter As New StreamWriter(sTempFileName)
                        Dim sTemp As Object
                        For iRowIndex As Integer = oIO.FirstRow To oIO.LastRow
                            sTemp = Nothing
                            ' GetText fills sTemp by reference with the text of the cell at the
                            ' given column and row.
                            oGrid.GetText(iColStudentIDIndex, iRowIndex, sTemp)

                            ' Commas inside the ID are turned into dashes so the ID cannot split
                            ' the comma-separated record.
                            sCurrentRecord.Append(sTemp.ToString.Replace(",", "-") & ",")
                            bMissingIDRecord = bMissingIDRecord OrElse String.IsNullOrWhiteSpace(sTemp.ToString)
                            If (iColTestVersionIndex > 0) Then
                                sTemp = Nothing
                                oGrid.GetText(iColTestVersionIndex, iRowIndex, sTemp)
                                ' Example: "B" passes and is written as "B,,". A blank cell, "AB"
                                ' or "E" is written as "A,," and sets the invalid-version flag.
                                If (sTemp.ToString.Length <> 1 OrElse Not _AcceptedTestVersionChoices.Contains(CChar(sTemp.ToString))) Then
                                    bInvalidVersionRecord = True
                                    sCurrentRecord.Append("A,,")
                                Else
                                    sCurrentRecord.Append(sTemp.ToString & ",,")
                                End If
                            Else
                                ' With no test version column, every row defaults to version A,
                                ' followed by the empty third field.
                                sCurrentRecord.Append("A,,")
                            End If
                            For iColIndex As Integer = 1 To oIO.Columns.Count
                                With oIO.Columns(iColIndex)
                                    If .FieldInclude Then
                                        sTemp = Nothing
                                        oGrid.GetText(iColIndex, iRowIndex, sTemp)
                                        ' Only included columns are written, in grid order, so the
                                        ' field positions match the columns kept by the filter
                                        ' above.
                                        sCurrentRecord.Append(StandardizeAnswer(sTemp.ToString, oIO.Columns(iColIndex)) & ",")     'resolved questions get values
                                    End If
                                End With        'END WITH 
                            Next iColIndex
                            ' TrimEnd removes the final separator and any run of trailing empty
                            ' fields. Example: "12,A,,B,," becomes "12,A,,B". Blank answers come
                            ' back as a single space, so they are kept.
                            swWriter.WriteLine(sCurrentRecord.ToString.TrimEnd(","c))
                            sCurrentRecord.Clear()
                        Next iRowIndex
                        swWriter.Flush()
                    End Using
                    If bMissingIDRecord Then
                        _AssumptionMessages.Add(My.Resources.StudentMissingIDMessage)
                    End If
                    If (bInvalidVersionRecord) Then
                        _AssumptionMessages.Add(My.Resources.InvalidTestVersionMessage)
                    End If
                    If (File.Exists(sTempFileName)) Then

                        ' Warnings are skipped when the invalid-version message is the only one.
                        ' Example: invalid versions alone are saved without a dialog, while
                        ' invalid versions plus a missing ID show both messages.
                        If (_AssumptionMessages.Count > 0 AndAlso _
                            Not ((_AssumptionMessages.Count = 1 AndAlso bInvalidVersionRecord))) Then
                            If Not ErrorHandler.DisplayPreSaveWarnings(_AssumptionMessages) Then bCancelled = True
                        End If
                        If Not bCancelled Then
                            ' An existing destination file is overwritten.
                            File.Copy(sTempFileName, oIO.FileName, True)
                            bResult = True
                        End If
                    End If         'END IF file exists
                    Finally
                        File.Delete(sTempFileName)
                    End Try
                Else
                    Throw New Exception(My.Resources.TemplateLoadFailed)    'bail. if we can't find the template anyway
                End If              'END IF Template read
            End Using
        Catch ex As IOException
            ' IOException derives from SystemException, so it has to be caught first to be
            ' reported as an IO error. The reported line number is that of the frame built here,
            ' not of the throwing statement.
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.IOError)
        Catch ex As SystemException
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.SystemException)
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
        End Try
        Return bResult
    End Function        'END Save

    ''' <summary>
    ''' Builds a 2-D array with one row per grid row: the student ID in column 0, the version in
    ''' column 1, and standardized answers from column 3 onward. It reads cells by moving the grid's
    ''' current Row and Col.
    ''' </summary>
    Private Function BuildDataGrid(ByRef oIO As Object _
                                   , ByRef oGrid As Object _
                                   , oIncludedColumnIndexes As List(Of Integer) _
                                   , ByVal iRooStudentIDIndex As Integer _
                                   , ByVal iRooTestVersionIndex As Integer) As String(,)
        Dim iDataRow As Integer
        Try
            ' Answer data starts at array column 3, matching the record layout constants.
            Dim iCurrentColumn As Integer = 3
            Dim sCurrentData As String = String.Empty
            Dim sAnswerChoice As String = String.Empty
            Dim sCurrentTestVersion As String = String.Empty
            Dim sErrorMessage As String = String.Empty
            'This is setup so that columns can be added and moved without having to recode this method.  Just add a column to the spreadsheet and setup it up based on the Column Name.

            Dim sDataArray(oIO.LastRow - oIO.FirstRow, oIO.Columns.Count + 3) As String

            If (iRooTestVersionIndex < 1) Then
                _AssumptionMessages.Add(My.Resources.MissingTestVersionMessage)
            End If
            For iRow As Integer = oIO.FirstRow To oIO.LastRow
                oGrid.Row = iRow
                If (iRooTestVersionIndex > 0) Then
                    oGrid.Col = iRooTestVersionIndex
                    If Not _AcceptedTestVersionChoices.Contains(CChar(oGrid.Text)) OrElse (oGrid.Text.Length <> 1) Then
                        oGrid.Col = iRooStudentIDIndex
                        sCurrentTestVersion = oGrid.Text
                        oGrid.Col = iRooTestVersionIndex
                        If (String.IsNullOrWhiteSpace(sErrorMessage) AndAlso Not String.IsNullOrWhiteSpace(sCurrentTestVersion)) Then
                            sErrorMessage &= My.Resources.InvalidTestVersionMessage
                        End If
                        Continue For
                    End If
                Else
                    sDataArray(iDataRow, 1) = sCurrentData
                End If

                For iCol As Integer = 1 To oIO.Columns.Count
                    '#################################################################################
                    '  iCol is not an actual column number unless Respondent ID and Test version
                    '  are always the first two columns.
                    '  The ONLY way to make this dynamic is to iterate through the Columns on the
                    '  Rooworld spreadsheet
                    '##################################################################################
                    Dim oColumn As Object = oIO.Columns(iCol)
                    oGrid.Col = iCol
                    If iCol = iRooStudentIDIndex Then
                        Dim sCurrentStudentID As String = oGrid.Text
                        sCurrentStudentID = sCurrentStudentID.Replace(",", "-")
                        sDataArray(iDataRow, 0) = sCurrentStudentID

                    ElseIf (iCol = iRooTestVersionIndex) Then
                        sDataArray(iDataRow, 1) = oGrid.Text
                    Else
                        If oIncludedColumnIndexes.Contains(iCol) Then
                            sAnswerChoice = StandardizeAnswer(oGrid.Text, oIO.Columns(iCol))
                            If Not String.IsNullOrWhiteSpace(sAnswerChoice) Then sDataArray(iDataRow, iCurrentColumn) = sAnswerChoice
                        End If
                        ' Advances for every column other than ID and version, included or not, so
                        ' an answer keeps the array position that matches its grid position.
                        iCurrentColumn = iCurrentColumn + 1
                    End If
                Next iCol
                iDataRow = iDataRow + 1
                iCurrentColumn = 3
            Next iRow
            ' At most one invalid-version message is added per call, however many rows fail.
            If (Not String.IsNullOrWhiteSpace(sErrorMessage)) Then
                _AssumptionMessages.Add(sErrorMessage)
            End If
            Return sDataArray
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.GeneralError)
            Return Nothing
        End Try
    End Function     'END BuildDataArray

    ''' <summary>
    ''' Blank input gives a single space. With no answer list, the raw text passes through
    ''' unchanged. With 1 to 9 choices, each answer becomes its choice letter. With 10 or more
    ''' choices nothing matches, so the result stays a space. Commas in the result become spaces to
    ''' keep the record's field count.
    ''' </summary>
    Private Function StandardizeAnswer(ByVal sRawData As String _
                            , ByRef oParentQuestion As Object _
                            ) As String
        Try
            Dim cStandardData As String = " "
            If Not String.IsNullOrWhiteSpace(sRawData) Then

                Select Case (oParentQuestion.AnswerList.Count)
                    Case (0) : cStandardData = sRawData
                    Case Is < 10    'MCQ Question
                        ' Multi-select cells look like "(x,y)". Example: "(Red,Blue)" with choices
                        ' [Red, Green, Blue] gives " " & "A " & "C ", which trims to "A C".
                        If sRawData.Chars(0) = "("c AndAlso sRawData.Length > 1 Then     'multi select
                            sRawData = sRawData.Split("("c, ")"c)(1)
                            Dim aMultiSelectResults As String() = sRawData.Split(","c)
                            For Each cAnswer As String In aMultiSelectResults
                                cStandardData &= ConvertToStandardSchema(cAnswer, oParentQuestion.AnswerList)
                            Next
                            cStandardData = cStandardData.Trim
                        Else
                            cStandardData = ConvertToStandardSchema(sRawData, oParentQuestion.AnswerList).Trim
                        End If
                End Select      'END at least one answer choice has been selected SELECT
            End If      'END IF null or whitespace
            Return cStandardData.Replace(","c, " "c)
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
            Return Nothing
        End Try
    End Function        'END StandardizeData

    ''' <summary>
    ''' Does a linear, 1-based search of the choice list and maps the matching position to a letter
    ''' with a trailing space, so multi-select results can be concatenated. Example: "Blue" at
    ''' position 3 gives "C ". When nothing matches, the loop ends at Count + 1, and the check below
    ''' returns an empty string.
    ''' </summary>
    Private Function ConvertToStandardSchema(ByVal cRawAnswer As String, ByVal oOriginalAnswerChoices As Object) As String
        Try
            Dim iAnswerChoiceIndex As Integer
            For iAnswerChoiceIndex = 1 To oOriginalAnswerChoices.Count
                If cRawAnswer = CStr(oOriginalAnswerChoices(iAnswerChoiceIndex)) Then
                    Exit For
                End If      'find the index of the value, track the index, then return the value at said index from the standard questions array
            Next iAnswerChoiceIndex
            If iAnswerChoiceIndex <= oOriginalAnswerChoices.Count Then
                Select Case iAnswerChoiceIndex
                    Case 1 : Return "A "
                    Case 2 : Return "B "
                    Case 3 : Return "C "
                    Case 4 : Return "D "
                    Case 5 : Return "E "
                    Case 6 : Return "F "
                    Case 7 : Return "G "
                    Case 8 : Return "H "
                    Case 9 : Return "I "
                    Case 10 : Return "J "
                    Case Else
                        Return String.Empty
                End Select
            Else        'END IF found the answer choice
                Return String.Empty
            End If      'Should ALWAYS find the answer choice!!!
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
            Return Nothing
        End Try
    End Function        'END ConvertToStandardSchema

    ''' <summary>
    ''' Looks up a grid column by field name, ignoring case and surrounding spaces. It returns the
    ''' 1-based column, -1 for a blank title or no match, and -2 if the lookup throws.
    ''' </summary>
    Private Function FindRooColumn(ByVal sTitle As String, ByRef oIO As Object) As Integer
        'iterate through the Rooworld columns to compare the template question's name to the input screen's
        Try
            If (String.IsNullOrEmpty(sTitle) OrElse (String.IsNullOrWhiteSpace(sTitle) OrElse (sTitle Is Nothing))) Then Return (-1)

            For iCurrentCol As Integer = 1 To oIO.Columns.Count
                If (String.Compare(oIO.Columns(iCurrentCol).FieldName.Trim(), sTitle.Trim(), True) = 0) Then
                    Return iCurrentCol
                End If
            Next iCurrentCol
            Return (-1) 'in case we don't end up finding anything, return error number

        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
            Return (-2)
        End Try
    End Function        'END FindCurrentQuestionColumn
    ''' <summary>
    ''' Both indexes are 1-based grid columns. If either was not found in the template, the
    ''' requirements form opens pre-filled. Success needs only a positive student ID, so a missing
    ''' test version still lets Save go on with version A. In silent mode the form is never shown
    ''' and the call fails.
    ''' </summary>
    Private Function FindStudentIDAndTestVersionRooIndexes(ByRef oIO As Object, oTemplate As Template.Template, ByRef iStudentIDIndex As Integer, ByRef iTestVersionIndex As Integer) As Boolean
        Try
            iStudentIDIndex = FindRespondentIDIndex(oIO, oTemplate)
            iTestVersionIndex = FindTestVersionIndex(oTemplate)
            If (iStudentIDIndex <= 0 OrElse iTestVersionIndex <= 0) Then
                Using Form As New frmRequirements(oIO, iStudentIDIndex, iTestVersionIndex)
                    If (Not ErrorHandler.oError.Silent AndAlso Form.ShowDialog() = DialogResult.OK) Then
                        iStudentIDIndex = Form.ResultStudentIDIndex
                        iTestVersionIndex = Form.ResultTestVersionIndex
                        Return iStudentIDIndex > 0
                    Else
                        Return False
                    End If
                End Using
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
            Return False
        End Try
    End Function        'END FindStudentIDAndTestVersionIndexes

    ''' <summary>
    ''' Returns the grid column of the first respondent-ID question, found page by page, field by
    ''' field and question by question. Adding 1 turns the template's zero-based index into a
    ''' 1-based column. It returns 0 when no such question exists, which triggers the prompt.
    ''' </summary>
    Private Function FindRespondentIDIndex(ByRef oIO As Object, oTemplate As Template.Template) As Integer
        Try
            For Each Page As Page In oTemplate.Pages.Values
                For Each Field As Field In Page.Fields.Values
                    For Each Question As Question In Field.Questions.Values
                        If (Question.RespondentID) Then
                            Return Question.ReturnTemplateBasedIndex + 1
                        End If
                    Next Question
                Next Field
            Next Page
            'shouldn't ever get here. if we got our signal from the RemarkOMR form
            Return 0
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.CustomError)
            Return False
        End Try

    End Function    'END FindStudentIDAndTestVersionIndexes

    Private Function FindTestVersionIndex(oTemplate As Template.Template) As String
        Try
            Dim iPageIndex As Integer = 0
            Dim iFieldIndex As Integer = 0
            Dim iQuestionIndex As Integer = 0
            ' The page, field and question indexes are passed by reference starting at 0. Adding 1
            ' maps the zero-based result to a grid column, and a template error returns 0, which
            ' triggers the prompt.
            Return DirectCast(oTemplate, Template.Template).GetTestVersionIndex(iPageIndex, iFieldIndex, iQuestionIndex) + 1   'Test Version Indexes are zero-based
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, enumExceptionType.TemplateError)
            Return 0
        End Try
    End Function        'END FindTestVersionIndex

    ''' <summary>
    ''' Stores the host error object that every ErrorHandler call uses; call it before Save so
    ''' prompts, silent mode and error raising work.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        ErrorHandler.oError = oErr
        Return True
    End Function  'Set Error

#End Region

End Class       'END class Generator
