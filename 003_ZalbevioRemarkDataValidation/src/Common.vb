' Shared helpers for the validation add-in. TemplateReadType is module-level state that
' Validator.Initialize sets from the loaded template, and TemplateDataFlags reads it to decide
' which flags count as persisted. Other helpers decide whether an OMR question gets a choice list,
' turn a COM window handle into a NativeWindow, and show or log exceptions. The grid helpers
' insert, trim and select DataGridView rows around a given row.
Imports System.Windows.Forms
Imports Zalbevio.Remark.Template

Friend Module Common

	''' <summary>
	''' Shared by every Validator instance, so the last Initialize call decides the value; read it
	''' only after initialization.
	''' </summary>
	Friend Property TemplateReadType() As Zalbevio.Remark.Template.ReadType

	Friend Function TemplateDataFlags() As Generic.List(Of FlagType)
		' Return the relevant (ie, persisted) data flags.
		Dim flags As Generic.List(Of FlagType) = [Enum].GetValues(GetType(FlagType)).OfType(Of FlagType)().ToList()

		' StarOcr drops five of the eleven members, leaving None, Blank, Mult, Barcode, Image and
		' DatabaseVerification (six flags).
		If TemplateReadType = Zalbevio.Remark.Template.ReadType.StarOcr Then
			Return flags.Except(New FlagType() {FlagType.Error, FlagType.Icr, FlagType.Ocr, FlagType.DataValidation, FlagType.Duplicate}).ToList()
		End If

		Return flags
	End Function

	Friend Function IsChoiceListVisible(ByVal templateQuestion As Question) As Boolean
		If templateQuestion Is Nothing Then
			Return False
		End If

		Dim questionField As Field = templateQuestion.Questions.Field
		If questionField Is Nothing Then
			Return False
		End If

		If questionField.RecognitionType <> Template.RecognitionType.OMR Then
			Return False
		End If

		' The DirectCast relies on the OMR check above; OMR field types other than the four circle
		' and box layouts fall through to False.
		Select Case DirectCast(questionField, OMRField).Type
			Case Template.OMRFieldType.CircleVertical
				Return True
			Case Template.OMRFieldType.CircleHorizontal
				Return True
			Case Template.OMRFieldType.BoxVertical
				Return True
			Case Template.OMRFieldType.BoxHorizontal
				Return True
		End Select

		Return False
	End Function

	Friend Function ComFormHandleToWin32(formHandle As Integer) As NativeWindow
		Try
			' Failures are logged and yield Nothing, so callers must handle a Nothing result.
			Return NativeWindow.FromHandle(New IntPtr(formHandle))
		Catch ex As Exception
			WriteEventLogEntry(ex)
			Return Nothing
		End Try
	End Function

	Friend Sub ShowException(ex As Exception)
		ShowException(ex, Nothing)
	End Sub

	Friend Sub ShowException(ex As Exception, owner As IWin32Window)
		Try
			If ex Is Nothing Then
				Return
			End If

			If owner Is Nothing Then
				MessageBox.Show(ex.Message, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				MessageBox.Show(owner, ex.Message, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		Catch innerEx As Exception
		Finally
			' Logging sits in Finally so the exception is recorded whether or not the message box
			' could be shown; the empty Catch keeps display failures from escaping.
			WriteEventLogEntry(ex)
		End Try
	End Sub

	Friend Sub WriteEventLogEntry(ex As Exception)
		Try
			' The product name is the event source; the empty Catch means a logging failure never
			' reaches the caller.
			EventLog.WriteEntry(My.Application.Info.ProductName, ex.ToString(), EventLogEntryType.Error)
		Catch innerEx As Exception
		End Try
	End Sub

	Friend Sub InsertNewRow(row As DataGridViewRow)
		If row Is Nothing Then
			Return
		End If

		' Adds one blank row directly below the given row, e.g. a row at index 2 gets a new row at
		' index 3.
		row.DataGridView.Rows.Insert(row.Index + 1, 1)
	End Sub

	Friend Sub RemoveSubsequentRows(row As DataGridViewRow)
		If row Is Nothing Then
			Return
		End If

		' Keeps this row and everything above it: a row at index 4 gives RowCount 5, dropping all
		' later rows.
		Dim rewriteCount As Integer = row.Index + 1
		row.DataGridView.RowCount = rewriteCount
	End Sub

	Friend Sub AutoSelectRowsBasedOnCellSelection(grid As DataGridView)
		' Intended to be called when the selection changed event is raised.
		If grid Is Nothing Then
			Return
		End If

		' Rows already selected means the user picked rows, so only a pure cell selection is
		' promoted.
		If grid.SelectedRows.Count > 0 Then
			Return
		End If

		Try
			grid.SuspendLayout()

			For Each cell As DataGridViewCell In grid.SelectedCells
				' The Contains check selects a row once even when several of its cells are
				' selected.
				If grid.SelectedRows.Contains(cell.OwningRow) = False Then
					cell.OwningRow.Selected = True
				End If
			Next
		Finally
			grid.ResumeLayout()
		End Try
	End Sub

End Module
