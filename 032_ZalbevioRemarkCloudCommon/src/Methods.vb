Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

''' <summary>
''' Helpers shared by the cloud parts: lenient Boolean reading of stored settings and attributes,
''' and link labels that open their target.
''' </summary>
Public Module Methods

    ''' <summary>
    ''' Reads a stored flag: Booleans, numbers (nonzero is True) and the texts True/False, T/F,
    ''' Yes/No, Y/N, On/Off and numeric text. Anything else, Nothing included, is False.
    ''' </summary>
    Public Function CBoolean(ByVal value As Object) As Boolean
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        Dim text As String = value.ToString().Trim().ToUpperInvariant()
        Select Case text
            Case "TRUE", "T", "YES", "Y", "ON" : Return True
            Case "FALSE", "F", "NO", "N", "OFF", "" : Return False
        End Select
        Dim number As Double
        If Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return number <> 0
        Return False
    End Function

    ''' <summary>
    ''' Shows text on the link label with all of it as one link to target (a web address, a mail
    ''' address or a file); clicking it opens the target.
    ''' </summary>
    <Extension()>
    Public Sub SetLinkLabel(ByVal link As LinkLabel, ByVal text As String, ByVal target As String)
        If link Is Nothing Then Throw New ArgumentNullException(NameOf(link))
        link.Text = text
        link.Links.Clear()
        link.Links.Add(0, If(text, String.Empty).Length, target)
        RemoveHandler link.LinkClicked, AddressOf Link_Clicked
        AddHandler link.LinkClicked, AddressOf Link_Clicked
    End Sub

    Private Sub Link_Clicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Dim target As String = TryCast(e.Link.LinkData, String)
        If Not String.IsNullOrWhiteSpace(target) Then Process.Start(target)
    End Sub

End Module
