''' <summary>
''' Presents a dialog where the user picks which input column holds the student ID and, optionally,
''' which holds the test version, and returns both as 1-based column numbers. The constructor fills
''' both combo boxes from the columns flagged for inclusion and preselects the indexes passed in.
''' The caller reads ResultStudentIDIndex and ResultTestVersionIndex once the dialog closes with OK.
''' Every selection change re-runs CheckSelections, which keeps OK disabled until the pair is valid.
''' </summary>
Friend Class frmRequirements

    '***************************************************************************************************************************
    ' <summary>
    '  frmRequirements is the class that provides the Selection Form used to specify REMARK Required fields.
    ' </summary>
    ' <remarks>
    ' </remarks>
    '***************************************************************************************************************************

    ' All REMARK Fields are returned 1 based...
    Public Class ComboBoxItem
        ''' <summary>
        ''' Holds the 1-based column number, or 0 for the "no test version" entry.
        ''' </summary>
        Public ReadOnly Property Value As Integer
        Public ReadOnly Property [Key] As String

        Public Sub New([Key] As String, Value As Integer)
            Me.Key = [Key]
            Me.Value = Value
        End Sub

        ''' <summary>
        ''' The combo box shows each item's ToString, so the list displays the column name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    Public ReadOnly Property ResultStudentIDIndex() As Integer
        Get
            ' SelectedItem is typed Object, so Value is resolved late bound; with no selection the
            ' result is 0.
            Return If(cboStudentID.SelectedItem Is Nothing, 0, cboStudentID.SelectedItem.Value)
        End Get
    End Property

    Public ReadOnly Property ResultTestVersionIndex() As Integer
        Get
            Return If(cboTestVersion.SelectedItem Is Nothing, 0, cboTestVersion.SelectedItem.Value)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByRef oIO As Object, iStudentIDIndex As Integer, iTestVersionIndex As Integer)
        Try
            InitializeComponent()

            ' The font changes only when a font name is given; a size that Val reads as 0 or less
            ' keeps the current size.
            If oIO IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(oIO.FontName) Then
                If Val(oIO.FontSize) > 0 Then
                    Font = New Font(CStr(oIO.FontName), CSng(oIO.FontSize))
                Else
                    Font = New Font(CStr(oIO.FontName), Font.Size)
                End If
            End If

            ' Only the test version list gets a 0 entry, so that field can stay unset while a
            ' student ID cannot.
            cboTestVersion.Items.Add(New ComboBoxItem(My.Resources.NoTestVersionsSetText, 0))

            Dim i As Integer
            Dim iIndex As Integer

            For i = 1 To oIO.Columns.Count

                If oIO.Columns(i).FieldInclude Then

                    ' Items.Add returns the list position, which differs from i when columns are
                    ' skipped. For example, if only columns 1 and 3 are included, column 3 sits at
                    ' position 1 here but at position 2 in the test version list.
                    iIndex = cboStudentID.Items.Add(New ComboBoxItem(oIO.Columns(i).FieldName, i))
                    If i = iStudentIDIndex Then
                        cboStudentID.SelectedIndex = iIndex
                    End If

                    iIndex = cboTestVersion.Items.Add(New ComboBoxItem(oIO.Columns(i).FieldName, i))
                    If i = iTestVersionIndex Then
                        cboTestVersion.SelectedIndex = iIndex
                    End If

                End If

            Next

            ' Sets OK's state for the preselected values before the form is shown.
            CheckSelections()
        Catch ex As Exception
            ' A failure while building the lists is reported with code 9000, and the form keeps
            ' the items added so far.
            Generator.ErrorHandler.DisplayError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
        End Try
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub CANCEL_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cbStudentID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboStudentID.SelectedIndexChanged
        CheckSelections()
    End Sub

    Private Sub cbTestVersion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTestVersion.SelectedIndexChanged
        CheckSelections()
    End Sub

    Private Sub CheckSelections()
        ' With student ID column 3 and test version 3, OK stays disabled; with test version 0, it
        ' is enabled.
        cmdOK.Enabled = cboStudentID.SelectedItem IsNot Nothing AndAlso ResultStudentIDIndex > 0 AndAlso ResultStudentIDIndex <> ResultTestVersionIndex
    End Sub
End Class
