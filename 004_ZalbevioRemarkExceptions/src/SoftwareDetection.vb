''' <summary>
''' Collects machine details as multi-line text: installed .NET Framework versions read from the
''' registry, and antivirus products queried through WMI. Each function catches its own failures.
''' The .NET probe returns whatever it gathered so far, and the antivirus probe falls back to a
''' resource string.
''' </summary>
Friend Module SoftwareDetection

   ''' <summary>
   ''' Determines which version of .NET is installed.
   ''' </summary>
   ''' <returns>Returns information about the current .NET Framework installed.</returns>
   Friend Function GetInstalledDotNetFrameworks() As String
      Dim builder As New System.Text.StringBuilder()

      Try
         ' An empty machine name opens the local hive. If the key is absent, OpenSubKey yields
         ' Nothing and the enumeration throws, so the outer catch returns an empty result and
         ' skips the Release check.
         Using ndpKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, "").OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")
            For Each versionKeyName As String In ndpKey.GetSubKeyNames()
               ' The prefix test is case-sensitive, and non-"v" subkeys are ignored.
               If versionKeyName.StartsWith("v") Then

                  Dim versionKey As Microsoft.Win32.RegistryKey = ndpKey.OpenSubKey(versionKeyName)
                  Dim name As String = DirectCast(versionKey.GetValue("Version", ""), String)
                  Dim sp As String = versionKey.GetValue("SP", "").ToString()
                  Dim install As String = versionKey.GetValue("Install", "").ToString()

                  ' A key with no Install value is listed with its Version if present. Install "1"
                  ' with an SP gives, e.g., "v2.0 | 2.0.1 SP2". Any other Install value, or a
                  ' missing SP, adds nothing.
                  If String.IsNullOrEmpty(install) Then
                     builder.AppendLine(versionKeyName & (If(Not String.IsNullOrEmpty(name), " | " & name, String.Empty)))
                  ElseIf (Not String.IsNullOrEmpty(sp)) AndAlso install = "1" Then
                     builder.AppendLine(versionKeyName & " | " & name & " SP" & sp)
                  End If

                  If String.IsNullOrEmpty(name) Then
                     ' Subkey lines keep the parent key's name as prefix. sp is only refreshed
                     ' when a subkey has a Version, so an older SP can carry over.
                     For Each subKeyName As String In versionKey.GetSubKeyNames()
                        Dim subKey As Microsoft.Win32.RegistryKey = versionKey.OpenSubKey(subKeyName)
                        name = DirectCast(subKey.GetValue("Version", ""), String)
                        If Not String.IsNullOrEmpty(name) Then
                           sp = subKey.GetValue("SP", "").ToString()
                        End If

                        install = subKey.GetValue("Install", "").ToString()
                        If String.IsNullOrEmpty(install) Then
                           builder.AppendLine(versionKeyName & (If(Not String.IsNullOrEmpty(name), " | " & name, String.Empty)))
                        ElseIf Not (String.IsNullOrEmpty(sp)) AndAlso install = "1" Then
                           builder.AppendLine(versionKeyName & " | " & name & " SP" & sp)
                        End If

                     Next
                  End If
               End If
            Next
         End Using

         Using ndpKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, "").OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            If ndpKey IsNot Nothing AndAlso ndpKey.GetValue("Release") IsNot Nothing Then
               Dim releaseKey As Integer = CInt(Val(ndpKey.GetValue("Release")))
               ' Thresholds are tested from highest to lowest, so at most one line is added, and a
               ' Release below the smallest threshold adds none.
               If releaseKey >= 393273 Then
                  ' 4.6 RC or later
                  builder.AppendLine("4.6 RC or later")
               ElseIf releaseKey >= 379893 Then
                  ' 4.5.2 or later
                  builder.AppendLine("4.5.2 or later")
               ElseIf releaseKey >= 378675 Then
                  ' 4.5.1 or later
                  builder.AppendLine("4.5.1 or later")
               ElseIf releaseKey >= 378389 Then
                  ' 4.5 or later
                  builder.AppendLine("4.5 or later")
               End If
            End If
         End Using

         Return builder.ToString()
      Catch ex As Exception
         ' Lines collected before the failure are still returned.
         Return builder.ToString()
      End Try
   End Function

   ''' <summary>
   ''' Determines which antivirus software is installed.
   ''' </summary>
   ''' <returns>Returns the name of the antivirus, if it cannot find any it returns "No Antivirus".</returns>
   ''' <remarks>Due to polymorphic viruses, if you are having issue with an antivirus software do not report it.</remarks>
   Friend Function GetInstalledAntivirus() As String
      Try
         Dim builder As New System.Text.StringBuilder()
         ' Val reads the leading number, so "5.1.2600" gives 5 and picks the older namespace,
         ' while "6.1.7601" gives 6 and picks SecurityCenter2.
         Dim os As Integer = CInt(Val(My.Computer.Info.OSVersion))
         Dim searcher As New Management.ManagementObjectSearcher( _
             "root\SecurityCenter" & If(os = 5, String.Empty, "2"), _
             "SELECT * FROM AntiVirusProduct")

         For Each instance As Management.ManagementObject In searcher.Get()
            Dim value As String = instance("displayName").ToString()
            Dim state As String
            Try
               ' A missing productState throws and is caught below. Otherwise the raw value is
               ' appended in parentheses.
               state = instance("productState").ToString()
               If Not String.IsNullOrEmpty(state) Then
                  state = " (" & state & ")"
               End If
            Catch ex As Exception
               state = String.Empty
            End Try

            builder.AppendLine(value & state)
         Next

         If builder.Length = 0 Then
            ' An empty query result yields the "no antivirus" resource text.
            builder.AppendLine(My.Resources.NoAntivirusDetected)
         End If

         Return builder.ToString()

      Catch
         ' A failed query, such as an absent namespace, also yields that resource text alone.
         Return My.Resources.NoAntivirusDetected
      End Try
   End Function

End Module
