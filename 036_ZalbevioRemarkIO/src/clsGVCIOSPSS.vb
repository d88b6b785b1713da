' Moves survey data between a grid object and an SPSS sav file, using the template object oIO,
' whose Columns describe each question. Open has ValidateOpen open the file and match every file
' variable to a template column by FieldName or FieldName_code. If that fails, Open can fall back,
' after a warning, to a positional v<column> mapping, and then reads each case into grid cells
' with SetText. Save reads the existing file through OpenAppend when appending, builds the
' variable dictionary in a temporary file, writes the old cases with AppendData and the grid rows
' with WriteData, and only then copies the temporary file over the target. Failures are reported
' through DisplayError, which uses the object given to SetError or, without one, appends to
' Error.log; sMultAnswerArray is shared scratch space for Save's multiple-response sets.
Imports System.Runtime.InteropServices

''' *********************************************************************
''' Name:        clsGVCIOSPSS
'''
''' This class reads and writes data to and from an SPSS 
''' sav file.
''' *********************************************************************


<ComClass(clsGVCIOSPSS.ClassId, clsGVCIOSPSS.InterfaceId, clsGVCIOSPSS.EventsId)> _
Public Class clsGVCIOSPSS

#Region " Class Constructor Information "

    ''' <summary>
    ''' COM registration identifiers for the class, its default interface and its events interface,
    ''' as the ComClass attribute requires. COM clients bind to these values, so changing any of
    ''' them makes the class a different COM type.
    ''' </summary>
    Public Const ClassId As String = "62A2F65A-25EB-4bbb-B921-E4CD49C46C1F"
    Public Const InterfaceId As String = "30FE7890-581E-4695-9F46-8F241929E366"
    Public Const EventsId As String = "1175EDA2-5F42-4dcc-9BFC-8A2929EB56C9"

    ' A creatable COM class must have a Public Sub New() with no parameters
    Public Sub New()
        ' Nothing else is set up here. The error object arrives later through SetError, so until
        ' then DisplayError writes to Error.log instead of showing dialogs.
        MyBase.New()
    End Sub

#Region " Private Member Constants "

    ' return values from called functions
    Private Const GVCIOSPSS_OK As Integer = 0
    ''' <summary>
    ''' The private helpers return only these two values. Callers also compare raw SPSS return codes
    ''' with GVCIOSPSS_OK, because the code treats 0 from any SPSS call as success and any positive
    ''' code as failure.
    ''' </summary>
    Private Const GVCIOSPSS_ERROR As Integer = 1

#End Region

#End Region

    ' warning dialog return values
    Const WARNING_OK As Integer = 1
    ''' <summary>
    ''' Open compares the integer that DisplayError returns for the unmatched-templates warning with
    ''' these values. WARNING_OK runs the positional remap, WARNING_CANCEL abandons the read, and
    ''' any other value keeps the mapping that ValidateOpen built.
    ''' </summary>
    Const WARNING_CANCEL As Integer = 2

    ' answer list for spss multiple response set
    <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPWStr)> _
    Dim sMultAnswerArray() As String

    ' error object
    Dim oError As Object

#Region " Properties "

    ' sets clsGVCError object for reporting errors
    Public Sub SetError(ByRef oErr As Object)
        ' Stored by reference and used by every later DisplayError call. Setting it to Nothing
        ' sends errors back to the Error.log file instead of the error object's dialogs.
        oError = oErr
    End Sub

#End Region

#Region " Public Methods "

    '''*********************************************************************
    ''' Name: clsGVCIOSPSS.Open
    '''
    ' DESC: This function opens the spss file and reads the data into the
    ' data grid object.                                                  
    '''*********************************************************************
    ''' 
    Public Function Open(ByRef oIO As Object, ByRef oGrid As Object) As Boolean

        ' SPSS File Pointer
        Dim iFilePtr As Integer = 0
        Dim iRet As Integer
        ' Cleared by any failed step. Once it is False, the later stages are skipped, and it
        ' becomes the function's result.
        Dim bSucceeded As Boolean = True

        ' Everything inside works on the read handle in iFilePtr, which the Finally block closes
        ' on every path, including early failures and exceptions.
        Try
            Dim iNumQuestions As Integer = 0
            Dim iNumRecords As Integer = 0
            ' These arrays start with a single slot. ValidateOpen receives them ByRef and ReDims
            ' them to iNumQuestions + 1 slots once it has counted the file's variables, so the
            ' sizes here are only starting sizes.
            Dim iQuestionPointerArr(iNumQuestions) As Double ' Handles to spss file variables
            Dim iQuestionColumnArr(iNumQuestions) As Integer ' column references
            Dim iQuestionTypeArr(iNumQuestions) As Integer 'data types
            ' Indexed by template column number. ValidateOpen ReDims it to Columns.Count + 1 and
            ' fills the entries of matched text columns that have answer lists, each mapping a
            ' numeric code, as a Double, to its answer text.
            Dim hshAnswerList(iNumQuestions) As Hashtable
            ' A jagged array with one row per template column; index 0 is unused because columns
            ' are numbered from 1. ValidateOpen creates rows only for multiple-answer columns,
            ' sized AnswerList.Count + 1, and stores in each slot, indexed by answer code, the
            ' handle of that code's 0/1 variable, converted to text.
            Dim sAnswerFieldNames(oIO.Columns.Count)() As String

            ' validate the open process and collect all the needed info about the spss file
            iRet = ValidateOpen(oIO, iFilePtr, iNumQuestions, iNumRecords, iQuestionPointerArr, iQuestionColumnArr, iQuestionTypeArr, hshAnswerList, sAnswerFieldNames)

            ' Stays 0 when validation succeeds; otherwise it holds whatever DisplayError returns
            ' for the warning below.
            Dim iAnswer As Integer = 0
            ' Every ValidateOpen failure leads here: a variable that did not match the template,
            ' an append column with no variable, or a file that could not be opened or counted.
            ' The user is asked whether to go on.
            If iRet <> GVCIOSPSS_OK Then
                iAnswer = DisplayError(New StackTrace(New StackFrame(True)) _
                    .GetFrame(0).GetFileLineNumber(), 0, GVCErrorType.GVCErrorTypeProgram, _
                    My.Resources.Localization.WARNING_UNMATCHED_TEMPLATES, _
                    "GVCIOSPSS - clsGVCIOSPSS.Open", My.Resources.Localization.WARNING_FILE_OPEN_TITLE, My.Resources.Localization.WARNING_YES_BUTTON, My.Resources.Localization.WARNING_NO_BUTTON, "", _
                    GVCErrorDefaultButton.GVCErrorDefaultButton1, "", "", "", False, Nothing, GVCErrorStyle.GVCErrorStyleWarning)
            End If

            Dim oQuestion As Object

            ' A successful ValidateOpen leaves iAnswer at 0, so this positional mapping runs only
            ' after the user accepts the unmatched-templates warning. It then overwrites the
            ' handles, column numbers and answer lists that ValidateOpen built, and maps variables
            ' in file order to the columns Save writes (included, not images). E.g. with column 2
            ' left out, v1, v3 map to columns 1 and 3. With no error object DisplayError returns 0,
            ' which skips both branches and keeps ValidateOpen's mapping.
            If iAnswer = WARNING_OK Then

                ' Column counter for the positional mapping. It starts at 0 and is advanced before
                ' each use, so the first mapped column is 1.
                Dim iColInfo As Integer = 0
                ' Marks which v-numbers already took a column. Save names a variable v<column>, so
                ' this is sized by the template's columns.
                Dim iMajor(oIO.Columns.Count) As Integer
                Dim sVarName As String
                ' Receives the two parts of a name such as v3_2 from Split; the initial three-slot
                ' array is simply replaced by Split's result.
                Dim sSubparts As String() = New String(2) {}

                ' Walks the file's variables by index, 0 to iNumQuestions - 1, which is the order
                ' in which spssGetVarInfo reports them.
                For iQuestion As Integer = 0 To iNumQuestions - 1

                    ' All template columns are taken, so the remaining file variables keep
                    ' whatever column and handle ValidateOpen gave them.
                    If iColInfo = oIO.Columns.Count Then
                        Exit For
                    End If

                    ' The name comes back in a fixed 64-character buffer, padded after the name;
                    ' the two TrimEnd calls below strip the padding.
                    sVarName = Space(64)
                    ' Besides the name, this writes the variable's type straight into
                    ' iQuestionTypeArr: 0 for a numeric variable, otherwise the string width,
                    ' which the read loop uses to size its buffer.
                    iRet = spssGetVarInfo(iFilePtr, iQuestion, sVarName, iQuestionTypeArr(iQuestion)) ' Get the Variable Information
                    ' Any positive SPSS return code stops the remap and, through bSucceeded, the
                    ' whole read.
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                          .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_VARNAME, iQuestion, vbCr, GetErrorDetail(iRet)), _
                          "GVCSIOSPSS - clsGVCIOSPSS.Open", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                        Exit For
                    End If

                    ''' Trim Control Characters From Variable
                    sVarName = sVarName.TrimEnd()
                    ' The second call removes trailing null characters, which TrimEnd() without
                    ' arguments does not treat as whitespace.
                    sVarName = sVarName.TrimEnd(vbNullChar)

                    ' The handle is looked up by the trimmed name and stored per file variable. It
                    ' is what spssGetValueNumeric and spssGetValueChar need in the case loop.
                    iRet = spssGetVarHandle(iFilePtr, sVarName, iQuestionPointerArr(iQuestion)) ' Get the file handle for the question
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                         .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_POINTER, iQuestion, vbCr, GetErrorDetail(iRet)), _
                         "GVCSIOSPSS - clsGVCIOSPSS.Open", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                        Exit For
                    End If

                    ' The pattern is not anchored and both digit runs may be empty. Any name that
                    ' contains v, optional digits and an underscore, in either case, takes this
                    ' branch, for example v3_2. Other names are treated as single-column
                    ' variables.
                    If System.Text.RegularExpressions.Regex.Match(sVarName, "v\d*_\d*", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Success Then
                        ' For v3_2 this gives "v3" and "2". Stripping the leading v leaves the
                        ' v-number "3" in slot 0 and the answer code "2" in slot 1, and both are
                        ' converted with CInt below.
                        sSubparts = sVarName.Split("_"c)
                        sSubparts(0) = sSubparts(0).TrimStart("v"c)
                        ' iMajor marks the v-numbers that already took a column, so only the first
                        ' v3_x advances iColInfo and later v3_x variables share that column. E.g.
                        ' v1, v2_1, v2_2, v3 map to columns 1, 2, 2 and 3. The v-number indexes
                        ' iMajor, so it must not exceed the template's column count.
                        If iMajor(CInt(sSubparts(0))) <> 1 Then
                            Do
                                iColInfo = iColInfo + 1
                            Loop While iColInfo < oIO.Columns.Count AndAlso Not (oIO.Columns(iColInfo).FieldInclude AndAlso Not oIO.Columns(iColInfo).IsImage)
                            iMajor(CInt(sSubparts(0))) = 1
                        End If
                        ' Every dichotomy with the same v-number is given the column that the
                        ' first of them advanced to.
                        iQuestionColumnArr(iQuestion) = iColInfo
                        oQuestion = oIO.Columns(iColInfo)
                        ' Stores this variable's handle, as text, under its answer code in the
                        ' column's row, unless that code already has one. The row must exist,
                        ' which ValidateOpen ensures only for multiple-answer columns, and the
                        ' code must be no greater than AnswerList.Count.
                        If sAnswerFieldNames(iColInfo)(CInt(sSubparts(1))) Is Nothing Then
                            sAnswerFieldNames(iColInfo)(CInt(sSubparts(1))) = iQuestionPointerArr(iQuestion)
                        End If

                    Else
                        ' A plain variable always takes the next included, non-image column. This
                        ' matches the order in which Save defines its v<column> variables,
                        ' skipping the same columns.
                        Do
                            iColInfo = iColInfo + 1
                        Loop While iColInfo < oIO.Columns.Count AndAlso Not (oIO.Columns(iColInfo).FieldInclude AndAlso Not oIO.Columns(iColInfo).IsImage)
                        iQuestionColumnArr(iQuestion) = iColInfo
                        oQuestion = oIO.Columns(iColInfo)
                        ' Text columns with answer lists are saved as numeric codes. A table from
                        ' code (as Double) to answer text is therefore rebuilt for the newly
                        ' mapped column, replacing any table ValidateOpen left there.
                        If oQuestion.DataType = GVCIODataType.GVCIODataTypeText AndAlso oQuestion.AnswerList.Count > 0 Then
                            hshAnswerList(iColInfo) = New Hashtable
                            For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                ' Val parses the code text as a number, so codes "2" and "02" give
                                ' the same key, 2.0. For a repeated code, only the first answer is
                                ' kept.
                                If hshAnswerList(iColInfo).ContainsKey(CDbl(Val(oQuestion.CodeList(iAns).ToString()))) = False Then
                                    hshAnswerList(iColInfo).Add(CDbl(Val(oQuestion.CodeList(iAns).ToString())), oQuestion.AnswerList(iAns).ToString())
                                End If
                            Next

                        End If
                    End If

                Next

            ElseIf iAnswer = WARNING_CANCEL Then

                ' Declining the warning reads no cases; the grid is left unchanged and Open
                ' returns False.
                bSucceeded = False

            End If

            ' The case loop is reached after a successful validation, after an accepted remap, or
            ' after any warning result other than cancel.
            If bSucceeded Then
                ' Grid rows are 1-based, so by default the first case goes to row 1.
                Dim iAppend As Integer = 1

                ' When appending, cases go after the grid's existing data. With DataRowCnt 10, the
                ' first case is written to row 11.
                If oIO.Append Then
                    iAppend = iAppend + oGrid.DataRowCnt
                End If

                ' One grid row is used per case. With 5 cases and iAppend 11, the rows are 11 to
                ' 15.
                For iRow As Integer = iAppend To iNumRecords + iAppend - 1

                    ' A failed value read in the inner loop only leaves that loop; this check then
                    ' ends the row loop.
                    If bSucceeded = False Then
                        Exit For
                    End If

                    ' Loads the next case. The value calls below read from the loaded case by
                    ' handle, so this call must come first.
                    iRet = spssReadCaseRecord(iFilePtr) ' Read The Case Record
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                         .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_CASE, iRow, vbCr, GetErrorDetail(iRet)), _
                         "GVCSIOSPSS - clsGVCIOSPSS.Open", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                        Exit For
                    End If

                    For iQuestion As Integer = 0 To iNumQuestions - 1

                        ' Once the warning has been shown (iAnswer is not 0), a variable mapped
                        ' past the last template column ends the reading of this case's remaining
                        ' variables.
                        If iAnswer <> 0 AndAlso iQuestionColumnArr(iQuestion) > oIO.Columns.Count Then 'QUESTION WAS REMOVED FROM SCHEMA.
                            Exit For
                        End If

                        Dim oAnswer As Object = Nothing
                        Dim iOldCol As Integer
                        Dim sAnswers As String
                        ' The column chosen for this variable by ValidateOpen or by the remap.
                        ' Several dichotomy variables may share one column.
                        iOldCol = iQuestionColumnArr(iQuestion)
                        oQuestion = oIO.Columns(iOldCol)

                        ' A type of 0 marks a numeric variable; any other value is a string width.
                        If iQuestionTypeArr(iQuestion) = 0 Then ' Numeric Variable
                            Dim dAnswer As Double = 0.0
                            ' Reads the numeric value this variable holds in the case that was
                            ' just loaded.
                            iRet = spssGetValueNumeric(iFilePtr, iQuestionPointerArr(iQuestion), dAnswer)
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                 .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                 String.Format(My.Resources.Localization.ERROR_OPEN_QUESTION, iRow, iQuestionColumnArr(iQuestion), vbCr, GetErrorDetail(iRet)), _
                                 "GVCSIOSPSS - clsGVCIOSPSS.Open", _
                                 My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, _
                                 Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If

                            ' Multiple-answer columns were saved as one 0/1 variable per answer.
                            ' Each variable holding 1 adds its answer text to the cell, so the
                            ' cell is built up across the variables of one case.
                            If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then
                                If dAnswer = 1 Then
                                    sAnswers = String.Empty
                                    For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                        ' Finds which answer this variable stands for by comparing
                                        ' its handle with the handles stored per code in
                                        ' sAnswerFieldNames. The code text serves as the row
                                        ' index, and CDbl turns the stored text back into a
                                        ' number.
                                        If CDbl(sAnswerFieldNames(iOldCol)(oQuestion.CodeList(iAns).ToString())) = iQuestionPointerArr(iQuestion) Then
                                            sAnswers = oQuestion.AnswerList(iAns).ToString()
                                            Exit For
                                        End If
                                    Next

                                    ' Reads what earlier dichotomies of the same case have already
                                    ' put in this cell, so the answers accumulate instead of
                                    ' overwriting each other.
                                    Call oGrid.GetText(oQuestion.GridColumn, iRow, oAnswer)
                                    If oAnswer Is Nothing Then
                                        oAnswer = String.Empty
                                    End If
                                    ' The surrounding parentheses are removed before the new
                                    ' answer is added, so the list never gets nested brackets.
                                    oAnswer = oAnswer.ToString.TrimStart("("c)
                                    oAnswer = oAnswer.ToString.TrimEnd(")"c)

                                    ' An empty cell takes the answer alone; otherwise the list is
                                    ' wrapped again. So "" gives "Red", then "Red" gives
                                    ' "(Red,Blue)", then "(Red,Blue)" gives "(Red,Blue,Green)".
                                    ' This is the format that WriteData splits when saving.
                                    If (oAnswer Is Nothing) Or (oAnswer Is String.Empty) Then
                                        oAnswer = sAnswers
                                    Else
                                        oAnswer = "(" & oAnswer.ToString() & "," & sAnswers & ")"
                                    End If
                                Else
                                    ' A 0 adds nothing. The cell's current text is read here only
                                    ' so that the SetText below writes it back unchanged.
                                    Call oGrid.GetText(oQuestion.GridColumn, iRow, oAnswer)

                                End If
                            ElseIf oQuestion.DataType = GVCIODataType.GVCIODataTypeText AndAlso oQuestion.AnswerList.Count > 0 Then
                                ' For a text column with an answer list, the stored number is
                                ' turned back into its answer text. For example, 2 becomes "Yes"
                                ' when code 2 is "Yes". A number with no matching code is written
                                ' as the number itself, such as "7".
                                If hshAnswerList(iOldCol).ContainsKey(dAnswer) Then
                                    sAnswers = hshAnswerList(iOldCol)(dAnswer)
                                    oAnswer = sAnswers
                                Else
                                    oAnswer = CStr(dAnswer)
                                End If
                            Else
                                ' Plain numeric columns receive the number's text from CStr, which
                                ' formats it with the current culture.
                                oAnswer = CStr(dAnswer)
                            End If
                        Else
                            ' String variables report their width as the type, so the buffer gets
                            ' width + 1 characters, the length passed to spssGetValueChar.
                            sAnswers = Space(iQuestionTypeArr(iQuestion) + 1)
                            iRet = spssGetValueChar(iFilePtr, iQuestionPointerArr(iQuestion), sAnswers, iQuestionTypeArr(iQuestion) + 1)
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                 .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                 String.Format(My.Resources.Localization.ERROR_OPEN_QUESTION, iRow, iQuestionColumnArr(iQuestion), vbCr, GetErrorDetail(iRet)), _
                                 "GVCSIOSPSS - clsGVCIOSPSS.Open", _
                                 My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, _
                                 Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If
                            ' Trailing spaces and nulls are removed from the fixed-width value
                            ' before it reaches the grid.
                            sAnswers = sAnswers.TrimEnd
                            sAnswers = sAnswers.TrimEnd(vbNullChar)
                            oAnswer = sAnswers
                        End If

                        ' oAnswer is still Nothing here only when GetText returned nothing for a 0
                        ' dichotomy; the cell is then left alone.
                        If Not oAnswer Is Nothing Then
                            ' Writes to the template column's GridColumn, which need not equal its
                            ' column number.
                            Call oGrid.SetText(oIO.Columns(iOldCol).GridColumn, iRow, CStr(oAnswer))
                        End If

                    Next

                Next

            End If

            ' Reached only when no exception occurs. An exception skips this assignment, so Open
            ' then returns the default False.
            Open = bSucceeded

        Catch ex As Exception
            ' Exceptions are reported with error number 100 and the exception's message.
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.Open", _
                My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)

        Finally
            ' Runs on every path, including when ValidateOpen could not open the file. A close
            ' error is reported but does not change the result.
            iRet = spssCloseRead(iFilePtr)
            If iRet > 0 Then
                Call DisplayError(New StackTrace(New StackFrame(True)) _
                   .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_FILECLOSE, vbCr, GetErrorDetail(iRet)), _
                       "GVCSIOSPSS - clsGVCIOSPSS.Open", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                       , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
            End If
        End Try

    End Function

    ''' Name: clsGVCIOSpss.Save
    '''
    ' DESC: This function saves the data from the data grid object to an 
    ' spss file.
    '''
    ''' 
    Public Function Save(ByRef oIO As Object, ByRef oGrid As Object) As Boolean

        ' The write handle from spssOpenWrite. The Catch block also tries to close it if an
        ' exception interrupts the write.
        Dim iFilePtr As Integer
        Dim iRet As Integer
        ' Holds the path of the temporary file, which the Finally block deletes.
        Dim sTmpFile As String = String.Empty
        ' Cleared by the first failing step. Each later stage checks it, and it becomes Save's
        ' result.
        Dim bSucceeded As Boolean = True

        Try
            ' GetTempFileName creates an empty file with a unique name. All writing goes there, so
            ' the target file is touched only after every step has succeeded.
            sTmpFile = System.IO.Path.GetTempFileName()

            ' Start with one slot each. OpenAppend fills them ByRef with the existing file's cases
            ' (rows by variables, as text) and with the template column of each file variable.
            Dim sAppendArr(0, 0) As String
            Dim iQuestionColumnArr(0) As Integer

            ' The existing target is read before anything is written, because the same path is
            ' replaced at the end. If it cannot be read or does not match the template, nothing is
            ' saved.
            If oIO.Append Then
                iRet = OpenAppend(oIO, sAppendArr, iQuestionColumnArr)
                If iRet = GVCIOSPSS_ERROR Then
                    bSucceeded = False
                End If
            End If

            If bSucceeded Then
                ' Creates the sav file at the temporary path. The dictionary below must be
                ' complete and committed before any case is written.
                iRet = spssOpenWrite(sTmpFile, iFilePtr)

                ' Any nonzero code means the file was not opened, and the Else branch reports it.
                If iRet = GVCIOSPSS_OK Then

                    Dim oQuestion As Object
                    ' Used as the missing value of every variable and, in WriteData, as the value
                    ' written for entries that are not numbers or are not in the answer list.
                    Dim iMissingValue As Integer = oIO.SPSSMissingValue
                    ' The number of decimal places in the print and write formats of every numeric
                    ' variable.
                    Dim iDecimalPlaces As Integer = oIO.SPSSDecimalPlaces
                    Dim iVarType As Integer
                    Dim sVarName As String
                    ' Indexed by template column. For text columns with answer lists it maps
                    ' answer text to code; for multiple-answer columns it maps each dichotomy
                    ' variable's name to its handle. WriteData reads both kinds.
                    Dim hshAnswerList(oIO.Columns.Count) As Hashtable
                    ' Holds, for each multiple-answer column, the names of its dichotomy variables
                    ' by answer position; other columns have no row.
                    Dim sAnswerFieldNames(oIO.Columns.Count)() As String

                    'Setup the dictionary for the variables
                    For iCol As Integer = 1 To oIO.Columns.Count

                        oQuestion = oIO.Columns(iCol)

                        ' If the question has been marked to not be captured or is an image, skip it.
                        If oQuestion.FieldInclude AndAlso Not oQuestion.IsImage Then
                            ' Add New Variable
                            If oIO.SaveHeaders Then
                                ' With SaveHeaders, the template's field names become the variable
                                ' names. Otherwise the names are v followed by the column number,
                                ' such as v4, which is the form that Open's positional mapping
                                ' recognises.
                                sVarName = oQuestion.FieldName
                            Else
                                sVarName = "v" & CStr(iCol)
                            End If

                            Dim iMultPos As Integer
                            Dim sMultName As String = String.Empty
                            Dim sMultLabel As String = String.Empty

                            ' A column that allows multiple answers and has at least two answers
                            ' becomes a set of 0/1 numeric variables, one per answer, plus a
                            ' multiple-response set that groups them.
                            If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then
                                'this is a dichotomous multiple question, so set up an MRSET

                                ReDim sAnswerFieldNames(iCol)(oQuestion.AnswerList.Count)

                                ' Reallocated for each such column. It collects the names actually
                                ' defined, each ending with a null character.
                                ReDim sMultAnswerArray(CInt(oQuestion.AnswerList.Count - 1))
                                ' Counts the names placed in sAnswerFieldNames and
                                ' sMultAnswerArray; the count can be lower than the number of
                                ' answers when names are skipped.
                                iMultPos = 0
                                For iAns As Integer = 1 To oQuestion.AnswerList.Count

                                    ' Each answer's variable is named after the column and the
                                    ' answer code, such as Colour_2 or v4_2 for code 2.
                                    sMultName = sVarName & "_" & oQuestion.CodeList(iAns).ToString()

                                    ' A type of 0 defines a numeric variable.
                                    iRet = spssSetVarName(iFilePtr, sMultName, 0)

                                    Select Case iRet
                                        ' A name that already exists (code 13), for example when
                                        ' two answers share one code, is skipped without an error.
                                        ' It gets no label or formats, its slot in
                                        ' sAnswerFieldNames stays Nothing, and it is left out of
                                        ' the set.
                                        Case 13 ' duplicate variable name
                                            Exit Select

                                        Case 0 ' ok
                                            'add variable label with the answer text 
                                            sMultLabel = oQuestion.AnswerList(iAns).ToString()
                                            ' The variable label is the answer's text, so each 0/1
                                            ' variable shows which answer it stands for.
                                            iRet = spssSetVarLabel(iFilePtr, sMultName, sMultLabel)
                                            If iRet > 0 Then
                                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                    String.Format(My.Resources.Localization.ERROR_SAVE_LABEL, sMultName, vbCr, GetErrorDetail(iRet)), _
                                                    "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                                bSucceeded = False
                                                Exit For
                                            End If

                                            ' Gives the variable iMissingValue as its missing
                                            ' value, with the same call and arguments as the
                                            ' single-column numeric variables.
                                            iRet = spssSetVarNMissingValues(iFilePtr, sMultName, 1, iMissingValue, 0.0, 0.0)
                                            If iRet > 0 Then
                                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                    String.Format(My.Resources.Localization.ERROR_SAVE_MISSINGVAL, sMultName, vbCr, GetErrorDetail(iRet)), _
                                                    "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                                bSucceeded = False
                                                Exit For
                                            End If

                                            ' The write and print formats use the same format
                                            ' code, width 8 and iDecimalPlaces as the
                                            ' single-column numeric variables below.
                                            iRet = spssSetVarWriteFormat(iFilePtr, sMultName, 5, iDecimalPlaces, 8)
                                            If iRet > 0 Then
                                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                    String.Format(My.Resources.Localization.ERROR_SAVE_WRITEFORMAT, sMultName, vbCr, GetErrorDetail(iRet)), _
                                                    "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                                bSucceeded = False
                                                Exit For
                                            End If

                                            iRet = spssSetVarPrintFormat(iFilePtr, sMultName, 5, iDecimalPlaces, 8)
                                            If iRet > 0 Then
                                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                    String.Format(My.Resources.Localization.ERROR_SAVE_PRINTFORMAT, sMultName, vbCr, GetErrorDetail(iRet)), _
                                                    "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                                bSucceeded = False
                                                Exit For
                                            End If

                                            ' Names are stored by answer position (0-based), not
                                            ' by code. The extra last slot of the row stays
                                            ' Nothing, which is why the handle loop below stops
                                            ' at Length - 2.
                                            sAnswerFieldNames(iCol)(iAns - 1) = sMultName
                                            ' The names are also collected with a null terminator
                                            ' for spssAddMultRespDefN, which receives the array as
                                            ' wide strings according to the MarshalAs attribute on
                                            ' sMultAnswerArray.
                                            sMultAnswerArray(iMultPos) = sMultName & vbNullChar
                                            iMultPos = iMultPos + 1
                                        ' Code 10, an invalid variable name, ends the save. The
                                        ' Exit For leaves the answer loop, and the check after the
                                        ' loop leaves the column loop.
                                        Case 10 ' invalid variable name
                                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                            String.Format(My.Resources.Localization.ERROR_SAVE_INVALIDVARNAME, sMultName, vbCr, GetErrorDetail(iRet)), _
                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                            bSucceeded = False
                                            Exit For
                                        ' Any other nonzero code also ends the save in the same
                                        ' way.
                                        Case Else
                                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                String.Format(My.Resources.Localization.ERROR_SAVE_DEFINEVAR, sMultName, vbCr, GetErrorDetail(iRet)), _
                                                "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                            bSucceeded = False
                                            Exit For
                                    End Select

                                Next

                                ' The Exit For statements above leave only the answer loop; this
                                ' check carries the failure out of the column loop.
                                If bSucceeded = False Then
                                    Exit For
                                End If

                                ' When names were skipped, the array is shortened to the defined
                                ' names. Three answers with one duplicate give iMultPos 2 and a
                                ' two-element array, so the count passed below matches the array's
                                ' contents.
                                If sMultAnswerArray.Length > iMultPos Then
                                    ReDim Preserve sMultAnswerArray(iMultPos - 1)
                                End If
                                ' The set is named by prefixing the variable name with $, is
                                ' labelled with the question text, and lists the dichotomy names
                                ' collected above.
                                iRet = spssAddMultRespDefN(iFilePtr, "$" & sVarName, oIO.Columns(iCol).QuestionText, 1, 1, sMultAnswerArray, sMultAnswerArray.Length)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                        String.Format(My.Resources.Localization.SPSS_CREATE_MULTIPLE_ERROR, vbCr, GetErrorDetail(iRet)), _
                                        "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                            ElseIf oQuestion.DataType = GVCIODataType.GVCIODataTypeNumeric OrElse oQuestion.AnswerList.Count > 0 Then 'numeric or pulldowns are stored as numeric vars
                                ' Answer-list columns are stored as numeric codes even when the
                                ' column holds text, so the value labels below can turn the codes
                                ' back into answers.
                                iRet = spssSetVarName(iFilePtr, sVarName, 0)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                            String.Format(My.Resources.Localization.ERROR_SAVE_DEFINEVAR, sVarName, vbCr, GetErrorDetail(iRet)), _
                                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                                ' The question text becomes the variable label.
                                iRet = spssSetVarLabel(iFilePtr, sVarName, oQuestion.QuestionText)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                            String.Format(My.Resources.Localization.ERROR_SAVE_QUESTIONTEXT, sVarName, vbCr, GetErrorDetail(iRet)), _
                                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                                iRet = spssSetVarNMissingValues(iFilePtr, sVarName, 1, iMissingValue, 0.0, 0.0)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                        String.Format(My.Resources.Localization.ERROR_SAVE_MISSINGVAL, sVarName, vbCr, GetErrorDetail(iRet)), _
                                        "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If
                                ' Same formats as the dichotomy variables: width 8 with
                                ' iDecimalPlaces decimals.
                                iRet = spssSetVarWriteFormat(iFilePtr, sVarName, 5, iDecimalPlaces, 8)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                        String.Format(My.Resources.Localization.ERROR_SAVE_WRITEFORMAT, sVarName, vbCr, GetErrorDetail(iRet)), _
                                        "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                                iRet = spssSetVarPrintFormat(iFilePtr, sVarName, 5, iDecimalPlaces, 8)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                        String.Format(My.Resources.Localization.ERROR_SAVE_PRINTFORMAT, sVarName, vbCr, GetErrorDetail(iRet)), _
                                        "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                                'add value labels for text fields with predefined answer lists
                                If oQuestion.DataType = GVCIODataType.GVCIODataTypeText Then
                                    ' Each answer becomes a value label on its code, and the table
                                    ' maps answer text to code text for WriteData. Code "2" with
                                    ' answer "Yes" labels value 2 as "Yes" and adds the entry
                                    ' "Yes" to "2".
                                    hshAnswerList(iCol) = New Hashtable
                                    For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                        ' Val turns the code text into the numeric value being
                                        ' labelled; text with no leading number gives 0. The label
                                        ' is passed with a trailing null character.
                                        iRet = spssSetVarNValueLabel(iFilePtr, sVarName, Val(oQuestion.CodeList(iAns).ToString()), oQuestion.AnswerList(iAns).ToString() & vbNullChar)
                                        If iRet > 0 Then
                                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                String.Format(My.Resources.Localization.ERROR_SAVE_ANSWERLABEL, oQuestion.AnswerList(iAns).ToString(), sVarName, vbCr, GetErrorDetail(iRet)), _
                                                "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                            bSucceeded = False
                                            Exit For
                                        Else
                                            ' When two codes share the same answer text, only the
                                            ' first code is stored, so WriteData writes that code.
                                            If hshAnswerList(iCol).ContainsKey(oQuestion.AnswerList(iAns).ToString()) = False Then
                                                hshAnswerList(iCol).Add(oQuestion.AnswerList(iAns).ToString(), oQuestion.CodeList(iAns).ToString())
                                            End If
                                        End If
                                    Next
                                    If bSucceeded = False Then
                                        Exit For
                                    End If
                                End If

                            Else ' Create Variable
                                ' String variables take the column's FieldSize as their width.
                                ' When appending, OpenAppend has already widened FieldSize to fit
                                ' the longest existing value, which is why it runs before this
                                ' loop.
                                iVarType = oQuestion.FieldSize
                                iRet = spssSetVarName(iFilePtr, sVarName, iVarType)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                            String.Format(My.Resources.Localization.ERROR_SAVE_DEFINEVAR, sVarName, vbCr, GetErrorDetail(iRet)), _
                                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                                            GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If
                                iRet = spssSetVarLabel(iFilePtr, sVarName, oQuestion.QuestionText)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                            String.Format(My.Resources.Localization.ERROR_SAVE_QUESTIONTEXT, sVarName, vbCr, GetErrorDetail(iRet)), _
                                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                                            GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                                ' String variables declare the same missing value, passed as text.
                                iRet = spssSetVarCMissingValues(iFilePtr, sVarName, 1, iMissingValue, String.Empty, String.Empty)
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                            String.Format(My.Resources.Localization.ERROR_SAVE_MISSINGVAL, sVarName, vbCr, GetErrorDetail(iRet)), _
                                                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                                            GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If

                            End If
                        End If
                    Next

                    If bSucceeded Then
                        ' Commits the dictionary. Handles are fetched and cases written only after
                        ' this call, so a failure here skips the whole data stage.
                        iRet = spssCommitHeader(iFilePtr)
                        If iRet > 0 Then
                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                String.Format(My.Resources.Localization.ERROR_SAVE_COMMITHEAD, vbCr, GetErrorDetail(iRet)), _
                                "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                            bSucceeded = False
                        End If
                    End If

                    If bSucceeded Then
                        ' One handle slot per template column; index 0 is unused.
                        Dim iQuestionPointerArr(oIO.Columns.Count) As Double
                        For iCol As Integer = 1 To oIO.Columns.Count
                            oQuestion = oIO.Columns(iCol)
                            If oQuestion.FieldInclude AndAlso Not oIO.Columns(iCol).IsImage Then

                                ' Each dichotomy's handle is stored in hshAnswerList under its
                                ' name. iQuestionPointerArr(iCol) is only scratch here and ends up
                                ' holding the last handle.
                                If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then

                                    hshAnswerList(iCol) = New Hashtable
                                    For iAns As Integer = 0 To sAnswerFieldNames(iCol).Length - 2
                                        ' Slots left as Nothing by skipped duplicate names are
                                        ' passed over.
                                        If Not sAnswerFieldNames(iCol)(iAns) Is Nothing Then
                                            iRet = spssGetVarHandle(iFilePtr, sAnswerFieldNames(iCol)(iAns), iQuestionPointerArr(iCol))
                                            If iRet > 0 Then
                                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                        String.Format(My.Resources.Localization.ERROR_OPEN_POINTER, iCol, vbCr, GetErrorDetail(iRet)), _
                                                        "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                                bSucceeded = False
                                                Exit For
                                            End If
                                            If hshAnswerList(iCol).ContainsKey(sAnswerFieldNames(iCol)(iAns)) = False Then
                                                hshAnswerList(iCol).Add(sAnswerFieldNames(iCol)(iAns), iQuestionPointerArr(iCol))
                                            End If
                                        End If
                                    Next
                                    If bSucceeded = False Then
                                        Exit For
                                    End If
                                Else
                                    ' The name must be rebuilt exactly as in the dictionary loop,
                                    ' or the handle lookup fails.
                                    If oIO.SaveHeaders Then
                                        sVarName = oIO.Columns(iCol).FieldName
                                    Else
                                        sVarName = "v" & CStr(iCol)
                                    End If
                                    iRet = spssGetVarHandle(iFilePtr, sVarName, iQuestionPointerArr(iCol))
                                    If iRet > 0 Then
                                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                String.Format(My.Resources.Localization.ERROR_OPEN_POINTER, iCol, vbCr, GetErrorDetail(iRet)), _
                                                "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                        bSucceeded = False
                                        Exit For
                                    End If
                                End If

                            End If
                        Next

                        If bSucceeded Then

                            Dim iFirst As Integer
                            Dim iLast As Integer

                            ' A FirstRow of 0 or less means the first grid row.
                            If oIO.FirstRow <= 0 Then
                                iFirst = 1
                            Else
                                iFirst = oIO.FirstRow
                            End If

                            ' A LastRow of 0 or less means the last data row, DataRowCnt. With
                            ' both at 0 and 25 data rows, rows 1 to 25 are written.
                            If oIO.LastRow <= 0 Then
                                iLast = oGrid.DataRowCnt
                            Else
                                iLast = oIO.LastRow
                            End If

                            ' The old cases are committed first, so they come before the grid rows
                            ' in the new file.
                            If oIO.Append Then
                                iRet = AppendData(oIO, sAppendArr, iFilePtr, iQuestionColumnArr)
                                If iRet = GVCIOSPSS_ERROR Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                    String.Format(My.Resources.Localization.ERROR_SAVE_APPEND, vbCr, GetErrorDetail(iRet)), _
                                     "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                     GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                End If
                            End If

                            If bSucceeded Then
                                ' Writes rows iFirst to iLast, one case per row, using the handles
                                ' and tables built above.
                                iRet = WriteData(oIO, oGrid, iFilePtr, iQuestionPointerArr, hshAnswerList, iFirst, iLast) ' Write the Case Data To the File.
                                If iRet = GVCIOSPSS_ERROR Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                      .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                      String.Format(My.Resources.Localization.ERROR_SAVE_WRITE, vbCr, GetErrorDetail(iRet)), _
                                 "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                                 GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                End If
                            End If

                        End If

                    End If

                    ' Closed whether or not the stages above succeeded, before the temporary file
                    ' is copied. A close error also fails the save.
                    iRet = spssCloseWrite(iFilePtr)
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                            String.Format(My.Resources.Localization.ERROR_OPEN_FILECLOSE, vbCr, GetErrorDetail(iRet)), _
                            "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                            GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                    End If

                Else ' Open Write Failed
                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                         .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                         String.Format(My.Resources.Localization.ERROR_SAVE_WRITEOPEN, vbCr, GetErrorDetail(iRet)), _
                         "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , _
                          GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                    bSucceeded = False
                End If
            End If

            ' The target is replaced only when every step has succeeded; a failed save leaves any
            ' existing file untouched.
            If bSucceeded Then

                ' File.Copy without an overwrite flag fails when the destination exists, so the
                ' target is deleted first.
                If System.IO.File.Exists(oIO.FileName) Then
                    System.IO.File.Delete(oIO.FileName)
                End If

                System.IO.File.Copy(sTmpFile, oIO.FileName)
            End If

            ' Skipped when an exception is thrown, which leaves the default result False.
            Save = bSucceeded

        Catch x As System.Exception
            ' The handle may still be open when the exception occurs. A failure to close it is
            ' ignored, so the error reported is the original one.
            Try
                iRet = spssCloseWrite(iFilePtr)
            Catch
            End Try
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                 x.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.Save", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
        Finally
            ' The temporary file is deleted on every path; on success it has already been copied.
            System.IO.File.Delete(sTmpFile)
        End Try

    End Function

#End Region

#Region " Private Methods "

    ''' PRIVATE FUNCTION WriteData()
    ''' DESC: Writes the corresponding io classes data to the spss file. Called from the Save method.
    Private Function WriteData(ByVal oIO As Object, ByVal oGrid As Object, ByVal iFilePtr As Integer, ByVal iQuestionPointerArr() As Double, ByVal hshAnswerList() As Hashtable, ByVal iFirstRow As Integer, ByVal iLastRow As Integer) As Integer

        ' Rows are written in order from iFirstRow to iLastRow, one case each. Within a row, every
        ' included, non-image column sets its variable's value before spssCommitCaseRecord stores
        ' the case. The function returns GVCIOSPSS_OK or GVCIOSPSS_ERROR, and the first failed
        ' call stops the writing.
        Try
            Dim iRet As Integer
            Dim bSucceeded As Boolean = True
            Dim oAnswer As Object
            ' For each dichotomy, records whether the cell lists that variable's answer.
            Dim bRet As Boolean = True

            ' An empty range, where iFirstRow is greater than iLastRow, writes no cases.
            For iRow As Integer = iFirstRow To iLastRow
                For iCol As Integer = 1 To oIO.Columns.Count
                    Dim oQuestion As Object = oIO.Columns(iCol)
                    'get the answers to the current question
                    ' If the question has been marked to not be captured or is an image, skip it.
                    If oQuestion.FieldInclude AndAlso Not oQuestion.IsImage Then
                        oAnswer = Nothing
                        ' The cell's text is fetched once and then interpreted according to how
                        ' Save defined the column's variables.
                        Call oGrid.GetText(oQuestion.GridColumn, iRow, oAnswer)

                        ' This is the same test Save used to create the dichotomy variables, so
                        ' the column has an hshAnswerList entry that maps names to handles.
                        If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then
                            'this is a dichotomous multiple variable, so write the ansers in the corresponding mult varible set
                            Dim sAnswerArr() As String

                            ReDim sAnswerArr(hshAnswerList(iCol).Count)
                            If oAnswer Is Nothing Then
                                oAnswer = String.Empty
                            End If
                            Dim sans As String = oAnswer.ToString()
                            ' A cell such as "(Red,Blue)" becomes the list Red, Blue, and a single
                            ' answer "Red" becomes a one-item list. An empty cell gives one empty
                            ' item, which matches no non-empty answer.
                            sans = sans.TrimStart("("c)
                            sans = sans.TrimEnd(")"c)
                            sAnswerArr = sans.Split(","c)
                            Dim de As DictionaryEntry

                            Dim sTempArr() As String
                            ' Every dichotomy variable of the column is set to either 1 or 0, so
                            ' the case has a value for each of them.
                            For Each de In hshAnswerList(iCol)
                                ' The code is the text after the last underscore of the name, such
                                ' as "2" from "Colour_2", so field names that contain underscores
                                ' still work.
                                sTempArr = de.Key.ToString().Split("_"c)
                                Dim iPos As Integer = 0
                                ' Finds the answer position whose code equals that suffix.
                                For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                    If sTempArr(sTempArr.Length - 1) = oQuestion.CodeList(iAns).ToString() Then
                                        iPos = iAns
                                        Exit For
                                    End If
                                Next
                                bRet = False
                                'if the answer set contains the current answer set it to 1, otherwise set it to 0
                                For Each sA As String In sAnswerArr
                                    ' The comparison is exact and case-sensitive, with no
                                    ' trimming, so the cell "(Red, Blue)" would not match the
                                    ' answer Blue.
                                    If sA = oQuestion.AnswerList(iPos).ToString() Then
                                        bRet = True
                                        Exit For
                                    End If
                                Next
                                ' de.Value is the handle that Save fetched for this dichotomy
                                ' name.
                                If bRet = True Then
                                    iRet = spssSetValueNumeric(iFilePtr, de.Value, CDbl(1))
                                Else
                                    iRet = spssSetValueNumeric(iFilePtr, de.Value, CDbl(0))
                                End If
                                If iRet > 0 Then
                                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                           .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                           String.Format(My.Resources.Localization.ERROR_SAVE_WRITEDATA, iRow, iCol, vbCr, GetErrorDetail(iRet)), _
                                                           "GVCSIOSPSS - clsGVCIOSPSS.WriteData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                    bSucceeded = False
                                    Exit For
                                End If
                            Next
                            ' Carries the failure out of the column loop; the check after that
                            ' loop then ends the rows.
                            If bSucceeded = False Then
                                Exit For
                            End If

                        ElseIf oQuestion.DataType = GVCIODataType.GVCIODataTypeNumeric OrElse oQuestion.AnswerList.Count > 0 Then 'number type
                            ' Numeric and answer-list columns are written as numbers.
                            If oAnswer Is Nothing Then
                                oAnswer = String.Empty
                            End If
                            Dim sValue As String = oAnswer.ToString()
                            ' Text answer-list cells hold the answer text, which is mapped to its
                            ' code, so "Yes" becomes "2". Text that is not in the list becomes the
                            ' missing value.
                            If oQuestion.DataType = GVCIODataType.GVCIODataTypeText Then
                                If hshAnswerList(iCol).ContainsKey(sValue) Then
                                    sValue = hshAnswerList(iCol)(sValue)
                                Else
                                    sValue = oIO.SPSSMissingValue
                                End If
                            ElseIf Not IsNumeric(sValue) Then
                                ' For numeric columns, non-numeric text, including an empty cell,
                                ' is replaced by the missing value.
                                sValue = oIO.SPSSMissingValue
                            End If

                            ' Val reads only a period as the decimal separator, so "2.5" gives
                            ' 2.5, but "2,5" stops at the comma and gives 2.
                            iRet = spssSetValueNumeric(iFilePtr, iQuestionPointerArr(iCol), Val(sValue))
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                       .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                       String.Format(My.Resources.Localization.ERROR_SAVE_WRITEDATA, iRow, iCol, vbCr, GetErrorDetail(iRet)), _
                                                       "GVCSIOSPSS - clsGVCIOSPSS.WriteData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If
                        Else
                            ' Text columns are written as the cell's text; a cell that returns
                            ' Nothing becomes an empty string.
                            If oAnswer Is Nothing Then
                                oAnswer = String.Empty
                            End If
                            Dim sValue As String = oAnswer.ToString()

                            'char type
                            iRet = spssSetValueChar(iFilePtr, iQuestionPointerArr(iCol), sValue)
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                                        String.Format(My.Resources.Localization.ERROR_SAVE_WRITEDATA, iRow, iCol, vbCr, GetErrorDetail(iRet)), _
                                                        "GVCSIOSPSS - clsGVCIOSPSS.WriteData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If

                        End If

                    End If
                Next
                ' A failed value write leaves the row unfinished, so it is never committed.
                If bSucceeded = False Then
                    Exit For
                End If

                ' Stores the case built from this row, once every column's value has been set.
                iRet = spssCommitCaseRecord(iFilePtr) ' Write The Case Record
                If iRet > 0 Then
                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                        .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                        String.Format(My.Resources.Localization.ERROR_SAVE_WRITEROW, iRow, vbCr, GetErrorDetail(iRet)), _
                        "GVCSIOSPSS - clsGVCIOSPSS.WriteData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                    bSucceeded = False
                    Exit For
                End If

            Next

            If bSucceeded = True Then
                WriteData = GVCIOSPSS_OK
            Else
                WriteData = GVCIOSPSS_ERROR
            End If

        Catch ex As Exception
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.WriteData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
            ' Any exception is reported with error number 100, and WriteData returns
            ' GVCIOSPSS_ERROR.
            WriteData = GVCIOSPSS_ERROR
        End Try

    End Function

    ''' PRIVATE FUNCTION ValidateOpen()
    ''' DESC: ensures that the template configuration and the contence of the spss file align
    Private Function ValidateOpen(ByVal oIO As Object, ByRef iFilePtr As Integer, ByRef iNumQuestions As Integer, _
        ByRef iNumRecords As Integer, ByRef iQuestionPointerArr() As Double, _
        ByRef iQuestionColumnArr() As Integer, ByRef iQuestionTypeArr() As Integer, _
        ByRef hshAnswerList() As Hashtable, ByRef sAnswerFieldNames()() As String) As Integer

        ' The type of the current file variable, 0 for numeric and otherwise the string width. It
        ' is copied into iQuestionTypeArr for every variable that is read.
        Dim iVarType As Integer

        Try
            Dim iRet As Integer
            Dim bSucceeded As Boolean = True

            ' The open handle goes back to the caller through iFilePtr, and the caller is
            ' responsible for closing it.
            Dim sFileName As String = oIO.FileName
            iRet = spssOpenRead(sFileName, iFilePtr)

            If iRet = GVCIOSPSS_OK Then

                ' The variable and case counts go straight into the caller's ByRef arguments.
                iRet = spssGetNumberofVariables(iFilePtr, iNumQuestions)

                If iRet > 0 Then
                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_NUMVARS, vbCr, GetErrorDetail(iRet)), _
                     "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                    bSucceeded = False

                End If

                ' Called even when the previous call failed, so both failures can be reported.
                iRet = spssGetNumberofCases(iFilePtr, iNumRecords)

                If iRet > 0 Then
                    Call DisplayError(New StackTrace(New StackFrame(True)) _
                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_NUMRECORDS, vbCr, GetErrorDetail(iRet)), _
                                 "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                    bSucceeded = False

                End If

            Else ' Open Read Failed

                Call DisplayError(New StackTrace(New StackFrame(True)) _
                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_FILEOPEN, vbCr, GetErrorDetail(iRet)), _
                     "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                bSucceeded = False

            End If

            ' All outputs are rebuilt here with their final sizes, replacing the one-slot arrays
            ' that the callers passed.
            If bSucceeded Then

                ' One slot per file variable, indexed 0 to iNumQuestions - 1, with one spare slot
                ' at the end.
                ReDim iQuestionPointerArr(iNumQuestions)
                ReDim iQuestionColumnArr(iNumQuestions)
                ReDim iQuestionTypeArr(iNumQuestions)
                ' One slot per template column, index 0 unused. A slot is filled only for a text
                ' column with an answer list that matches a file variable.
                ReDim hshAnswerList(oIO.Columns.Count)
                Dim oQuestion As Object

                ' Rows are created for multiple-answer columns only, sized AnswerList.Count + 1,
                ' so they can be indexed by answer codes from 0 to the number of answers.
                For iCol As Integer = 1 To oIO.Columns.Count
                    oQuestion = oIO.Columns(iCol)
                    If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then
                        ReDim sAnswerFieldNames(iCol)(oQuestion.AnswerList.Count)
                    End If
                Next

                Dim match As Boolean
                Dim allMatch As Boolean = True
                Dim sVarName As String
                Dim sLookupname As String

                ' Each file variable must match some template column for the validation to
                ' succeed.
                For iQuestion As Integer = 0 To iNumQuestions - 1

                    match = False
                    sVarName = Space(64)
                    iRet = spssGetVarInfo(iFilePtr, iQuestion, sVarName, iVarType) ' Get the Variable Information
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_VARINFO, vbCr, GetErrorDetail(iRet)), _
                             "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)

                        bSucceeded = False
                        Exit For
                    End If

                    ''' Trim Control Characters From Variable
                    sVarName = sVarName.TrimEnd()
                    sVarName = sVarName.TrimEnd(vbNullChar)


                    ' Columns are tried in order, and the first plain column whose FieldName
                    ' matches is taken.
                    For iCol As Integer = 1 To oIO.Columns.Count

                        oQuestion = oIO.Columns(iCol)

                        If oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1 Then
                            'this is a multiple response question
                            If String.Compare(CStr(oQuestion.FieldName), sVarName, True) = 0 Then
                                ' A file variable named exactly like a multiple-answer column
                                ' counts as matched, without a handle or a column number.
                                match = True
                                Exit For
                            End If

                            ' Otherwise the variable matches when its name equals FieldName_code
                            ' for one of the answers, ignoring case, such as Colour_2 for code 2.
                            For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                sLookupname = oQuestion.FieldName & "_" & oQuestion.CodeList(iAns).ToString()

                                If String.Compare(sLookupname, sVarName, True) = 0 Then
                                    ' The code text indexes the column's row, and only the first
                                    ' variable for a given code has its handle stored.
                                    If sAnswerFieldNames(iCol)(oQuestion.CodeList(iAns).ToString()) Is Nothing Then
                                        iRet = spssGetVarHandle(iFilePtr, sLookupname, iQuestionPointerArr(iQuestion))
                                        If iRet > 0 Then
                                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                              .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_VARINFO, oQuestion.FieldName, vbCr, GetErrorDetail(iRet)), _
                                              "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)


                                            bSucceeded = False
                                            Exit For
                                        Else
                                            ' Stores the handle, converted to text, in the slot
                                            ' where Open looks it up by code.
                                            sAnswerFieldNames(iCol)(oQuestion.CodeList(iAns).ToString()) = iQuestionPointerArr(iQuestion)
                                        End If
                                        iQuestionColumnArr(iQuestion) = iCol
                                        iQuestionTypeArr(iQuestion) = 0
                                        match = True
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Multiple-answer columns never reach the plain name test below. The
                            ' search goes on to the next column whether or not a dichotomy
                            ' matched, and stops only on an error.
                            If bSucceeded Then
                                Continue For
                            Else
                                Exit For
                            End If
                        End If
                        ' Plain columns match on FieldName, ignoring case; the template's spelling
                        ' of the name is used for the handle lookup.
                        If String.Compare(CStr(oQuestion.FieldName), sVarName, True) = 0 Then
                            iRet = spssGetVarHandle(iFilePtr, oQuestion.FieldName, iQuestionPointerArr(iQuestion))
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_VALIDATE_VARINFO, oQuestion.FieldName, vbCr, GetErrorDetail(iRet)), _
                                    "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE)

                                bSucceeded = False
                                Exit For
                            Else
                                iQuestionColumnArr(iQuestion) = iCol
                                ' Builds the same code-to-answer table as Open's remap. The keys
                                ' are Val of the code as a Double, so a numeric value read from
                                ' the file finds its answer text.
                                If oQuestion.DataType = GVCIODataType.GVCIODataTypeText AndAlso oQuestion.AnswerList.Count > 0 Then
                                    hshAnswerList(iCol) = New Hashtable
                                    For iAns As Integer = 1 To oQuestion.AnswerList.Count
                                        If hshAnswerList(iCol).ContainsKey(CDbl(Val(oQuestion.CodeList(iAns).ToString()))) = False Then
                                            hshAnswerList(iCol).Add(CDbl(Val(oQuestion.CodeList(iAns).ToString())), oQuestion.AnswerList(iAns).ToString())
                                        End If
                                    Next

                                End If

                            End If
                            match = True
                            Exit For
                        End If
                    Next

                    ' An unmatched variable does not stop the scan; it only marks the whole result
                    ' as failed.
                    If bSucceeded Then
                        If match = False Then
                            allMatch = False
                        End If
                        ' The file's own type replaces any type set during matching, so the read
                        ' loop uses each variable's real kind and width.
                        iQuestionTypeArr(iQuestion) = iVarType
                    Else
                        Exit For
                    End If

                Next

                ' A single unmatched variable fails the validation, which makes Open show its
                ' unmatched-templates warning.
                If allMatch = False Then
                    bSucceeded = False
                End If

                ' For appending, the reverse is also checked: every included, non-image column
                ' must have at least one file variable, so the old cases cover every column that
                ' Save will define.
                If oIO.Append AndAlso bSucceeded Then

                    Dim appendCol As Hashtable
                    appendCol = New Hashtable()
                    ' Collects the distinct column numbers in use; file variables mapped to 1, 3
                    ' and 3 give {1, 3}. With columns 1 to 3 all included, column 2 has no
                    ' variable and the validation fails.
                    For i As Integer = 0 To iQuestionColumnArr.Length - 1
                        If appendCol.ContainsKey(iQuestionColumnArr(i)) = False Then
                            appendCol.Add(iQuestionColumnArr(i), String.Empty)
                        End If
                    Next

                    For iCol As Integer = 1 To oIO.Columns.Count

                        oQuestion = oIO.Columns(iCol)
                        If oQuestion.FieldInclude AndAlso Not oQuestion.IsImage AndAlso appendCol.ContainsKey(iCol) = False Then

                            bSucceeded = False
                            Exit For
                        End If

                    Next

                End If

            End If

            If bSucceeded Then
                ValidateOpen = GVCIOSPSS_OK
            Else
                ValidateOpen = GVCIOSPSS_ERROR
            End If

        Catch ex As Exception
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.ValidateOpen", My.Resources.Localization.ERROR_OPEN_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
            ValidateOpen = GVCIOSPSS_ERROR
        End Try

    End Function

    ''' PRIVATE FUNCTION AppendData()
    ''' DESC: Writes the cases that OpenAppend read from the existing file, one case per row of
    ''' sAppendArr, ahead of the grid rows. Called from the Save method.
    Private Function AppendData(ByVal oIO As Object, ByVal sAppendArr(,) As String, ByVal iFilePtr As Integer, ByVal iQuestionColumnArr() As Integer) As Integer

        ' Each file variable goes to the new file's variable of the same column: the name Save
        ' gave it (FieldName, or v<column>) plus what the old name has past the FieldName that
        ' ValidateOpen matched, e.g. "_2" for the dichotomy of code 2. As in WriteData, multiple-
        ' response, numeric and answer-list columns take numbers and the others text. Returns 0
        ' when every case was committed, and 1 at the first failed call.
        Dim iReadPtr As Integer = 0
        ' Each line of the error reporting below refers to this return code from the most recent
        ' SPSS call.
        Dim iRet As Integer

        Try
            Dim bSucceeded As Boolean = True
            ' The columns of sAppendArr are the file's variables in file order, as OpenAppend
            ' filled them.
            Dim iNumQuestions As Integer = sAppendArr.GetLength(1)
            ' Handles in the new file, one for each old file variable.
            Dim iQuestionPointerArr(iNumQuestions) As Double
            Dim iVarType As Integer
            Dim sVarName As String
            Dim oQuestion As Object

            ' The old file's variable names, read again, give the handles in the new file.
            iRet = spssOpenRead(oIO.FileName, iReadPtr)
            ' The loop stops at the first failed call, including a failed open, because iRet is
            ' checked before each variable.
            For iQuestion As Integer = 0 To iNumQuestions - 1
                If iRet > 0 Then
                    Exit For
                End If
                sVarName = Space(64)
                iRet = spssGetVarInfo(iReadPtr, iQuestion, sVarName, iVarType)
                ' Variables without a template column (column 0) get no handle and are skipped
                ' when writing.
                If iRet = 0 AndAlso iQuestionColumnArr(iQuestion) > 0 Then
                    sVarName = sVarName.TrimEnd().TrimEnd(vbNullChar)
                    oQuestion = oIO.Columns(iQuestionColumnArr(iQuestion))
                    ' Cuts off as many characters as the FieldName has and keeps the suffix.
                    ' "Colour_2" with FieldName "Colour" leaves "_2", and a plain "Colour" leaves
                    ' "".
                    sVarName = sVarName.Substring(Math.Min(sVarName.Length, CStr(oQuestion.FieldName).Length))
                    If oIO.SaveHeaders Then
                        sVarName = oQuestion.FieldName & sVarName
                    Else
                        ' Without headers, the name is rebuilt as v<column> plus the suffix, such
                        ' as "v4_2".
                        sVarName = "v" & CStr(iQuestionColumnArr(iQuestion)) & sVarName
                    End If
                    ' Looked up in the new file that is open for writing, whose dictionary Save
                    ' has already committed.
                    iRet = spssGetVarHandle(iFilePtr, sVarName, iQuestionPointerArr(iQuestion))
                End If
            Next
            If iRet > 0 Then
                Call DisplayError(New StackTrace(New StackFrame(True)) _
                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                    String.Format(My.Resources.Localization.ERROR_VALIDATE_VARINFO, vbCr, GetErrorDetail(iRet)), _
                    "GVCSIOSPSS - clsGVCIOSPSS.AppendData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                bSucceeded = False
            End If
            ' The read handle is released before the write loop; the values come from sAppendArr,
            ' not from the file.
            Call spssCloseRead(iReadPtr)

            ' The rows of sAppendArr are the old cases in file order.
            For iRow As Integer = 0 To sAppendArr.GetLength(0) - 1
                If bSucceeded = False Then
                    Exit For
                End If

                For iQuestion As Integer = 0 To iNumQuestions - 1
                    If iQuestionColumnArr(iQuestion) > 0 Then
                        oQuestion = oIO.Columns(iQuestionColumnArr(iQuestion))
                        ' Uses the same split as WriteData: dichotomies, numeric columns and
                        ' answer-list codes are written as numbers, and the remaining columns as
                        ' text.
                        If (oQuestion.MultsAllowed > 0 AndAlso oQuestion.AnswerList.Count > 1) OrElse oQuestion.DataType = GVCIODataType.GVCIODataTypeNumeric OrElse oQuestion.AnswerList.Count > 0 Then
                            ' The values were stored as text, and Val parses them back, so "2"
                            ' gives 2.0.
                            iRet = spssSetValueNumeric(iFilePtr, iQuestionPointerArr(iQuestion), Val(sAppendArr(iRow, iQuestion)))
                        Else
                            iRet = spssSetValueChar(iFilePtr, iQuestionPointerArr(iQuestion), sAppendArr(iRow, iQuestion))
                        End If
                        If iRet > 0 Then
                            Call DisplayError(New StackTrace(New StackFrame(True)) _
                                .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                String.Format(My.Resources.Localization.ERROR_SAVE_WRITEDATA, iRow + 1, iQuestionColumnArr(iQuestion), vbCr, GetErrorDetail(iRet)), _
                                "GVCSIOSPSS - clsGVCIOSPSS.AppendData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                            bSucceeded = False
                            Exit For
                        End If
                    End If
                Next

                If bSucceeded Then
                    ' Each old case is committed once all its variables are set, so it becomes one
                    ' case in the new file.
                    iRet = spssCommitCaseRecord(iFilePtr)
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                            .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                            String.Format(My.Resources.Localization.ERROR_SAVE_WRITEROW, iRow + 1, vbCr, GetErrorDetail(iRet)), _
                            "GVCSIOSPSS - clsGVCIOSPSS.AppendData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                    End If
                End If
            Next

            If bSucceeded Then
                AppendData = GVCIOSPSS_OK
            Else
                AppendData = GVCIOSPSS_ERROR
            End If

        Catch ex As Exception
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.AppendData", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
            AppendData = GVCIOSPSS_ERROR
        End Try

    End Function

    ''' <summary>
    ''' Reads the existing file at oIO.FileName into sAppendGrid, one row per case and one column
    ''' per file variable, each value as text. It returns each variable's template column in
    ''' iQuestionColumnArr. It validates the file with ValidateOpen first and fails when that fails.
    ''' It also widens the FieldSize of string columns to fit the longest value found. Save calls it
    ''' before building the new file.
    ''' </summary>
    Public Function OpenAppend(ByRef oIO As Object, ByRef sAppendGrid(,) As String, ByRef iQuestionColumnArr() As Integer) As Integer
        'this proc reads in a spss file just like it was appended and added to the current file

        Dim iFilePtr As Integer = 0
        Dim iRet As Integer

        Try
            Dim bSucceeded As Boolean = True

            Dim iNumQuestions As Integer = 0
            Dim iNumRecords As Integer = 0
            ' One-slot arrays that ValidateOpen ReDims to the file's sizes.
            Dim iQuestionPointerArr(iNumQuestions) As Double ' Handles to spss file variables
            Dim iQuestionTypeArr(iNumQuestions) As Integer 'data types
            Dim hshAnswerList(iNumQuestions) As Hashtable
            Dim sAnswerFieldNames(oIO.Columns.Count)() As String

            ' ValidateOpen also opens the file; the handle it returns in iFilePtr is closed in the
            ' Finally block.
            iRet = ValidateOpen(oIO, iFilePtr, iNumQuestions, iNumRecords, iQuestionPointerArr, iQuestionColumnArr, iQuestionTypeArr, hshAnswerList, sAnswerFieldNames)

            If iRet = GVCIOSPSS_OK Then

                ' Zero-based: row iRow - 1 holds case iRow, and column iQuestion holds file
                ' variable iQuestion.
                ReDim sAppendGrid(iNumRecords - 1, iNumQuestions - 1)

                For iRow As Integer = 1 To iNumRecords

                    iRet = spssReadCaseRecord(iFilePtr) ' Read The Case Record
                    If iRet > 0 Then
                        Call DisplayError(New StackTrace(New StackFrame(True)) _
                          .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_CASE, iRow, vbCr, GetErrorDetail(iRet)), _
                          "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                        bSucceeded = False
                        ' Jumps past the loops to set the result; the Finally block still closes
                        ' the file.
                        GoTo ending
                    End If

                    For iQuestion As Integer = 0 To iNumQuestions - 1

                        ' This variable's column, as ValidateOpen matched it.
                        Dim oQuestion As Object = oIO.Columns(iQuestionColumnArr(iQuestion))

                        If iQuestionTypeArr(iQuestion) = 0 Then ' Numeric Variable

                            Dim dAnswer As Double = 0.0
                            iRet = spssGetValueNumeric(iFilePtr, iQuestionPointerArr(iQuestion), dAnswer)
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                  .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                  String.Format(My.Resources.Localization.ERROR_OPEN_QUESTION, iRow, iQuestion, vbCr, GetErrorDetail(iRet)), _
                                  "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If

                            ' The number is kept as text, and AppendData parses it back with Val.
                            sAppendGrid(iRow - 1, iQuestion) = dAnswer

                        Else ' Alphanumeric variable

                            ' A buffer of width + 1 characters, as in Open's string read.
                            Dim sAnswers As String = Space(iQuestionTypeArr(iQuestion) + 1)
                            iRet = spssGetValueChar(iFilePtr, iQuestionPointerArr(iQuestion), sAnswers, iQuestionTypeArr(iQuestion) + 1)
                            If iRet > 0 Then
                                Call DisplayError(New StackTrace(New StackFrame(True)) _
                                  .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                                  String.Format(My.Resources.Localization.ERROR_OPEN_QUESTION, iRow, iQuestion, vbCr, GetErrorDetail(iRet)), _
                                  "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                                bSucceeded = False
                                Exit For
                            End If
                            sAnswers = sAnswers.TrimEnd
                            sAnswers = sAnswers.TrimEnd(vbNullChar)
                            sAppendGrid(iRow - 1, iQuestion) = sAnswers

                            ' Widens FieldSize to the longest value, for example from 10 to 14 for
                            ' a 14-character value, so the string variable that Save defines
                            ' afterwards can hold it. This changes the template column itself.
                            If sAnswers.Length > oQuestion.FieldSize Then
                                oQuestion.FieldSize = sAnswers.Length
                            End If

                        End If


                    Next

                    ' A failed value read only left the variable loop; this ends the case loop as
                    ' well.
                    If bSucceeded Then
                        Continue For
                    Else
                        Exit For
                    End If

                Next
            Else
                ' Validation failed: the file does not match the template, or an included column
                ' has no variable, so nothing can be appended.
                Call DisplayError(New StackTrace(New StackFrame(True)) _
                    .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, _
                    String.Format(My.Resources.Localization.ERROR_VALIDATE_APPEND), _
                    "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                    , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
                bSucceeded = False
            End If
ending:
            If bSucceeded Then
                OpenAppend = GVCIOSPSS_OK
            Else
                OpenAppend = GVCIOSPSS_ERROR
            End If

        Catch ex As Exception
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)
            OpenAppend = GVCIOSPSS_ERROR

        Finally
            ' Runs on every path, including when ValidateOpen could not open the file.
            iRet = spssCloseRead(iFilePtr)

            If iRet > 0 Then
                Call DisplayError(New StackTrace(New StackFrame(True)) _
                  .GetFrame(0).GetFileLineNumber(), iRet, GVCErrorType.GVCErrorTypeProgram, String.Format(My.Resources.Localization.ERROR_OPEN_FILECLOSE, vbCr, GetErrorDetail(iRet)), _
                      "GVCSIOSPSS - clsGVCIOSPSS.OpenAppend", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                      , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)

            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns an SPSS return code into a localized description for the error messages. Codes that
    ''' have no case below give an empty string.
    ''' </summary>
    Private Function GetErrorDetail(ByVal iErrorNumber As Integer) As String

        Try
            Dim sErrorDetail As String = String.Empty

            Select Case iErrorNumber

                Case 1
                    sErrorDetail = My.Resources.Localization.SPSS_FILE_OERROR_DESC
                Case 2
                    sErrorDetail = My.Resources.Localization.SPSS_FILE_WERROR_DESC
                Case 3
                    sErrorDetail = My.Resources.Localization.SPSS_FILE_RERROR_DESC
                Case 4
                    sErrorDetail = My.Resources.Localization.SPSS_FITAB_FULL_DESC
                Case 5
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_HANDLE_DESC
                Case 6
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_FILE_DESC
                Case 7
                    sErrorDetail = My.Resources.Localization.SPSS_NO_MEMORY_DESC
                Case 8
                    sErrorDetail = My.Resources.Localization.SPSS_OPEN_RDMODE_DESC
                Case 9
                    sErrorDetail = My.Resources.Localization.SPSS_OPEN_WRMODE_DESC
                Case 10
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_VARNAME_DESC
                Case 11
                    sErrorDetail = My.Resources.Localization.SPSS_DICT_EMPTY_DESC
                Case 12
                    sErrorDetail = My.Resources.Localization.SPSS_VAR_NOTFOUND_DESC
                Case 13
                    sErrorDetail = My.Resources.Localization.SPSS_DUP_VAR_DESC
                Case 14
                    sErrorDetail = My.Resources.Localization.SPSS_NUME_EXP_DESC
                Case 15
                    sErrorDetail = My.Resources.Localization.SPSS_STR_EXP_DESC
                Case 16
                    sErrorDetail = My.Resources.Localization.SPSS_SHORTSTR_EXP_DESC
                Case 17
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_VARTYPE_DESC
                Case 19
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_COMPSW_DESC
                Case 20
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_PRFOR_DESC
                Case 21
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_WRFOR_DESC
                Case 22
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_DATE_DESC
                Case 23
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_TIME_DESC
                Case 24
                    sErrorDetail = My.Resources.Localization.SPSS_NO_VARIABLES_DESC
                Case 27
                    sErrorDetail = My.Resources.Localization.SPSS_DUP_VALUE_DESC
                Case 28
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_CASEWGT_DESC
                Case 30
                    sErrorDetail = My.Resources.Localization.SPSS_DICT_COMMIT_DESC
                Case 31
                    sErrorDetail = My.Resources.Localization.SPSS_DICT_NOTCOMMIT_DESC
                Case 33
                    sErrorDetail = My.Resources.Localization.SPSS_NO_TYPE2_DESC
                Case 45
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_DATEINFO_DESC
                Case 46
                    sErrorDetail = My.Resources.Localization.SPSS_NO_TYPE999_DESC
                Case 47
                    sErrorDetail = My.Resources.Localization.SPSS_EXC_STRVALUE_DESC
                Case 48
                    sErrorDetail = My.Resources.Localization.SPSS_CANNOT_FREE_DESC
                Case 49
                    sErrorDetail = My.Resources.Localization.SPSS_BUFFER_SHORT_DESC
                Case 50
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_CASE_DESC
                Case 51
                    sErrorDetail = My.Resources.Localization.SPSS_INTERNAL_VLABS_DESC
                Case 52
                    sErrorDetail = My.Resources.Localization.SPSS_INCOMPAT_APPEND_DESC
                Case 54
                    sErrorDetail = My.Resources.Localization.SPSS_FILE_BADTEMP_DESC
                Case 55
                    sErrorDetail = My.Resources.Localization.SPSS_DEW_NOFIRST_DESC
                Case 57
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_7SUBTYPE_DESC
                Case 70
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_MRSETDEF_DESC
                Case 71
                    sErrorDetail = My.Resources.Localization.SPSS_INVALID_MRSETNAME_DESC
                Case 72
                    sErrorDetail = My.Resources.Localization.SPSS_DUP_MRSETNAME_DESC

            End Select

            GetErrorDetail = sErrorDetail

        Catch ex As Exception
            Call DisplayError(New StackTrace(New StackFrame(True)) _
                .GetFrame(0).GetFileLineNumber(), 100, GVCErrorType.GVCErrorTypeProgram, _
                ex.Message, _
                "GVCSIOSPSS - clsGVCIOSPSS.ErrorDetail", My.Resources.Localization.ERROR_SAVE_TITLE, , , , GVCErrorDefaultButton.GVCErrorDefaultButton1, _
                , , , False, Nothing, GVCErrorStyle.GVCErrorStyleError)

            GetErrorDetail = String.Empty
        End Try

    End Function

    ' display an error message using the clsGVCError object
    Public Function DisplayError(ByVal LineNumber As Long, Optional ByVal ErrorNumber As Integer = 0, Optional ByVal ErrorType As GVCErrorType = GVCErrorType.GVCErrorTypeProgram, _
                                 Optional ByVal ErrorDescription As String = "", Optional ByVal ErrorSource As String = "", Optional ByVal ErrorTitle As String = "", _
                                 Optional ByVal ButtonText1 As String = "", Optional ByVal ButtonText2 As String = "", Optional ByVal ButtonText3 As String = "", _
                                 Optional ByVal ButtonDefault As GVCErrorDefaultButton = GVCErrorDefaultButton.GVCErrorDefaultButton1, Optional ByVal VariableText1 As String = "", _
                                 Optional ByVal VariableText2 As String = "", Optional ByVal VariableText3 As String = "", Optional ByVal ShowHelp As Boolean = False, _
                                 Optional ByVal vSilent As Object = Nothing, Optional ByVal vStyle As GVCErrorStyle = GVCErrorStyle.GVCErrorStyleError) As Integer

        ' Any failure while reporting jumps to ErrorHandler, which falls back to a message box.
        On Error GoTo ErrorHandler

        ' Callers pass GetFileLineNumber from a new StackFrame, which is 0 when no line
        ' information is available, so only a known line number is appended to the source.
        If LineNumber > 0 Then
            ErrorSource = ErrorSource + "; Line: " & CStr(LineNumber)
        End If

        ' With an error object, the message goes through its RaiseError; without one, it is
        ' written to Error.log.
        If Not (oError Is Nothing) Then

            Dim bSilent As Boolean
            ' The object's Silent setting is saved and restored after the call, so a per-call
            ' vSilent does not persist.
            bSilent = oError.Silent

            If Not (vSilent Is Nothing) Then
                oError.Silent = CBool(vSilent)
            End If

            ' Val of the enum value gives its number, so GVCErrorStyleWarning gives 1.
            oError.Style = CInt(Val(vStyle))

            ' RaiseError's result is returned to the caller; Open uses it as the user's answer to
            ' its warning.
            DisplayError = oError.RaiseError(ErrorNumber, ErrorType, ErrorDescription, ErrorSource, ErrorTitle, ButtonText1, ButtonText2, ButtonText3, ButtonDefault, VariableText1, VariableText2, VariableText3, ShowHelp)

            oError.Silent = bSilent

            Exit Function

        Else

            ' log the error to a text file
            Dim strFileName As String = AppDomain.CurrentDomain.BaseDirectory & "Error.log"
            ' The log lives in the application's base directory and is opened for appending, so
            ' entries accumulate across runs.
            Dim errWriter As New System.IO.StreamWriter(strFileName, True)
            errWriter.WriteLine("Error# " & ErrorNumber & ": " & ErrorDescription & ", Location: " & ErrorSource & ", Time: " & Format(Now, "General Date"))
            errWriter.Close()
            errWriter = Nothing

        End If

        ' The logging path returns 0, the default value of Integer.
        Exit Function

ErrorHandler:

        ' The message box shows both the reporting failure and the original error, and
        ' DisplayError then returns 0.
        MsgBox("Application error: (#" & Err.Number & ") " & Err.Description & " occurred while trying to display:" & vbCrLf & vbCrLf & "Error# " & ErrorNumber & ": " & ErrorDescription & ", Location: " & ErrorSource, MsgBoxStyle.Exclamation, "Application Error")

    End Function

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' Passed through to RaiseError to choose the dialog's default button; every call here uses the
    ''' first button.
    ''' </summary>
    Public Enum GVCErrorDefaultButton As Integer
        GVCErrorDefaultButton1 = 1
        GVCErrorDefaultButton2 = 2
        GVCErrorDefaultButton3 = 3
    End Enum

    ''' <summary>
    ''' Values that DisplayError assigns to oError.Style. Open's unmatched-templates prompt uses the
    ''' warning style, and every other call uses the error style.
    ''' </summary>
    Public Enum GVCErrorStyle As Integer
        GVCErrorStyleError = 0
        GVCErrorStyleWarning = 1
        GVCErrorStyleInformation = 2
        GVCErrorStyleQuestion = 3
    End Enum

    ''' <summary>
    ''' Every call in this class passes GVCErrorTypeProgram.
    ''' </summary>
    Public Enum GVCErrorType As Integer
        GVCErrorTypeVB = 0
        GVCErrorTypeProgram = 1
        GVCErrorTypeMessage = 2
    End Enum

    Public Enum GVCEventLogType As Integer
        GVCEventLogTypeError = 1
        GVCEventLogTypeWarning = 2
        GVCEventLogTypeInformation = 4
        GVCEventLogTypeAuditSuccess = 8
        GVCEventLogTypeAuditFailure = 10
    End Enum

    ''' <summary>
    ''' Compared with a column's DataType to tell numeric columns from text columns.
    ''' </summary>
    Private Enum GVCIODataType As Integer
        GVCIODataTypeNumeric = 0
        GVCIODataTypeText = 1
    End Enum

    Public Enum GVCVisualTheme As Integer
        GVCVisualTheme2000 = 0
        GVCVisualThemeVista = 1
        GVCVisualTheme2003 = 2
        GVCVisualThemeXP = 3
    End Enum

#End Region

End Class
