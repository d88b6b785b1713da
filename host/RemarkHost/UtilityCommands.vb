''' <summary>035: the common dialogs of clsGVCCommonDialog (open, add, save, folder); a cancelled dialog prints Nothing.</summary>
Module UtilityCommands

    ''' <summary>
    ''' Each command builds a fresh dialog, takes its optional settings from the positional
    ''' arguments in order, and shows it on an STA thread. It always returns 0, so a cancelled
    ''' dialog counts as success and differs only in what it prints.
    ''' </summary>
    Sub Register()
        ' dialog-open [directory] [filter]
        Add("dialog-open", Function(a)
                               Dim dlg As New Zalbevio.Remark.Utility.clsGVCCommonDialog()
                               If a.Length > 0 Then dlg.Directory = a(0)
                               If a.Length > 1 Then dlg.FileFilter = a(1)
                               ' A cancelled dialog, which gives Nothing, prints the word Nothing.
                               Console.WriteLine("Open: " & Shown(OnSta(Function() dlg.ShowOpen())))
                               Return 0
                           End Function)
        ' dialog-add [directory] [filter]: the multi-select open dialog
        Add("dialog-add", Function(a)
                              Dim dlg As New Zalbevio.Remark.Utility.clsGVCCommonDialog()
                              If a.Length > 0 Then dlg.Directory = a(0)
                              If a.Length > 1 Then dlg.FileFilter = a(1)
                              Dim files = OnSta(Function() dlg.ShowAdd())
                              ' A cancelled multi-select gives Nothing, which prints as Nothing,
                              ' while chosen files print comma-separated in the order the dialog
                              ' returns them.
                              Console.WriteLine("Add: " & If(files Is Nothing, "Nothing", String.Join(", ", files)))
                              Return 0
                          End Function)
        ' dialog-save [directory] [file name]
        Add("dialog-save", Function(a)
                               Dim dlg As New Zalbevio.Remark.Utility.clsGVCCommonDialog()
                               If a.Length > 0 Then dlg.Directory = a(0)
                               If a.Length > 1 Then dlg.FileName = a(1)
                               Console.WriteLine("Save: " & Shown(OnSta(Function() dlg.ShowSave())))
                               Return 0
                           End Function)
        ' dialog-folder [directory]
        Add("dialog-folder", Function(a)
                                 Dim dlg As New Zalbevio.Remark.Utility.clsGVCCommonDialog()
                                 If a.Length > 0 Then dlg.Directory = a(0)
                                 Console.WriteLine("Folder: " & Shown(OnSta(Function() dlg.ShowDirectoryBrowser())))
                                 Return 0
                             End Function)
    End Sub

    Private Function Shown(value As String) As String
        ' The If operator replaces only Nothing, so an empty string returned by the dialog prints
        ' as an empty value, not as Nothing.
        Return If(value, "Nothing")
    End Function

    ''' <summary>Common dialogs need a single-threaded apartment, as in the main program's UI thread.</summary>
    Private Function OnSta(Of T)(show As Func(Of T)) As T
        ' Both locals are captured by the lambda and written on the worker thread, and they are
        ' read only after Join has returned.
        Dim result As T, failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Try
                                               result = show()
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                       End Sub)
        ' The apartment state must be set before Start, because a running thread's apartment can
        ' no longer be changed.
        th.SetApartmentState(Threading.ApartmentState.STA)
        th.Start()
        ' Join blocks the command until the dialog closes, so the calling thread waits for the
        ' user.
        th.Join()
        ' An exception from the dialog is raised again on the calling thread, so a failing dialog
        ' makes the command throw instead of printing a result.
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

End Module
