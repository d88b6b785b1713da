Imports System.Windows.Forms
Imports Zalbevio.Remark.Data.Validation.Persistence

''' <summary>
''' The two jobs: validate a record against a profile's rules, and edit a profile in the editor
''' window. Both begin behind the template's licence check.
''' </summary>
Public Class DataValidationTests
    Inherits TempFolderTest

    ' A template of one OMR field with questions of choices A to C, in the state a passed
    ' Template.Authenticate leaves, set from the test.
    Private Shared Function MakeTemplate(ParamArray names As String()) As Template
        ' The template starts in the state a passed licence check leaves, which is what lets
        ' OfficeTemplate and Validator accept it later; it gets a single page holding a single
        ' field.
        Dim t As Template = AuthenticatedTemplate()
        Dim p As New Page()
        t.Pages.Add(p)
        ' NumRows follows the number of names, so each question gets one row, and the three
        ' columns match the choices A, B and C; MakeTemplate("Q1", "Q2", "Q3") gives a 3 by 3
        ' field.
        Dim f As New OMRField() With {.FieldName = "Answers", .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal,
            .DataType = Template.DataType.Text, .NumRows = CShort(names.Length), .NumCols = 3, .Left = 100, .Top = 100, .Right = 250, .Bottom = 200}
        p.Fields.Add(f)
        For Each name As String In names
            Dim q As New Question() With {.QuestionName = name}
            ' Splitting "A,B,C" on the comma gives each question three answers, in that order.
            q.Answers.AddDelimitedStrings("A,B,C", ","c)
            f.Questions.Add(q)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Turns a question name into a rule reference by looking up that question's key in t. A
    ''' template built separately gets other keys for the same names, which the compatibility test
    ''' relies on.
    ''' </summary>
    Private Shared Function Q(t As Template, name As String) As Profile.QuestionReference
        Return New Profile.QuestionReference(t.GetItemsByName()(name).Key)
    End Function

    ' An equals condition, with its value's keywords encoded as the editor stores them.
    Private Shared Function Cond(question As Profile.QuestionReference, value As String) As Condition
        ' The encoded map comes from the same keyword match the editor uses, so a keyword value
        ' such as "[BLANK]" is stored as the editor would store it; a plain value like "A" goes
        ' through the same call.
        Return New Condition() With {.Question = question, .Operator = "=", .Value = value, .EncodedValueMap = DataTransform.ExecuteKeywordMatch(value).EncodedValueMap}
    End Function

    ' Rule 1: Q1 equals A sets the data-validation flag on Q1.
    Private Shared Function FlagRule(t As Template) As Rule
        ' The condition and the action both point at Q1 by its key in t. In the tests, Q1 = "A"
        ' turns Q1's flag string from "0" into "2048".
        Return New Rule() With {
            .Conditions = New List(Of Condition) From {Cond(Q(t, "Q1"), "A")},
            .Actions = New List(Of Persistence.Action) From {New Persistence.Action() With {.Action = ActionType.SetFlags, .Questions = New List(Of Profile.QuestionReference) From {Q(t, "Q1")}, .Flags = New List(Of FlagType) From {FlagType.DataValidation}}}}
    End Function

    ' Rule 2: Q2 flagged blank sets Q2's data to C.
    Private Shared Function DataRule(t As Template) As Rule
        ' The rule fires only when Q2's flags mark it as blank and nothing else: flags "1"
        ' matches, while "3" in the first test does not.
        Return New Rule() With {
            .Conditions = New List(Of Condition) From {Cond(Q(t, "Q2"), "[BLANK]")},
            .Actions = New List(Of Persistence.Action) From {New Persistence.Action() With {.Action = ActionType.SetData, .Questions = New List(Of Profile.QuestionReference) From {Q(t, "Q2")}, .Value = "C"}}}
    End Function

    ''' <summary>
    ''' Writes a profile bound to t, with the rules in the order given, as JSON under a fresh GUID
    ''' name, so no two profiles share a file.
    ''' </summary>
    Private Function SaveProfile(t As Template, ParamArray rules As Rule()) As String
        Dim profile As New Profile(t)
        profile.Rules.AddRange(rules)
        Dim file As String = Path.Combine(_Folder, Guid.NewGuid().ToString() & ".json")
        IO.File.WriteAllText(file, profile.ToJson())
        Return file
    End Function

    ''' <summary>
    ''' compatibility is ByRef so the caller sees what Initialize reports; callers that pass Nothing
    ''' do not look at it.
    ''' </summary>
    Private Shared Function Initialized(t As Template, profileFile As String, ByRef compatibility As Validator.ProfileCompatibility) As Validator
        Dim v As New Validator()
        ' The validator is given the OfficeTemplate wrapper, not the raw Template.
        v.Initialize(New OfficeTemplate(t), profileFile, compatibility)
        Return v
    End Function

    <Fact>
    Public Sub TheRulesChangeAMatchingRecordAndLeaveTheOthers()
        Dim t As Template = MakeTemplate("Q1", "Q2", "Q3")
        ' The value starts as Incompatible, so the assertion below can only pass if Initialize
        ' wrote Match.
        Dim compatibility As Validator.ProfileCompatibility = Validator.ProfileCompatibility.Incompatible
        Dim v As Validator = Initialized(t, SaveProfile(t, FlagRule(t), DataRule(t)), compatibility)
        Assert.Equal(Validator.ProfileCompatibility.Match, compatibility)

        ' data and flags are parallel arrays, with one string per question in template order.
        Dim data As String() = {"A", "", "B"}, flags As String() = {"0", "1", "0"}
        ' Q1 is "A", so rule 1 turns flags(0) into "2048". Q2 has flags "1" (blank), so rule 2
        ' writes "C" into data(1). Validate returns True because the record changed.
        Assert.True(v.Validate(data, flags))
        Assert.Equal({"A", "C", "B"}, data)
        Assert.Equal({"2048", "1", "0"}, flags)

        ' Q2 flagged blank and multiple is not exactly blank, and Q1 is not A: nothing changes.
        data = {"B", "", "C"} : flags = {"0", "3", "0"}
        ' When no rule changes anything, Validate returns False and both arrays keep their values.
        Assert.False(v.Validate(data, flags))
        Assert.Equal({"B", "", "C"}, data)
        Assert.Equal({"0", "3", "0"}, flags)
    End Sub

    <Fact>
    Public Sub AnEarlierRulesChangeIsKeptWhenALaterSatisfiedRuleChangesNothing()
        Dim t As Template = MakeTemplate("Q1", "Q2")
        ' This rule's condition holds for Q1 = "A", but it has no actions, so it changes nothing.
        Dim noActions As New Rule() With {.Conditions = New List(Of Condition) From {Cond(Q(t, "Q1"), "A")}}
        Dim v As Validator = Initialized(t, SaveProfile(t, FlagRule(t), noActions), Nothing)

        Dim data As String() = {"A", ""}, flags As String() = {"0", "0"}
        ' The later satisfied rule must neither clear the flag set by rule 1 nor turn the result
        ' to False.
        Assert.True(v.Validate(data, flags))
        Assert.Equal({"2048", "0"}, flags)
    End Sub

    <Fact>
    Public Sub AProfileIsMatchedToAnotherTemplateByNameOrReportedIncompatible()
        Dim t As Template = MakeTemplate("Q1", "Q2", "Q3")
        Dim file As String = SaveProfile(t, FlagRule(t), DataRule(t))

        ' Same names, new keys: compatible, and the rules still act by name.
        Dim compatibility As Validator.ProfileCompatibility
        ' A freshly built template has the same names but new keys, so the profile is reported
        ' Compatible rather than Match.
        Dim v As Validator = Initialized(MakeTemplate("Q1", "Q2", "Q3"), file, compatibility)
        Assert.Equal(Validator.ProfileCompatibility.Compatible, compatibility)
        Dim data As String() = {"A", "", ""}, flags As String() = {"0", "0", "0"}
        ' Rule 1 still finds Q1 by name and flags it. Q2 has flags "0", so rule 2 stays idle and
        ' data is unchanged.
        Assert.True(v.Validate(data, flags))
        Assert.Equal({"2048", "0", "0"}, flags)

        ' None of X1 to X3 matches a profile question, so the result is Incompatible; the returned
        ' validator is not used.
        Initialized(MakeTemplate("X1", "X2", "X3"), file, compatibility)
        Assert.Equal(Validator.ProfileCompatibility.Incompatible, compatibility)
    End Sub

    <Fact>
    Public Sub ABlankProfileFileLoadsNoRules()
        Dim file As String = Path.Combine(_Folder, "blank.json")
        ' An empty file is not an error here: Initialize returns normally and leaves the validator
        ' uninitialized.
        IO.File.WriteAllText(file, "")
        Assert.False(Initialized(MakeTemplate("Q1"), file, Nothing).IsInitialized)
    End Sub

    <Fact>
    Public Sub AnUnauthenticatedTemplateIsRefused()
        Dim t As Template = MakeTemplate("Q1", "Q2")
        Dim file As String = SaveProfile(t, FlagRule(t))
        Dim refused As New Template()
        ' These credentials are refused, so the template stays locked.
        Assert.False(refused.Authenticate("12345678", New String("A"c, 32)))
        ' Any exception type passes; the test checks only that Initialize does not go through on a
        ' locked template.
        Assert.ThrowsAny(Of Exception)(Sub() Initialized(refused, file, Nothing))
    End Sub

    <Fact>
    Public Sub TheEditorWindowAddsARuleAndSavesTheProfile()
        Dim t As Template = MakeTemplate("Q1", "Q2", "Q3")
        Dim file As String = SaveProfile(t, FlagRule(t))
        Dim failure As Exception = Nothing
        ' The timer handler fills these locals, and they are asserted after the modal Show
        ' returns. Any exception inside the handler is caught into failure instead of escaping on
        ' the message loop.
        Dim listed As Integer, tips As String = Nothing, closeShown, owned As Boolean

        ' The window is modal: a timer on its message loop sees the Close button inside the
        ' window, draws the tool strip and finds its buttons on it, opens the value tips, fills
        ' in rule 2 as a user would, keeps it, saves, ticks "run on exit" and closes.
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' Until the editor window is open, the handler returns without stopping the timer,
                ' so it tries again on the next tick.
                Dim dialog = Application.OpenForms.OfType(Of EditorDialog)().FirstOrDefault()
                If dialog Is Nothing Then Return
                ' The timer is stopped before anything else, so later ticks cannot run the steps
                ' again while the tips window or the button clicks are still in progress.
                timer.Stop()
                Try
                    Dim q2 As String = Q(t, "Q2").Id
                    ' The Close button counts as shown when its right edge lies within its
                    ' parent's client width.
                    closeShown = dialog.ButtonClose.Right <= dialog.ButtonClose.Parent.ClientSize.Width
                    Dim strip As ToolStrip = dialog.ToolStripMain
                    Using picture As New Drawing.Bitmap(strip.Width, strip.Height)
                        strip.DrawToBitmap(picture, strip.ClientRectangle)
                    End Using
                    ' Each button must be both in the strip's Items and have the strip as its
                    ' Owner.
                    owned = {dialog.ButtonOpen, dialog.ButtonSave, dialog.ButtonNewRule, dialog.ButtonKeepRule, dialog.ButtonRemoveRule, dialog.ButtonGroup,
                             dialog.ButtonUngroup, dialog.ButtonResetGroups, dialog.ButtonTips, dialog.ButtonHelp}.All(Function(b) strip.Items.Contains(b) AndAlso b.Owner Is strip)
                    dialog.ButtonTips.PerformClick()
                    ' First throws if the tips window did not open, and that exception ends up in
                    ' failure.
                    tips = Application.OpenForms.OfType(Of CriteriaTips)().First().RichTextBoxTip.Text
                    With dialog.GridConditions.Rows(0)
                        ' The question cell holds the question's key, not its name "Q2".
                        .Cells(ConditionsColumn.Question).Value = q2
                        .Cells(ConditionsColumn.Operator).Value = "="
                        .Cells(ConditionsColumn.Value).Value = "[BLANK]"
                    End With
                    With dialog.GridActions.Rows(0)
                        ' The action cell takes the action type's numeric value written as a
                        ' string.
                        .Cells(0).Value = CStr(CInt(ActionType.SetData))
                        ' The questions cell is a multi-select combo, so it is reloaded with its
                        ' list of choices and the selected keys instead of being given a Value.
                        DirectCast(.Cells(1), EditableMultiSelectComboBoxCell).ReloadCellState(.Cells(1), New List(Of RuleComboListItem) From {New RuleComboListItem(q2, "Q2")}, New List(Of String) From {q2})
                        .Cells(2).Value = "C"
                    End With
                    dialog.ButtonKeepRule.PerformClick()
                    ' The kept rule joins FlagRule, which was loaded from the file, so the list
                    ' should hold 2.
                    listed = dialog.ListRules.Items.Count
                    dialog.ButtonSave.PerformClick()
                    dialog.CheckRunOnExit.Checked = True
                Catch ex As Exception
                    failure = ex
                Finally
                    ' The dialog is closed in Finally, so Show returns even after a failure and
                    ' the test cannot hang on the modal window.
                    dialog.ButtonClose.PerformClick()
                End Try
            End Sub
        timer.Start()

        ' Show blocks until the dialog closes, which is why the timer has to be started first.
        Dim editor As New Editor()
        editor.Show(t, file)
        timer.Dispose()
        Assert.Null(failure)
        Assert.True(closeShown)
        Assert.True(owned)
        Assert.Equal(2, listed)
        Assert.Contains("[DATE+7]", tips)
        ' The profile was saved back to the file it was opened from.
        Assert.Equal(file, editor.ActiveProfileName)
        Assert.True(editor.AutoRunProfileOnExit)

        ' The saved profile now runs both rules.
        Dim v As Validator = Initialized(t, file, Nothing)
        Dim data As String() = {"A", "", ""}, flags As String() = {"0", "1", "0"}
        Assert.True(v.Validate(data, flags))
        Assert.Equal({"A", "C", ""}, data)
        Assert.Equal({"2048", "1", "0"}, flags)
    End Sub

End Class
