' Part of the Syncfusion XlsIO stand-in: delimited text (CSV, tab) read and written with plain
' .NET. A field holding the separator, a quote or a line break is quoted, quotes doubled.
Namespace Syncfusion.XlsIO

    Friend Module DelimitedText

        ''' <summary>The records of a file; a quoted field may span lines.</summary>
        Function Read(fileName As String, separator As String, encoding As Text.Encoding) As List(Of List(Of String))
            Dim records As New List(Of List(Of String))
            Dim content As String
            Using reader As New StreamReader(fileName, encoding, True)
                content = reader.ReadToEnd()
            End Using
            Dim fields As New List(Of String), field As New Text.StringBuilder()
            Dim quoted = False, i = 0
            While i < content.Length
                Dim ch = content(i)
                If quoted Then
                    If ch = """"c AndAlso i + 1 < content.Length AndAlso content(i + 1) = """"c Then
                        field.Append(ch) : i += 1
                    ElseIf ch = """"c Then
                        quoted = False
                    Else
                        field.Append(ch)
                    End If
                ElseIf ch = """"c AndAlso field.Length = 0 Then
                    quoted = True
                ElseIf String.CompareOrdinal(content, i, separator, 0, separator.Length) = 0 Then
                    fields.Add(field.ToString()) : field.Clear()
                    i += separator.Length - 1
                ElseIf ch = vbCr OrElse ch = vbLf Then
                    If ch = vbCr AndAlso i + 1 < content.Length AndAlso content(i + 1) = vbLf Then i += 1
                    fields.Add(field.ToString()) : field.Clear()
                    records.Add(fields) : fields = New List(Of String)
                Else
                    field.Append(ch)
                End If
                i += 1
            End While
            If field.Length > 0 OrElse fields.Count > 0 Then
                fields.Add(field.ToString())
                records.Add(fields)
            End If
            Return records
        End Function

        Function Line(fields As IEnumerable(Of String), separator As String) As String
            Return String.Join(separator, fields.Select(
                Function(f) If(f.Contains(separator) OrElse f.IndexOfAny({""""c, ControlChars.Cr, ControlChars.Lf}) >= 0,
                               """" & f.Replace("""", """""") & """", f)))
        End Function

    End Module

End Namespace
