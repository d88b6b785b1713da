''' <summary>
''' Finds the Visual Studio instance that is debugging this process, through the COM running object
''' table, and moves its editor to a frame's source line.
''' </summary>
Friend Module IDE

#Region " Highlight Exception in Studio "

   ''' <summary>
   ''' ole32 entry points for reading the running object table and building bind contexts.
   ''' </summary>
   <System.Runtime.InteropServices.DllImport("ole32.dll")> _
   Public Function GetRunningObjectTable(ByVal reserved As Integer, ByRef prot As Runtime.InteropServices.ComTypes.IRunningObjectTable) As Integer
   End Function

   <System.Runtime.InteropServices.DllImport("ole32.dll")> _
   Public Function CreateBindCtx(ByVal reserved As Integer, ByRef ppbc As Runtime.InteropServices.ComTypes.IBindCtx) As Integer
   End Function

   Friend Sub HighlightException(ByVal oExceptionEx As ExceptionEx)
      Try
         ' The Static initializer runs only on the first call, and a Nothing result is kept as
         ' well. Later calls never search again.
         Static visualStudio As EnvDTE.DTE = GetCurrentVisualStudioInstance()

         If visualStudio IsNot Nothing Then
            Dim projectItem As EnvDTE.ProjectItem = visualStudio.Solution.FindProjectItem(oExceptionEx.FileName)

            If projectItem IsNot Nothing Then
               ' Opening in this view and activating it makes the item the ActiveDocument read
               ' below.
               projectItem.Open("{7651A701-06E5-11D1-8EBD-00A0C90F26EA}").Activate()

               Dim selection As EnvDTE.TextSelection = DirectCast(visualStudio.ActiveDocument.Selection, EnvDTE.TextSelection)
               ' Extending the selection and then calling SelectLine highlights the whole line.
               selection.MoveToLineAndOffset(oExceptionEx.LineNumber, oExceptionEx.Column, True)
               selection.SelectLine()
            End If

            If visualStudio.MainWindow.WindowState = EnvDTE.vsWindowState.vsWindowStateMinimize Then
               visualStudio.MainWindow.WindowState = EnvDTE.vsWindowState.vsWindowStateMaximize
            End If

            ' The IDE window is brought forward only on the first highlight per process. Later
            ' calls only move the selection.
            Static showOnce As Boolean
            If Not showOnce Then
               visualStudio.MainWindow.Activate()
               showOnce = True
            End If
         End If
      Catch ex As Exception
         System.Windows.Forms.MessageBox.Show("Oops! Wasn't able to highlight the exception.", _
                                        "Highlight Exception", _
                                        System.Windows.Forms.MessageBoxButtons.OK, _
                                        System.Windows.Forms.MessageBoxIcon.Warning)
      End Try
   End Sub

   Private Function GetCurrentVisualStudioInstance() As EnvDTE.DTE
      Try
         Dim foundVisualStudio As EnvDTE.DTE = Nothing
         ' Without an attached debugger, no search is made and Nothing is returned.
         If System.Diagnostics.Debugger.IsAttached Then
            Dim visualStudioInstances As Hashtable = GetVisualStudioInstances()
            If visualStudioInstances IsNot Nothing Then
               Dim currentProcessId As Integer = Process.GetCurrentProcess.Id
               Dim HashEnum As IDictionaryEnumerator = visualStudioInstances.GetEnumerator()

               While HashEnum.MoveNext
                  Dim key As String = CStr(HashEnum.Key)
                  If TypeOf HashEnum.Value Is EnvDTE.DTE Then
                     Dim visualStudio As EnvDTE.DTE = DirectCast(HashEnum.Value, EnvDTE.DTE)
                     Dim mysolution As String = visualStudio.Solution.FullName

                     Dim oProcs As EnvDTE.Processes = visualStudio.Debugger.DebuggedProcesses
                     If Not (oProcs Is Nothing) Then
                        ' An instance whose debugged processes cannot be enumerated is skipped,
                        ' and the search goes on.
                        Try
                           Dim oProc As EnvDTE.Process
                           For Each oProc In oProcs
                              If oProc.ProcessID = currentProcessId Then
                                 foundVisualStudio = visualStudio
                                 ' This leaves only the inner loop. The outer loop keeps going, so
                                 ' when several instances match, the last one found is returned.
                                 Exit For
                              End If
                           Next
                        Catch
                        End Try
                     End If
                  End If
               End While
            End If
         End If

         Return foundVisualStudio
      Catch
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' Gets a list of instances of Visual Studio running on the current machine.
   ''' </summary>
   ''' <returns>A Hashtable containing the instance of Visual Studio as value and 
   ''' path to Visual Studio solution as key.</returns>
   Private Function GetVisualStudioInstances() As Hashtable
      Try
         Dim visualStudioInstances As Hashtable = New Hashtable()

         ' get the running object table for this instance of Visual Studio
         ' iterate over all running instances of Visual Studio and localize due
         ' to the fact that current instance of Visual Studio is also in this list
         Dim rotEnum As IDictionaryEnumerator = GetRunningObjectTable().GetEnumerator

         While rotEnum.MoveNext
            Dim key As String = CStr(rotEnum.Key)

            ' Key for each instance of Visual Studio is in this format:
            ' !VisualStudio.DTE.11.0:4600
            If key.StartsWith("!VisualStudio.DTE", StringComparison.InvariantCultureIgnoreCase) Then
               ' as an addtional check, let's also confirm we have a valid instance from the object value 
               ' which should resolve to an EnvDTE.DTE object
               If TypeOf rotEnum.Value Is EnvDTE.DTE Then
                  ' we now have a valid instance of Visual Studio
                  visualStudioInstances.Item(key) = rotEnum.Value
               End If
            End If
         End While

         Return visualStudioInstances
      Catch ex As Exception
         Return New Hashtable
      End Try
   End Function


   ''' <summary>
   ''' Gets a hash table of running object table entries between visual studio
   ''' processes and their corresponding EnvDTE.DTE interface references
   ''' </summary>
   <STAThread()> _
   Private Function GetRunningObjectTable() As Hashtable
      Try
         Dim runningObjectTable As New Hashtable()
         Dim rotHandle As System.Runtime.InteropServices.ComTypes.IRunningObjectTable = Nothing
         Dim rotEnum As System.Runtime.InteropServices.ComTypes.IEnumMoniker = Nothing
         Dim pceltFetched As IntPtr

         GetRunningObjectTable(0, rotHandle)
         rotHandle.EnumRunning(rotEnum)
         rotEnum.Reset()

         ' Monikers are fetched one at a time. A return of 0 means one was fetched; anything else
         ' ends the loop.
         Dim monikers(0) As Runtime.InteropServices.ComTypes.IMoniker
         Dim bindCtx As Runtime.InteropServices.ComTypes.IBindCtx = Nothing
         Dim name As String = String.Empty
         Dim retVal As Object = Nothing

         ' loop through the rotEnum
         While rotEnum.Next(1, monikers, pceltFetched) = 0
            ' A fresh bind context is created for each moniker's display name.
            CreateBindCtx(0, bindCtx)
            monikers(0).GetDisplayName(bindCtx, Nothing, name)
            rotHandle.GetObject(monikers(0), retVal)
            ' An entry with a repeated display name overwrites the earlier one.
            runningObjectTable(name) = retVal
         End While
         Return runningObjectTable
      Catch ex As Exception
         ' Any COM failure yields an empty table, so callers find no instance.
         Return New Hashtable
      End Try
   End Function

#End Region

End Module
