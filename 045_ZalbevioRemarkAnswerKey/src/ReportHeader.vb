' Keeps a report header as string key/value pairs and stores it as a text file: a "[Header]" line
' followed by one key=value line per entry. Reset fills in a fixed set of keys with default
' values. Load calls Reset first, so keys missing from the file keep their defaults. Save writes
' the entries in the dictionary's enumeration order. Both methods read and write with
' Encoding.Default, so a file written by Save reads back the same through Load.
Option Explicit On
Option Strict On

Imports System.IO

<Serializable()>
Public Class ReportHeader
    Inherits Dictionary(Of String, String)

    Const HeaderTitle As String = "[Header]"

    ' This constructor will be useful for deserialization.
    Public Sub New(ByVal oSerilizationInfo As System.Runtime.Serialization.SerializationInfo,
                   ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' Passes serialization data to the base Dictionary, which rebuilds the entries when the
        ' object is deserialized.
        MyBase.New(oSerilizationInfo, oContext)
    End Sub

    ''' <summary>
    ''' Starts empty; Reset is not called here, so defaults appear only after Reset or Load.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns True after writing. When the dictionary is empty, nothing is written and the
    ''' function falls through to its default value, False.
    ''' </summary>
    Public Function Save(ByVal FileName As String) As Boolean

        Try
            If Me.Count > 0 Then
                ' The file is written to a temporary location first, so the target is replaced
                ' only after every line has been written.
                Dim fn_save As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
                Using sw As StreamWriter = New StreamWriter(fn_save, False, System.Text.Encoding.Default)
                    sw.WriteLine(HeaderTitle)
                    For Each kvp As System.Collections.Generic.KeyValuePair(Of String, String) In Me
                        sw.WriteLine(kvp.Key & "=" & kvp.Value)
                    Next
                    sw.Close()
                End Using
                ' Overwrites an existing target file; the temporary file is then removed.
                File.Copy(fn_save, FileName, True)
                File.Delete(fn_save)
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns True if the file exists. Otherwise the dictionary is left untouched and the function
    ''' returns its default value, False.
    ''' </summary>
    Public Function Load(ByVal FileName As String) As Boolean

        Try
            If File.Exists(FileName) Then
                Reset()
                Dim bFound As Boolean = False
                Using sr As StreamReader = New StreamReader(FileName, System.Text.Encoding.Default)
                    While Not sr.EndOfStream
                        Dim sr_line As String = sr.ReadLine()
                        ' The header match ignores case. It must be the first line; any other
                        ' first line ends the read, and only the Reset defaults remain.
                        If String.Compare(sr_line, HeaderTitle, True) = 0 Then
                            bFound = True
                        Else
                            If bFound Then
                                ' Splits only at the first "=". For example, "Note=a=b" gives key
                                ' "Note" and value "a=b". A key that itself contains "=" does not
                                ' load back the same. A line with no "=" is skipped.
                                Dim sr_tokens() As String = sr_line.Split(New Char() {"="c}, 2)
                                If sr_tokens.Length = 2 Then
                                    ' A key already present, whether from Reset or an earlier
                                    ' line, takes the value from this line.
                                    Me(sr_tokens(0)) = sr_tokens(1)
                                End If
                            Else
                                ' Reached only before the header line has been seen.
                                Exit While
                            End If
                        End If
                    End While
                    sr.Close()
                End Using
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Clears all entries and then adds 31 default keys taken from the embedded string table. Add
    ''' throws if any two of those keys come out equal.
    ''' </summary>
    Public Sub Reset()
        Try
            Me.Clear()
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3451), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3480), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3509), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3538), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3567), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3596), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3625), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3654), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3683), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3712), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3741), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3770), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3799), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3828), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3857), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3886), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3915), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3944), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(3973), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4004), String.Empty)
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4035), String.Empty)
            ' Unlike the keys above, which default to an empty string, this key and the ones after
            ' it default to a value read from the table.
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4066), Embedded.EmbeddedStringTable.ReadString(4091))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4094), Embedded.EmbeddedStringTable.ReadString(4091))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4119), Embedded.EmbeddedStringTable.ReadString(4091))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4144), Embedded.EmbeddedStringTable.ReadString(4169))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4172), Embedded.EmbeddedStringTable.ReadString(4169))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4197), Embedded.EmbeddedStringTable.ReadString(4169))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4222), Embedded.EmbeddedStringTable.ReadString(4247))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4250), Embedded.EmbeddedStringTable.ReadString(4247))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4275), Embedded.EmbeddedStringTable.ReadString(4247))
            Me.Add(Embedded.EmbeddedStringTable.ReadString(4300), Embedded.EmbeddedStringTable.ReadString(4325))
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
