' Keeps a set of scaled scores, keyed by name, as string values under a current-user registry key,
' with an in-memory dictionary as a mirror. Refresh must run first because it sets the registry
' path and reloads the dictionary; until then Add and Remove return False. Add and Remove write
' the registry before the dictionary. Item parses the stored text back into ScaledScore objects.
' Reload is raised after each change that reaches the registry.
Imports Microsoft.Win32
<Serializable()> _
Public Class ScaledScoreManager

#Region "Variables Declaration"

''' <summary>
''' Maps trimmed value names to serialized score text; it matches the registry as of the last
''' Refresh plus any later Add and Remove calls.
''' </summary>
Private oScaledScores As New Dictionary(Of String, String)
Private sRegistryKey As String
Public Event Reload()
#End Region

#Region "Properties"

Public ReadOnly Property Count() As Integer
    Get
        Return oScaledScores.Count
    End Get
End Property

''' <summary>
''' This is the default property, so manager("x") returns a presence test rather than the score.
''' </summary>
Default Public ReadOnly Property Exists(ByVal Key As String) As Boolean
    Get
        Return oScaledScores.ContainsKey(Key)
    End Get
End Property

Public ReadOnly Property Keys() As String()
    Get
        Return oScaledScores.Keys.ToArray()
    End Get
End Property

Public ReadOnly Property Item(ByVal Key As String) As ScaledScore
    Get
        Dim stscr As ScaledScore = Nothing
        ' A missing key gives Nothing; the stored text is split on tabs.
        If oScaledScores.ContainsKey(Key) Then stscr = ScaledScore.FromString(oScaledScores(Key), ControlChars.Tab)
        Return stscr
    End Get
End Property

#End Region


#Region "Public Methods"

Private Function Add(ByVal sSubKey As String, ByVal sScaledScore As String) As Boolean
    Try
        If (Not String.IsNullOrWhiteSpace(sScaledScore)) AndAlso (Not String.IsNullOrWhiteSpace(sRegistryKey)) Then
            sSubKey = sSubKey.Trim()

            ' An existing key is left unchanged but still reported as success, so Add never
            ' overwrites a score.
            If (Not oScaledScores.ContainsKey(sSubKey)) Then

                Dim regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(sRegistryKey, True)

                If (regkey IsNot Nothing) Then
                    regkey.SetValue(sSubKey, sScaledScore)
                    oScaledScores.Add(sSubKey, sScaledScore)
                    regkey.Close()
                    RaiseEvent Reload()
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return False

    Catch ex As Exception
        Throw
    End Try
End Function

Public Function Add(ByVal SubKey As String, ByVal ScaledScore As ScaledScore) As Boolean
    If (ScaledScore IsNot Nothing) Then Return Add(SubKey, ScaledScore.ToString())
    Return False
End Function

Public Function Remove(ByVal SubKey As String) As Boolean
    Try
        If (Not String.IsNullOrWhiteSpace(sRegistryKey)) Then
            SubKey = SubKey.Trim()
            If (oScaledScores.ContainsKey(SubKey)) Then

                Dim regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(sRegistryKey, True)

                If (regkey IsNot Nothing) Then
                    ' If DeleteValue throws, the dictionary keeps the entry, and the key is still
                    ' closed before the exception propagates.
                    Try
                        regkey.DeleteValue(SubKey)
                        oScaledScores.Remove(SubKey)
                    Finally
                        regkey.Close()
                    End Try
                    RaiseEvent Reload()
                    Return True
                End If
            Else
                Return True
            End If
        End If
        Return False
    Catch ex As Exception
        Throw
    End Try
End Function

''' <summary>
''' Clears only the cache; the registry keeps its values and no Reload is raised.
''' </summary>
Public Sub Reset()
    oScaledScores.Clear()
End Sub

Public Function UpdateKey(ByVal OldKey As String, ByVal NewKey As String) As Boolean
    Try
        If (oScaledScores.ContainsKey(OldKey)) Then
            Dim sScaledScore As String = oScaledScores.Item(OldKey)
            ' For example, renaming "A" to " B " fails when "B" already exists, while a rename to
            ' the same trimmed name removes and re-adds the value.
            If (NewKey.Trim() <> OldKey.Trim()) AndAlso oScaledScores.ContainsKey(NewKey.Trim()) Then Return False
            Return Remove(OldKey) AndAlso Add(NewKey, sScaledScore)
        End If
    Catch ex As Exception
        Throw
    End Try
    Return False
End Function

Public Function Refresh(ByVal RegistrySubKey As String) As Boolean
    Try
        Dim bReg As Boolean
        Dim sSubKey As String
        oScaledScores.Clear()
        sRegistryKey = RegistrySubKey
        Dim regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(sRegistryKey, True)

        ' A missing key is created empty, so a first run starts with no scores.
        If (regkey Is Nothing) Then
            regkey = Registry.CurrentUser.CreateSubKey(sRegistryKey)
            bReg = (regkey IsNot Nothing)
        Else
            For Each sSubKey In regkey.GetValueNames()
                oScaledScores.Add(sSubKey, CStr(regkey.GetValue(sSubKey)))
            Next
            bReg = True
        End If
        If (bReg) Then regkey.Close()
        ' Raised even when creation failed and False is returned.
        RaiseEvent Reload()

        Return bReg

    Catch ex As Exception
        Throw
    End Try
End Function

#End Region

End Class
