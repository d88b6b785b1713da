' Exports scanned test results from a host grid into a comma-separated answer file, using a form
' template to decide which columns are objective questions. Save drives the work: it reads the
' template, resolves the student ID and test version columns (asking the user if needed) and drops
' columns whose questions cannot be mapped to letters. It then writes one line per grid row to a
' temporary file through StandardizeAnswer and ConvertToStandardSchema. The temporary file is
' copied to the destination only after any collected warnings are shown and accepted. Failures are
' routed through the nested ErrorHandler, which uses a shared host error object when SetError has
' supplied one.
Imports Zalbevio.Remark
Imports System.Text
Imports System.IO

''' <summary>
''' ComClass exposes Generator to COM under the three identifiers declared below; changing them
''' changes the identity registered clients bind to.
''' </summary>
<ComClass(Generator.ClassId, Generator.InterfaceId, Generator.EventsId)> _
Public Class Generator
    Public Const ClassId As String = "A3BF6149-2BC9-464A-8AF8-42BFFAAC7500"
    Public Const InterfaceId As String = "850661AC-6D59-4948-95C4-2B78F7C06A03"
    Public Const EventsId As String = "DE6C64F3-2A52-4ADB-BFDC-E4F0D8199690"

    'Class members.
    Private _PreparedData As List(Of List(Of String))
    ''' <summary>
    ''' Warnings gathered during one Save call and shown together before the file is copied;
    ''' BuildDataGrid appends to the same list.
    ''' </summary>
    Private _AssumptionMessages As New List(Of String)
    Private _AcceptedAnswerChoices() As Char = {"A"c,
                                                "B"c,
                                                "C"c,
                                                "D"c,
                                                "E"c,
                                                "F"c,
                                                "G"c,
                                                "H"c,
                                                "I"c,
                                                "J"c}
    ''' <summary>
    ''' Only these four single letters are written as a test version; any other value is written
    ''' blank and raises the invalid-version warning.
    ''' </summary>
    Private _AcceptedTestVersionChoices() As Char = {"A"c,
                                                     "B"c,
                                                     "C"c,
                                                     "D"c}

    'Constant Class members.
    Private Const iDataStudentIDIndex = 0
    ''' <summary>
    ''' Field positions in an output row: ID at 0, version at 1, an always-empty field at 2 and
    ''' answers from 3, which is why Save writes ",," after the version.
    ''' </summary>
    Private Const iDataTestVersionIndex = 1
    Private Const iDataBlankIndex = 2
    Private Const iDataFirstQuestionIndex = 3

    ''' <summary>
    ''' COM entry point; passing Nothing makes the main overload create its own template with
    ''' licence credentials.
    ''' </summary>
    Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        Return Save(oIO, oGrid, Nothing)
    End Function

    ''' <summary>
    ''' The export itself. A test hands in a template that is already behind its licence check;
    ''' otherwise the template checks its licence credentials here.
    ''' </summary>
    Friend Function Save(ByRef oIO As Object, ByVal oGrid As Object, ByVal oCheckedTemplate As Template) As Boolean
        Dim bSaved As Boolean = False
        ' Cleared first so warnings from an earlier export on this instance are not shown again.
        _AssumptionMessages.Clear()
        Try
            ' Using disposes whichever template is used when the export ends, including one handed
            ' in by a caller.
            Using oTemplate As Template = If(oCheckedTemplate, New Template("YOUR_LICENSE_ID", "YOUR_LICENSE_KEY"))
                Dim sTemplateName As String = oIO.TemplateName
                ' A missing or unreadable template file ends up in the final catch as error 9000,
                ' and Save returns False.
                If IO.File.Exists(sTemplateName) AndAlso oTemplate.Read(sTemplateName) Then
                    Dim oLine As New StringBuilder()
                    Dim sDefaultWhenBlank As String = String.Empty
                    Dim iRooStudentIDIndex As Integer
                    Dim iRooTestVersionIndex As Integer
                    ' Without a usable ID column nothing is written; the early return still
                    ' disposes the template.
                    If Not FindStudentIDAndTestVersionRooIndexes(oIO, oTemplate, iRooStudentIDIndex, iRooTestVersionIndex) Then Return False
                    ' ID and version are written in their own leading fields, so their columns are
                    ' kept out of the answer loop.
                    If iRooStudentIDIndex > 0 Then
                        oIO.Columns(iRooStudentIDIndex).FieldInclude = False
                    End If
                    If iRooTestVersionIndex > 0 Then
                        oIO.Columns(iRooTestVersionIndex).FieldInclude = False
                    End If
                    Dim iCol As Object
                    Dim bBadOrMissingID As Boolean
                    Dim bBadOrMissingVersion As Boolean
                    Dim bOutOfSchema As Boolean
                    ' Grid columns are 1-based and template fields 0-based, so grid column c is
                    ' looked up as field c - 1.
                    For iCol = 1 To oIO.Columns.Count
                        Dim iPageNumber As Integer
                        Dim iFieldNumber As Integer
                        Dim iQuestionNumber As Integer
                        Dim oField As Field = oTemplate.GetField(CInt(iCol - 1), iPageNumber, iFieldNumber, iQuestionNumber)
                        If oIO.Columns(iCol).FieldInclude AndAlso oField IsNot Nothing AndAlso oField.Questions.Exists(iQuestionNumber) Then
                            ' A column stays in only if its question is graded objective and has
                            ' fewer than ten answer choices; for example, a column with twelve
                            ' choices is dropped and sets the out-of-schema warning.
                            oIO.Columns(iCol).FieldInclude = oIO.Columns(iCol).FieldInclude AndAlso oField.Questions.Item(iQuestionNumber).IsGradedObjective AndAlso oIO.Columns(iCol).AnswerList.Count < 10
                            If Not oIO.Columns(iCol).FieldInclude Then bOutOfSchema = True
                        End If
                    Next
                    If bOutOfSchema Then
                        _AssumptionMessages.Add(My.Resources.Resources.InvalidTemplateWarning)
                    End If
                    If iRooTestVersionIndex < 1 Then
                        _AssumptionMessages.Add(My.Resources.Resources.MissingTestVersionMessage)
                    End If
                    ' Rows go to a temporary file first so the destination is replaced only after
                    ' the warnings are accepted; the Finally below removes it in every case.
                    Dim sOutputFile As String = Microsoft.VisualBasic.FileIO.FileSystem.GetTempFileName()
                    Try
                    Using sw As New StreamWriter(sOutputFile)
                        For iRow As Integer = oIO.FirstRow To oIO.LastRow
                            Dim oText As Object = Nothing
                            oGrid.GetText(iRooStudentIDIndex, iRow, oText)
                            ' Commas inside an ID become hyphens so the ID cannot spill into the
                            ' next field.
                            oLine.Append(oText.ToString().Replace(",", "-") & ",")

                            ' Sticky flag: once any row has a blank ID it stays True for the rest
                            ' of the rows.
                            If bBadOrMissingID = False AndAlso Not String.IsNullOrWhiteSpace(oText.ToString()) Then
                                bBadOrMissingID = False
                            Else
                                bBadOrMissingID = True
                            End If

                            If iRooTestVersionIndex > 0 Then
                                oText = Nothing
                                oGrid.GetText(iRooTestVersionIndex, iRow, oText)
                                ' The value must be exactly one of A to D; "AB" or "b" writes an
                                ' empty version instead.
                                If oText.ToString().Length = 1 AndAlso _AcceptedTestVersionChoices.Contains(CChar(oText.ToString())) Then
                                    oLine.Append(oText.ToString() & ",,")
                                Else
                                    bBadOrMissingVersion = True
                                    oLine.Append(String.Concat(sDefaultWhenBlank, ",,"))
                                End If
                            Else
                                oLine.Append(String.Concat(sDefaultWhenBlank, ",,"))
                            End If
                            ' Answers follow in grid column order, only for columns still marked
                            ' FieldInclude.
                            For iColumn As Integer = 1 To oIO.Columns.Count
                                If oIO.Columns(iColumn).FieldInclude Then
                                    oText = Nothing
                                    oGrid.GetText(iColumn, iRow, oText)
                                    oLine.Append(StandardizeAnswer(oText.ToString(), oIO.Columns(iColumn)) & ",")
                                End If
                            Next
                            ' Trailing commas are trimmed; ID "12,3", version "B" and answers
                            ' mapping to the first and third choices give "12-3,B,,A,C".
                            sw.WriteLine(oLine.ToString().TrimEnd(","c))
                            oLine.Clear()
                        Next
                        sw.Flush()
                    End Using


                    If bBadOrMissingID Then
                        _AssumptionMessages.Add(My.Resources.Resources.StudentMissingIDMessage)
                    End If
                    If bBadOrMissingVersion Then
                        _AssumptionMessages.Add(My.Resources.Resources.InvalidTestVersionMessage)
                    End If
                    If (IO.File.Exists(sOutputFile)) Then
                        Dim bCancelled As Boolean = False
                        If _AssumptionMessages.Count > 0 Then
                            ' A lone invalid-version warning is saved without asking; a lone
                            ' missing-version warning still prompts, because bBadOrMissingVersion
                            ' stays False when there is no version column.
                            Dim bIsOnlyMissingVersion As Boolean = _AssumptionMessages.Count = 1 AndAlso bBadOrMissingVersion
                            If Not bIsOnlyMissingVersion Then
                                ' Cancelling leaves the existing destination file untouched and
                                ' Save returns False.
                                If Not ErrorHandler.DisplayPreSaveWarnings(_AssumptionMessages) Then bCancelled = True
                            End If
                        End If
                        If Not bCancelled Then
                            ' Overwrites any existing file at the destination.
                            IO.File.Copy(sOutputFile, oIO.FileName, True)
                            bSaved = True
                        End If
                    End If
                    Finally
                        ' Runs after a cancel or an exception as well, so the temporary file never
                        ' remains.
                        IO.File.Delete(sOutputFile)
                    End Try
                Else
                    ' Reached when the template file is missing or Read returns False.
                    Throw New Exception(My.Resources.Resources.TemplateLoadFailed)
                End If
            End Using
        Catch ex As IOException
            ' IOException is caught ahead of its base SystemException; the codes 1200, 200 and
            ' 9000 tell the three cases apart, and bSaved stays False in each.
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 1200)
        Catch ex As SystemException
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 200)
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
        End Try
        Return bSaved
    End Function

    ''' <summary>
    ''' Developer doc: Scans the data and pulls out the relevant values for each question in the form of a string matrix.
    ''' </summary>
    Private Function BuildDataGrid(ByRef oIO As Object, ByRef oGrid As Object, ByVal oIncludedColumnIndexes As List(Of Integer), ByVal iRooStudentIDIndex As Integer, ByVal iRooTestVersionIndex As Integer) As String(,)
        Try
            Dim iDataRow As Integer = 0
            Dim iDataColumn As Integer = iDataFirstQuestionIndex
            Dim sDefaultWhenBlank As String = String.Empty
            ' VB bounds are upper indexes: FirstRow 2 and LastRow 5 give rows 0 to 3, and columns
            ' run 0 to Count + 3.
            Dim oMetadataMatrix(oIO.LastRow - oIO.FirstRow, oIO.Columns.Count + iDataFirstQuestionIndex) As String
            Dim sRespondentID As String = String.Empty
            Dim sTestVersion As String = String.Empty
            Dim sAngularAnswer As String = String.Empty
            If iRooTestVersionIndex < 1 Then
                _AssumptionMessages.Add(My.Resources.Resources.MissingTestVersionMessage)
            End If

            'Pass the results to the prep data matrix.
            For iRow As Integer = oIO.FirstRow To oIO.LastRow
                oGrid.Row = iRow
                If iRooTestVersionIndex > 0 Then
                    oGrid.Col = iRooTestVersionIndex
                    ' A row with an invalid version is skipped entirely; iDataRow does not
                    ' advance, so later rows move up and unused rows at the bottom stay Nothing.
                    If Not _AcceptedTestVersionChoices.Contains(CChar(oGrid.Text)) OrElse oGrid.Text.Length <> 1 Then
                        oGrid.Col = iRooStudentIDIndex
                        sRespondentID = oGrid.Text
                        oGrid.Col = iRooTestVersionIndex
                        ' Only one invalid-version message is collected for the whole scan, and
                        ' only when the skipped row has an ID.
                        If String.IsNullOrWhiteSpace(sTestVersion) AndAlso Not String.IsNullOrWhiteSpace(sRespondentID) Then
                            sTestVersion &= My.Resources.Resources.InvalidTestVersionMessage
                        End If
                        Continue For
                    End If
                Else
                    ' Without a version column every row gets a blank version.
                    oMetadataMatrix(iDataRow, iDataTestVersionIndex) = sDefaultWhenBlank
                End If
                Dim iCol As Integer
                'Scan from the first column stated to record answers. Make sure the section is not blank.
                For iCol = 1 To oIO.Columns.Count
                    Dim oText As Object = oIO.Columns(iCol)
                    oGrid.Col = iCol
                    If iCol = iRooStudentIDIndex Then
                        Dim sText As String = oGrid.Text
                        sText = sText.Replace(",", "-")
                        oMetadataMatrix(iDataRow, iDataStudentIDIndex) = sText
                    ElseIf iCol = iRooTestVersionIndex Then
                        oMetadataMatrix(iDataRow, iDataTestVersionIndex) = oGrid.Text
                    Else
                        ' iDataColumn advances for every non-ID, non-version column, included or
                        ' not, so positions stay aligned; excluded or blank answers leave the cell
                        ' Nothing.
                        If oIncludedColumnIndexes.Contains(iCol) Then
                            sAngularAnswer = StandardizeAnswer(oGrid.Text, oIO.Columns(iCol))
                            If Not String.IsNullOrWhiteSpace(sAngularAnswer) Then
                                oMetadataMatrix(iDataRow, iDataColumn) = sAngularAnswer
                            End If
                        End If
                        iDataColumn += 1
                    End If
                Next
                iDataRow += 1
                iDataColumn = iDataFirstQuestionIndex
            Next
            ' The collected invalid-version message is added once, after all rows.
            If Not String.IsNullOrWhiteSpace(sTestVersion) Then
                _AssumptionMessages.Add(sTestVersion)
            End If
            Return oMetadataMatrix
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 100)
            ' Returns Nothing after reporting error 100, so callers must handle a missing matrix.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Starts from a single space, so a blank cell still yields " " and keeps its field in the row.
    ''' </summary>
    Private Function StandardizeAnswer(ByVal sRawData As String, ByRef oParentQuestion As Object) As String
        Try
            Dim sUpdatedRawData As String = " "
            If Not String.IsNullOrWhiteSpace(sRawData) Then
                Select Case oParentQuestion.AnswerList.Count
                    ' With no answer choices the raw text passes through, apart from the comma
                    ' replacement at the end.
                    Case Is = 0 'We don't have dynamic answer choices yet.
                        sUpdatedRawData = sRawData
                    ' Lists of ten or more choices match no case and return " ".
                    Case Is < 10
                        If sRawData(0) = "("c AndAlso sRawData.Length > 1 Then
                            ' Takes the text between the first "(" and the next ")"; "(1,3)" with
                            ' choices "1","2","3" becomes " A C ", trimmed to "A C".
                            sRawData = (sRawData.Split(New Char() {"("c, ")"c}))(1)
                            For Each sSingleAnswer As String In sRawData.Split(New Char() {","c})
                                sUpdatedRawData &= ConvertToStandardSchema(sSingleAnswer, oParentQuestion.AnswerList)
                            Next
                            sUpdatedRawData = sUpdatedRawData.Trim()
                        Else
                            ' A single value that matches no choice maps to an empty string rather
                            ' than " ".
                            sUpdatedRawData = ConvertToStandardSchema(sRawData, oParentQuestion.AnswerList).Trim()
                        End If
                End Select
            End If
            ' Commas become spaces so pass-through text such as "x,y" cannot split the CSV field.
            Return sUpdatedRawData.Replace(","c, " "c)
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Linear, 1-based search of the answer choices; if nothing matches, the loop leaves iSegment
    ''' at Count + 1, so the range check fails and "" is returned.
    ''' </summary>
    Private Function ConvertToStandardSchema(ByVal cRawAnswer As String, ByVal oOriginalAnswerChoices As Object) As String
        Try
            Dim iSegment As Integer
            For iSegment = 1 To oOriginalAnswerChoices.Count
                If cRawAnswer = CStr(oOriginalAnswerChoices(iSegment)) Then Exit For
            Next
            If iSegment <= oOriginalAnswerChoices.Count Then
                ' Choice position maps to a letter with a trailing space, so several answers
                ' concatenate space-separated; with choices "Yes","No", "No" gives "B ".
                Select Case iSegment
                    Case 1
                        Return "A "
                    Case 2
                        Return "B "
                    Case 3
                        Return "C "
                    Case 4
                        Return "D "
                    Case 5
                        Return "E "
                    Case 6
                        Return "F "
                    Case 7
                        Return "G "
                    Case 8
                        Return "H "
                    Case 9
                        Return "I "
                    Case 10
                        Return "J "
                    Case Else
                        Return String.Empty
                End Select
            End If
            Return String.Empty
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Developer doc: Used only when the template location cannot be determined. 
    ''' Obtains the location of the rooStudentID column index by the indicated column header name and returns it. If the column is not found, -1 is returned.
    ''' The function is coded to be order-independent.
    ''' </summary>
    ''' <param name="sTitle">Column header title.</param>
    Private Function FindRooColumn(ByVal sTitle As String, ByRef oIO As Object) As Integer
        Try
            'Locates the column index where the respondent ID is stored in rooclientIO.
            If Not String.IsNullOrEmpty(sTitle) AndAlso String.IsNullOrWhiteSpace(sTitle) = False AndAlso Not sTitle Is Nothing Then
                For iColumn As Integer = 1 To oIO.Columns.Count
                    ' Trimmed, case-insensitive header match; the first match wins and its 1-based
                    ' index is returned, -1 means not found and -2 an exception.
                    If String.Compare(oIO.Columns(iColumn).FieldName.Trim(), sTitle.Trim(), True) = 0 Then
                        Return iColumn
                    End If
                Next
            End If
            Return -1
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Resolves both column indexes through the ByRef parameters; True only when a student ID
    ''' column above zero is known.
    ''' </summary>
    Private Function FindStudentIDAndTestVersionRooIndexes(ByRef oIO As Object, ByVal oTemplate As Template, ByRef iStudentIDIndex As Integer, ByRef iTestVersionIndex As Integer) As Boolean
        Try
            iStudentIDIndex = FindRespondentIDIndex(oIO, oTemplate)
            iTestVersionIndex = FindTestVersionIndex(oTemplate)
            ' Only a missing ID prompts; a missing version column is accepted and reported as a
            ' warning by Save.
            If iStudentIDIndex <= 0 Then
                'Could not find the rooStudentID; we must prompt for input.
                Using frmSelectID As New frmRequirements(oIO, iStudentIDIndex, iTestVersionIndex)
                    'Obtain user input.
                    If Not ErrorHandler.oError.Silent AndAlso frmSelectID.ShowDialog() = DialogResult.OK Then
                        iStudentIDIndex = frmSelectID.ResultStudentIDIndex
                        iTestVersionIndex = frmSelectID.ResultTestVersionIndex
                        ' Pressing OK without choosing an ID column still fails.
                        Return iStudentIDIndex > 0
                    Else
                        Return False
                    End If
                End Using
            End If
            Return True
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks pages, fields and questions in their collection order and uses the first question
    ''' flagged as respondent ID.
    ''' </summary>
    Private Function FindRespondentIDIndex(ByRef oIO As Object, ByVal oTemplate As Template) As Integer
        Try
            For Each oPage As Page In oTemplate.Pages.Values
                For Each oField As Field In oPage.Fields.Values
                    For Each oQuestion As Question In oField.Questions.Values
                        If oQuestion.RespondentID Then
                            ' Adds one to match the 1-based grid columns Save uses; 0 means none
                            ' was found and triggers the prompt.
                            Return oQuestion.ReturnTemplateBasedIndex() + 1
                        End If
                    Next
                Next
            Next
            Return 0
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return 0
        End Try
    End Function

    Private Function FindTestVersionIndex(ByVal oTemplate As Template) As String
        Try
            ' Adds one for the same 1-based shift and returns the number as text, which the
            ' caller's Integer receives; "0" on failure makes Save treat the version as missing.
            Return CStr(oTemplate.GetTestVersionIndex() + 1)
        Catch ex As Exception
            ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodInfo.GetCurrentMethod().Name, 202)
            Return CStr(0)
        End Try
    End Function

    ''' <summary>
    ''' Stored in a Shared property, so one host error object serves every Generator instance;
    ''' silent checks and pre-save warnings read it directly.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        ErrorHandler.oError = oErr
        Return True
    End Function

    ''' <summary>
    ''' Central reporting for all methods here: it routes to the host error object when one is set,
    ''' otherwise to a log file and a message box.
    ''' </summary>
    Friend Class ErrorHandler
        Public Shared Property oError As Object
        '-------------------------------------------------------------------------------
        ' Procedure 	: DisplayError
        ' Purpose	: 	Error handler for traps occurring throughout the app
        '-------------------------------------------------------------------------------
        Public Shared Sub DisplayError(ByVal iLineNumber As Integer, ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)
            Try
                ' Format arguments: blank-line separator, error number, message, location, and the
                ' source line of the handler.
                Dim sMsg As String = String.Format(My.Resources.Resources.ExceptionMessage, vbCrLf & vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf & vbCrLf & sLocation, vbCrLf & iLineNumber)
                If oError IsNot Nothing Then
                    oError.Style = 0 'Post delayed dialogs.
                    oError.RaiseError(iErrorNumber, 1, sMessage, sLocation & ",  Line:" & iLineNumber, My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
                Else
                    ' Appends to Error.log beside the application; StreamWriter in append mode
                    ' creates the file if it is absent.
                    Dim sLogFile As String = AppDomain.CurrentDomain.BaseDirectory & "Error.log"
                    Using swLogFile As New StreamWriter(sLogFile, True) 'Holds error information
                        swLogFile.WriteLine(sMsg)
                        swLogFile.Close()
                    End Using
                    MessageBox.Show(sMsg, My.Application.Info.Title, MessageBoxButtons.OK)
                End If
            Catch ex As Exception
                ' Last resort when reporting itself fails; the box is suppressed only when a
                ' silent host object is set.
                If oError Is Nothing OrElse Not oError.Silent Then
                    MessageBox.Show(String.Format(My.Resources.Resources.ExceptionMessage, vbCrLf & vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf & vbCrLf & sLocation, vbCrLf & iLineNumber), My.Application.Info.Title, MessageBoxButtons.OK)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' True means the save may proceed; False cancels it.
        ''' </summary>
        Public Shared Function DisplayPreSaveWarnings(ByRef oMessages As List(Of String)) As Boolean
            Try
                Dim oWarnings As New StringBuilder()
                For Each sWarning As String In oMessages
                    ' Each warning is followed by an empty line so the messages are visually
                    ' separated.
                    oWarnings.AppendLine(sWarning & vbCrLf)
                Next
                ' In silent mode the warnings go to the host as one type-2 error and the save
                ' continues; SetError must have supplied the host object before this runs.
                If oError.Silent Then
                    oError.RaiseError(0, 2, oWarnings.ToString())
                    Return True
                End If
                ' Only OK lets the save continue.
                Return MessageBox.Show(oWarnings.ToString(), My.Resources.Resources.ResultMessageBoxTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.OK
            Catch ex As Exception
                DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, My.Application.Info.Title, 9000)
                ' Any failure here counts as a cancel, so no file is written.
                Return False
            End Try
        End Function
    End Class
End Class
