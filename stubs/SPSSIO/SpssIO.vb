' Stand-in for the SPSS I/O library, a native Windows DLL that is not in the repository and can't
' be had. It holds the 23 calls that 036's clsGVCIOSPSS makes, with their handles and return codes
' (0 success, above 0 an error), and reads and writes SPSS system files (.sav) itself, as the
' public description of the format lays them out: little-endian, uncompressed, numeric variables
' and string variables of up to 255 bytes (UTF-8), with variable labels, print and write formats,
' missing values, value labels, long variable names and multiple-response sets.
Imports System.IO
Imports System.Text

Public Module SpssIO

    Private Const SPSS_OK As Integer = 0
    Private Const SPSS_FILE_OERROR As Integer = 1
    Private Const SPSS_FILE_WERROR As Integer = 2
    Private Const SPSS_FILE_RERROR As Integer = 3
    Private Const SPSS_INVALID_HANDLE As Integer = 5
    Private Const SPSS_INVALID_FILE As Integer = 6
    Private Const SPSS_OPEN_RDMODE As Integer = 8
    Private Const SPSS_OPEN_WRMODE As Integer = 9
    Private Const SPSS_INVALID_VARNAME As Integer = 10
    Private Const SPSS_DICT_EMPTY As Integer = 11
    Private Const SPSS_VAR_NOTFOUND As Integer = 12
    Private Const SPSS_DUP_VAR As Integer = 13
    Private Const SPSS_NUME_EXP As Integer = 14
    Private Const SPSS_STR_EXP As Integer = 15
    Private Const SPSS_INVALID_VARTYPE As Integer = 17
    Private Const SPSS_INVALID_MISSFOR As Integer = 18
    Private Const SPSS_INVALID_PRFOR As Integer = 20
    Private Const SPSS_INVALID_WRFOR As Integer = 21
    Private Const SPSS_DICT_COMMIT As Integer = 30
    Private Const SPSS_DICT_NOTCOMMIT As Integer = 31
    Private Const SPSS_EXC_STRVALUE As Integer = 47
    Private Const SPSS_INVALID_MRSETDEF As Integer = 70
    Private Const SPSS_INVALID_MRSETNAME As Integer = 71
    Private Const SPSS_DUP_MRSETNAME As Integer = 72

    ''' <summary>The system-missing value: the most negative Double.</summary>
    Private ReadOnly SysMis As Double = -Double.MaxValue
    Private ReadOnly Utf8 As Encoding = New UTF8Encoding(False)
    Private ReadOnly Reserved As String() = {"ALL", "AND", "BY", "EQ", "GE", "GT", "LE", "LT", "NE", "NOT", "OR", "TO", "WITH"}

    Private Class SavVariable
        Public Name As String
        Public ShortName As String
        ''' <summary>0 numeric, else the string width in bytes.</summary>
        Public Type As Integer
        Public Label As String = ""
        Public PrintFormat As Integer
        Public WriteFormat As Integer
        ''' <summary>As the variable record stores it: 0 to 3 values, -2 a range, -3 a range and a value.</summary>
        Public MissingFormat As Integer
        Public Missing As New List(Of Byte())
        Public ValueLabels As New List(Of KeyValuePair(Of Double, String))
        ''' <summary>The first 8-byte slot of the variable in a case.</summary>
        Public Offset As Integer

        Public ReadOnly Property Slots As Integer
            Get
                Return If(Type = 0, 1, (Type + 7) \ 8)
            End Get
        End Property
    End Class

    Private Class SavFile
        Public Writing As Boolean
        Public Stream As FileStream
        Public Variables As New List(Of SavVariable)
        Public MultRespSets As New List(Of String)
        Public Committed As Boolean
        Public Cases As Integer
        Public CasesRead As Integer
        ''' <summary>The current case, 8 bytes a slot.</summary>
        Public Record As Byte()
    End Class

    Private ReadOnly Files As New Dictionary(Of Integer, SavFile)
    Private NextHandle As Integer = 1

#Region " Writing "

    Public Function spssOpenWrite(ByVal fileName As String, ByRef handle As Integer) As Integer
        Try
            Dim file As New SavFile With {.Writing = True, .Stream = New FileStream(fileName, FileMode.Create, FileAccess.Write)}
            handle = NextHandle : NextHandle += 1
            Files(handle) = file
            Return SPSS_OK
        Catch
            Return SPSS_FILE_OERROR
        End Try
    End Function

    Public Function spssSetVarName(ByVal handle As Integer, ByVal varName As String, ByVal varType As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Writable(handle, file)
        If ret <> SPSS_OK Then Return ret
        varName = Clean(varName)
        If Not IsValidName(varName) Then Return SPSS_INVALID_VARNAME
        ' The real SPSS I/O library takes string widths up to 32767, but this stub refuses any
        ' width above 255 with SPSS_INVALID_VARTYPE.
        If varType < 0 OrElse varType > 255 Then Return SPSS_INVALID_VARTYPE
        If Find(file, varName) IsNot Nothing Then Return SPSS_DUP_VAR
        Dim shortName = varName.ToUpperInvariant()
        shortName = shortName.Substring(0, Math.Min(8, shortName.Length))
        Dim n = 1
        While file.Variables.Any(Function(v) v.ShortName = shortName)
            shortName = varName.ToUpperInvariant().Substring(0, Math.Min(8 - CStr(n).Length, varName.Length)) & CStr(n)
            n += 1
        End While
        ' Numbers default to F8.2, strings to A and their width.
        Dim format = If(varType = 0, &H50802, (1 << 16) Or (varType << 8))
        file.Variables.Add(New SavVariable With {.Name = varName, .ShortName = shortName, .Type = varType,
                                                 .PrintFormat = format, .WriteFormat = format})
        Return SPSS_OK
    End Function

    Public Function spssSetVarLabel(ByVal handle As Integer, ByVal varName As String, ByVal varLabel As String) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        variable.Label = Truncate(Clean(varLabel), 255)
        Return SPSS_OK
    End Function

    Public Function spssSetVarPrintFormat(ByVal handle As Integer, ByVal varName As String, ByVal printType As Integer, ByVal printDec As Integer, ByVal printWid As Integer) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        If Not IsValidFormat(variable, printType, printDec, printWid) Then Return SPSS_INVALID_PRFOR
        variable.PrintFormat = (printType << 16) Or (printWid << 8) Or printDec
        Return SPSS_OK
    End Function

    Public Function spssSetVarWriteFormat(ByVal handle As Integer, ByVal varName As String, ByVal writeType As Integer, ByVal writeDec As Integer, ByVal writeWid As Integer) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        If Not IsValidFormat(variable, writeType, writeDec, writeWid) Then Return SPSS_INVALID_WRFOR
        variable.WriteFormat = (writeType << 16) Or (writeWid << 8) Or writeDec
        Return SPSS_OK
    End Function

    ''' <summary>missingFormat 0 to 3 values, -2 the range missingVal1 to missingVal2, -3 that range and missingVal3.</summary>
    Public Function spssSetVarNMissingValues(ByVal handle As Integer, ByVal varName As String, ByVal missingFormat As Integer, ByVal missingVal1 As Double, ByVal missingVal2 As Double, ByVal missingVal3 As Double) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type <> 0 Then Return SPSS_NUME_EXP
        If missingFormat < -3 OrElse missingFormat = -1 OrElse missingFormat > 3 Then Return SPSS_INVALID_MISSFOR
        variable.MissingFormat = missingFormat
        variable.Missing = {missingVal1, missingVal2, missingVal3}.Take(Math.Abs(missingFormat)).Select(Function(d) BitConverter.GetBytes(d)).ToList()
        Return SPSS_OK
    End Function

    ''' <summary>Up to three discrete missing values of a string variable, each of its first 8 bytes.</summary>
    Public Function spssSetVarCMissingValues(ByVal handle As Integer, ByVal varName As String, ByVal missingFormat As Integer, ByVal missingVal1 As String, ByVal missingVal2 As String, ByVal missingVal3 As String) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type = 0 Then Return SPSS_STR_EXP
        If missingFormat < 0 OrElse missingFormat > 3 Then Return SPSS_INVALID_MISSFOR
        variable.MissingFormat = missingFormat
        variable.Missing = {missingVal1, missingVal2, missingVal3}.Take(missingFormat).Select(Function(s) Padded(Clean(s), 8)).ToList()
        Return SPSS_OK
    End Function

    ''' <summary>Labels a value of a numeric variable; a second label for the same value replaces the first.</summary>
    Public Function spssSetVarNValueLabel(ByVal handle As Integer, ByVal varName As String, ByVal value As Double, ByVal label As String) As Integer
        Dim variable As SavVariable = Nothing
        Dim ret = DictionaryVariable(handle, varName, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type <> 0 Then Return SPSS_NUME_EXP
        variable.ValueLabels.RemoveAll(Function(l) l.Key = value)
        variable.ValueLabels.Add(New KeyValuePair(Of Double, String)(value, Truncate(Clean(label), 120)))
        Return SPSS_OK
    End Function

    ''' <summary>
    ''' A multiple-response set over numeric variables: a dichotomy set (isDichotomy not 0) counts
    ''' countedValue, a category set counts every value. The set's name begins with $.
    ''' </summary>
    Public Function spssAddMultRespDefN(ByVal handle As Integer, ByVal mrSetName As String, ByVal mrSetLabel As String, ByVal isDichotomy As Integer, ByVal countedValue As Integer, ByVal varNames As String(), ByVal numVars As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Writable(handle, file)
        If ret <> SPSS_OK Then Return ret
        mrSetName = Clean(mrSetName)
        If Not mrSetName.StartsWith("$") OrElse Not IsValidName("M" & mrSetName.Substring(1)) Then Return SPSS_INVALID_MRSETNAME
        If file.MultRespSets.Any(Function(s) s.StartsWith(mrSetName & "=", StringComparison.OrdinalIgnoreCase)) Then Return SPSS_DUP_MRSETNAME
        If varNames Is Nothing OrElse numVars < 1 OrElse numVars > varNames.Length Then Return SPSS_INVALID_MRSETDEF
        Dim members As New List(Of String)
        For i = 0 To numVars - 1
            Dim variable = Find(file, Clean(varNames(i)))
            If variable Is Nothing OrElse variable.Type <> 0 Then Return SPSS_INVALID_MRSETDEF
            members.Add(variable.ShortName.ToLowerInvariant())
        Next
        Dim label = Clean(mrSetLabel)
        Dim counted = CStr(countedValue)
        file.MultRespSets.Add(mrSetName & "=" & If(isDichotomy <> 0, "D" & counted.Length & " " & counted & " ", "C ") &
                              Utf8.GetByteCount(label) & " " & label & " " & String.Join(" ", members))
        Return SPSS_OK
    End Function

    ''' <summary>Writes the dictionary; after it, variables are set case by case.</summary>
    Public Function spssCommitHeader(ByVal handle As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Writable(handle, file)
        If ret <> SPSS_OK Then Return ret
        If file.Variables.Count = 0 Then Return SPSS_DICT_EMPTY
        Dim slots = 0
        For Each variable In file.Variables
            variable.Offset = slots
            slots += variable.Slots
        Next
        Try
            Dim w As New BinaryWriter(file.Stream, Utf8)
            ' The header, 176 bytes.
            w.Write(Utf8.GetBytes("$FL2"))
            w.Write(Padded("@(#) SPSS DATA FILE - SPSS I/O stand-in", 60))
            w.Write(2) ' layout code
            w.Write(slots)
            w.Write(0) ' not compressed
            w.Write(0) ' no weight variable
            w.Write(-1) ' cases, set on close
            w.Write(100.0) ' compression bias
            w.Write(Padded(Now.ToString("dd MMM yy", Globalization.CultureInfo.InvariantCulture), 9))
            w.Write(Padded(Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), 8))
            w.Write(Padded("", 64))
            w.Write(New Byte(2) {})
            For Each variable In file.Variables
                Dim label = Utf8.GetBytes(variable.Label)
                w.Write(2)
                w.Write(variable.Type)
                w.Write(If(label.Length > 0, 1, 0))
                w.Write(variable.MissingFormat)
                w.Write(variable.PrintFormat)
                w.Write(variable.WriteFormat)
                w.Write(Padded(variable.ShortName, 8))
                If label.Length > 0 Then
                    w.Write(label.Length)
                    w.Write(label)
                    w.Write(New Byte((4 - label.Length Mod 4) Mod 4 - 1) {})
                End If
                For Each value In variable.Missing
                    w.Write(value)
                Next
                ' A string longer than 8 bytes takes one continuation record per further slot.
                For i = 2 To variable.Slots
                    w.Write(2) : w.Write(-1) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
                    w.Write(Padded("", 8))
                Next
            Next
            For Each variable In file.Variables.Where(Function(v) v.ValueLabels.Count > 0)
                w.Write(3)
                w.Write(variable.ValueLabels.Count)
                For Each pair In variable.ValueLabels
                    Dim label = Utf8.GetBytes(pair.Value)
                    w.Write(pair.Key)
                    w.Write(CByte(label.Length))
                    w.Write(label)
                    w.Write(New Byte((8 - (label.Length + 1) Mod 8) Mod 8 - 1) {})
                Next
                w.Write(4)
                w.Write(1)
                w.Write(variable.Offset + 1)
            Next
            ' Machine integer info: version 1.0.0, IEEE 754, little-endian, UTF-8.
            WriteInfo(w, 3, 4, {1, 0, 0, -1, 1, 1, 2, 65001}.SelectMany(Function(i) BitConverter.GetBytes(i)).ToArray())
            ' Machine floating-point info: system-missing, highest and lowest values.
            WriteInfo(w, 4, 8, {SysMis, Double.MaxValue, BitConverter.Int64BitsToDouble(&HFFEFFFFFFFFFFFFEL)}.SelectMany(Function(d) BitConverter.GetBytes(d)).ToArray())
            If file.MultRespSets.Count > 0 Then
                WriteInfo(w, 7, 1, Utf8.GetBytes(String.Concat(file.MultRespSets.Select(Function(s) s & vbLf))))
            End If
            WriteInfo(w, 13, 1, Utf8.GetBytes(String.Join(vbTab, file.Variables.Select(Function(v) v.ShortName & "=" & v.Name))))
            WriteInfo(w, 20, 1, Utf8.GetBytes("UTF-8"))
            w.Write(999)
            w.Write(0)
            w.Flush()
        Catch
            Return SPSS_FILE_WERROR
        End Try
        file.Record = New Byte(slots * 8 - 1) {}
        ClearRecord(file)
        file.Committed = True
        Return SPSS_OK
    End Function

    Public Function spssSetValueNumeric(ByVal handle As Integer, ByVal varHandle As Double, ByVal value As Double) As Integer
        Dim file As SavFile = Nothing
        Dim variable As SavVariable = Nothing
        Dim ret = CaseVariable(handle, True, varHandle, file, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type <> 0 Then Return SPSS_NUME_EXP
        BitConverter.GetBytes(value).CopyTo(file.Record, variable.Offset * 8)
        Return SPSS_OK
    End Function

    ''' <summary>A string longer than the variable's width is refused.</summary>
    Public Function spssSetValueChar(ByVal handle As Integer, ByVal varHandle As Double, ByVal value As String) As Integer
        Dim file As SavFile = Nothing
        Dim variable As SavVariable = Nothing
        Dim ret = CaseVariable(handle, True, varHandle, file, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type = 0 Then Return SPSS_STR_EXP
        value = Clean(value)
        If Utf8.GetByteCount(value) > variable.Type Then Return SPSS_EXC_STRVALUE
        Padded(value, variable.Slots * 8).CopyTo(file.Record, variable.Offset * 8)
        Return SPSS_OK
    End Function

    ''' <summary>Writes the current case; the next one starts system-missing and blank.</summary>
    Public Function spssCommitCaseRecord(ByVal handle As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, True, file)
        If ret <> SPSS_OK Then Return ret
        If Not file.Committed Then Return SPSS_DICT_NOTCOMMIT
        Try
            file.Stream.Write(file.Record, 0, file.Record.Length)
        Catch
            Return SPSS_FILE_WERROR
        End Try
        file.Cases += 1
        ClearRecord(file)
        Return SPSS_OK
    End Function

    ''' <summary>Sets the case count in the header and closes the file.</summary>
    Public Function spssCloseWrite(ByVal handle As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, True, file)
        If ret <> SPSS_OK Then Return ret
        Files.Remove(handle)
        Try
            If file.Committed Then
                file.Stream.Position = 80
                file.Stream.Write(BitConverter.GetBytes(file.Cases), 0, 4)
            End If
            file.Stream.Close()
        Catch
            Return SPSS_FILE_WERROR
        End Try
        Return SPSS_OK
    End Function

#End Region

#Region " Reading "

    Public Function spssOpenRead(ByVal fileName As String, ByRef handle As Integer) As Integer
        Dim stream As FileStream
        Try
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch
            Return SPSS_FILE_OERROR
        End Try
        Dim file As New SavFile With {.Stream = stream}
        Try
            Dim r As New BinaryReader(stream, Utf8)
            If Utf8.GetString(r.ReadBytes(4)) <> "$FL2" Then Throw New InvalidDataException()
            r.ReadBytes(60)
            ' The real library also reads files written in big-endian byte order, but this stub
            ' rejects any layout code other than 2 and returns SPSS_INVALID_FILE.
            If r.ReadInt32() <> 2 Then Throw New InvalidDataException() ' only little-endian files
            Dim slots = r.ReadInt32()
            ' The real library reads compressed system files too, but this stub rejects every
            ' compressed file with SPSS_INVALID_FILE.
            If r.ReadInt32() <> 0 Then Throw New InvalidDataException() ' only uncompressed files
            r.ReadInt32()
            file.Cases = r.ReadInt32()
            r.ReadBytes(8 + 9 + 8 + 64 + 3)
            Dim longNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim offset = 0
            Do
                Select Case r.ReadInt32()
                    Case 2
                        Dim type = r.ReadInt32()
                        Dim hasLabel = r.ReadInt32()
                        Dim missing = r.ReadInt32()
                        Dim variable As New SavVariable With {.Type = type, .MissingFormat = missing, .PrintFormat = r.ReadInt32(),
                                                              .WriteFormat = r.ReadInt32(), .ShortName = Utf8.GetString(r.ReadBytes(8)).TrimEnd(), .Offset = offset}
                        variable.Name = variable.ShortName
                        If hasLabel <> 0 Then
                            Dim length = r.ReadInt32()
                            variable.Label = Utf8.GetString(r.ReadBytes(length))
                            r.ReadBytes((4 - length Mod 4) Mod 4)
                        End If
                        For i = 1 To Math.Abs(missing)
                            variable.Missing.Add(r.ReadBytes(8))
                        Next
                        offset += 1
                        If type >= 0 Then file.Variables.Add(variable)
                    Case 3
                        For i = 1 To r.ReadInt32()
                            r.ReadBytes(8)
                            Dim length = r.ReadByte()
                            r.ReadBytes(length + (8 - (length + 1) Mod 8) Mod 8)
                        Next
                        If r.ReadInt32() <> 4 Then Throw New InvalidDataException()
                        r.ReadBytes(4 * r.ReadInt32())
                    Case 6
                        r.ReadBytes(80 * r.ReadInt32())
                    Case 7
                        Dim subtype = r.ReadInt32()
                        Dim size = r.ReadInt32()
                        Dim data = r.ReadBytes(size * r.ReadInt32())
                        If subtype = 13 Then
                            For Each pair In Utf8.GetString(data).Split(CChar(vbTab))
                                Dim equals = pair.IndexOf("="c)
                                If equals > 0 Then longNames(pair.Substring(0, equals)) = pair.Substring(equals + 1).TrimEnd(vbNullChar, " "c)
                            Next
                        End If
                    Case 999
                        r.ReadInt32()
                        Exit Do
                    Case Else
                        Throw New InvalidDataException()
                End Select
            Loop
            If offset <> slots Then Throw New InvalidDataException()
            For Each variable In file.Variables
                If longNames.ContainsKey(variable.ShortName) Then variable.Name = longNames(variable.ShortName)
            Next
            If file.Cases < 0 Then file.Cases = CInt((stream.Length - stream.Position) \ (slots * 8))
            file.Record = New Byte(slots * 8 - 1) {}
        Catch
            stream.Close()
            Return SPSS_INVALID_FILE
        End Try
        handle = NextHandle : NextHandle += 1
        Files(handle) = file
        Return SPSS_OK
    End Function

    Public Function spssGetNumberofVariables(ByVal handle As Integer, ByRef numVars As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, False, file)
        If ret <> SPSS_OK Then Return ret
        numVars = file.Variables.Count
        Return SPSS_OK
    End Function

    Public Function spssGetNumberofCases(ByVal handle As Integer, ByRef numCases As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, False, file)
        If ret <> SPSS_OK Then Return ret
        numCases = file.Cases
        Return SPSS_OK
    End Function

    ''' <summary>The name and type (0 numeric, else the string width) of the variable at a 0-based position.</summary>
    Public Function spssGetVarInfo(ByVal handle As Integer, ByVal iVar As Integer, ByRef varName As String, ByRef varType As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, False, file)
        If ret <> SPSS_OK Then Return ret
        If iVar < 0 OrElse iVar >= file.Variables.Count Then Return SPSS_VAR_NOTFOUND
        varName = file.Variables(iVar).Name
        varType = file.Variables(iVar).Type
        Return SPSS_OK
    End Function

    ''' <summary>
    ''' The handle of a variable, found by name ignoring case; in a file being written, only once its
    ''' dictionary is committed.
    ''' </summary>
    Public Function spssGetVarHandle(ByVal handle As Integer, ByVal varName As String, ByRef varHandle As Double) As Integer
        If Not Files.ContainsKey(handle) Then Return SPSS_INVALID_HANDLE
        Dim file = Files(handle)
        If file.Writing AndAlso Not file.Committed Then Return SPSS_DICT_NOTCOMMIT
        Dim variable = Find(file, Clean(varName))
        If variable Is Nothing Then Return SPSS_VAR_NOTFOUND
        varHandle = file.Variables.IndexOf(variable) + 1
        Return SPSS_OK
    End Function

    Public Function spssReadCaseRecord(ByVal handle As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, False, file)
        If ret <> SPSS_OK Then Return ret
        ' Reading past the last case gives SPSS_FILE_RERROR here, whereas the real library reports
        ' the end of the file with its own end-of-file code.
        If file.CasesRead >= file.Cases OrElse file.Stream.Read(file.Record, 0, file.Record.Length) <> file.Record.Length Then Return SPSS_FILE_RERROR
        file.CasesRead += 1
        Return SPSS_OK
    End Function

    Public Function spssGetValueNumeric(ByVal handle As Integer, ByVal varHandle As Double, ByRef value As Double) As Integer
        Dim file As SavFile = Nothing
        Dim variable As SavVariable = Nothing
        Dim ret = CaseVariable(handle, False, varHandle, file, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type <> 0 Then Return SPSS_NUME_EXP
        value = BitConverter.ToDouble(file.Record, variable.Offset * 8)
        Return SPSS_OK
    End Function

    ''' <summary>The value, blank-padded to the variable's width, in at most lenBuff - 1 characters.</summary>
    Public Function spssGetValueChar(ByVal handle As Integer, ByVal varHandle As Double, ByRef value As String, ByVal lenBuff As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim variable As SavVariable = Nothing
        Dim ret = CaseVariable(handle, False, varHandle, file, variable)
        If ret <> SPSS_OK Then Return ret
        If variable.Type = 0 Then Return SPSS_STR_EXP
        ' A string wider than 8 bytes is 255 bytes of each 256 in a very long string's segments;
        ' up to 255 bytes it is simply the first Type bytes of its slots.
        value = Utf8.GetString(file.Record, variable.Offset * 8, variable.Type)
        If value.Length > lenBuff - 1 Then value = value.Substring(0, Math.Max(0, lenBuff - 1))
        Return SPSS_OK
    End Function

    Public Function spssCloseRead(ByVal handle As Integer) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Open(handle, False, file)
        If ret <> SPSS_OK Then Return ret
        Files.Remove(handle)
        file.Stream.Close()
        Return SPSS_OK
    End Function

#End Region

#Region " Helpers "

    ''' <summary>The file behind a handle, open in the mode asked for.</summary>
    Private Function Open(handle As Integer, writing As Boolean, ByRef file As SavFile) As Integer
        If Not Files.TryGetValue(handle, file) Then Return SPSS_INVALID_HANDLE
        If file.Writing <> writing Then Return If(writing, SPSS_OPEN_RDMODE, SPSS_OPEN_WRMODE)
        Return SPSS_OK
    End Function

    ''' <summary>A file being written whose dictionary is still open.</summary>
    Private Function Writable(handle As Integer, ByRef file As SavFile) As Integer
        Dim ret = Open(handle, True, file)
        If ret = SPSS_OK AndAlso file.Committed Then ret = SPSS_DICT_COMMIT
        Return ret
    End Function

    Private Function DictionaryVariable(handle As Integer, varName As String, ByRef variable As SavVariable) As Integer
        Dim file As SavFile = Nothing
        Dim ret = Writable(handle, file)
        If ret <> SPSS_OK Then Return ret
        variable = Find(file, Clean(varName))
        Return If(variable Is Nothing, SPSS_VAR_NOTFOUND, SPSS_OK)
    End Function

    Private Function CaseVariable(handle As Integer, writing As Boolean, varHandle As Double, ByRef file As SavFile, ByRef variable As SavVariable) As Integer
        Dim ret = Open(handle, writing, file)
        If ret <> SPSS_OK Then Return ret
        If writing AndAlso Not file.Committed Then Return SPSS_DICT_NOTCOMMIT
        Dim index = CInt(varHandle) - 1
        If index < 0 OrElse index >= file.Variables.Count Then Return SPSS_INVALID_HANDLE
        variable = file.Variables(index)
        Return SPSS_OK
    End Function

    Private Function Find(file As SavFile, varName As String) As SavVariable
        Return file.Variables.FirstOrDefault(Function(v) String.Equals(v.Name, varName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Up to 64 bytes: a letter or @ first, then letters, digits and . _ $ # @, not ending in a
    ''' period, and no reserved word.
    ''' </summary>
    Private Function IsValidName(name As String) As Boolean
        If name = "" OrElse Utf8.GetByteCount(name) > 64 OrElse name.EndsWith(".") Then Return False
        If Not (Char.IsLetter(name(0)) OrElse name(0) = "@"c) Then Return False
        If Not name.All(Function(c) Char.IsLetterOrDigit(c) OrElse "._$#@".Contains(c)) Then Return False
        Return Not Reserved.Contains(name.ToUpperInvariant())
    End Function

    ''' <summary>A string variable takes format A (type 1) only, a numeric one any other.</summary>
    Private Function IsValidFormat(variable As SavVariable, type As Integer, decimals As Integer, width As Integer) As Boolean
        If type < 1 OrElse type > 255 OrElse (type = 1) <> (variable.Type > 0) Then Return False
        If width < 1 OrElse width > 255 OrElse decimals < 0 Then Return False
        Return type = 1 OrElse decimals < width
    End Function

    ''' <summary>The text before the first null, as the library's C strings end there.</summary>
    Private Function Clean(value As String) As String
        If value Is Nothing Then Return ""
        Dim nullAt = value.IndexOf(vbNullChar)
        Return If(nullAt >= 0, value.Substring(0, nullAt), value)
    End Function

    Private Function Truncate(value As String, maxBytes As Integer) As String
        While Utf8.GetByteCount(value) > maxBytes
            value = value.Substring(0, value.Length - 1)
        End While
        Return value
    End Function

    ''' <summary>The UTF-8 bytes, cut or blank-padded to a length.</summary>
    Private Function Padded(value As String, length As Integer) As Byte()
        Dim bytes = Enumerable.Repeat(CByte(32), length).ToArray()
        Dim raw = Utf8.GetBytes(value)
        Array.Copy(raw, bytes, Math.Min(length, raw.Length))
        Return bytes
    End Function

    Private Sub WriteInfo(w As BinaryWriter, subtype As Integer, size As Integer, data As Byte())
        w.Write(7) : w.Write(subtype) : w.Write(size) : w.Write(data.Length \ size)
        w.Write(data)
    End Sub

    Private Sub ClearRecord(file As SavFile)
        For Each variable In file.Variables
            If variable.Type = 0 Then
                BitConverter.GetBytes(SysMis).CopyTo(file.Record, variable.Offset * 8)
            Else
                Padded("", variable.Slots * 8).CopyTo(file.Record, variable.Offset * 8)
            End If
        Next
    End Sub

#End Region

End Module
