' Stand-in for the suite's dialog helper library Zalbevio.Windows.Dialog, which is not in the
' repository: only the members the licence client (011) calls.
Imports System.Runtime.CompilerServices

Namespace Zalbevio.Windows.Dialog

    Public Module Links

        ''' <summary>
        ''' Shows text on the link label with linkText, where text holds it, as the clickable part
        ''' (the whole text otherwise). The label's own LinkClicked handler does the action.
        ''' Example: ("Need help? Contact support.", "Contact support") links the last two words.
        ''' </summary>
        <Extension()>
        Public Sub SetLinkLabel(ByVal label As LinkLabel, ByVal text As String, ByVal linkText As String)
            label.Text = If(text, String.Empty)
            Dim start As Integer = If(String.IsNullOrEmpty(linkText), -1, label.Text.IndexOf(linkText, StringComparison.CurrentCulture))
            label.LinkArea = If(start < 0, New LinkArea(0, label.Text.Length), New LinkArea(start, linkText.Length))
        End Sub

    End Module

    Public NotInheritable Class StringManager

        Private Sub New()
        End Sub

        Private Shared _IsRegistered As Boolean

        ''' <summary>
        ''' Registers the library's dialog strings once per process. The stand-in's message boxes
        ''' are the framework's own, which carry their button texts, so there is nothing to load.
        ''' </summary>
        Public Shared Sub Register()
            _IsRegistered = True
        End Sub

    End Class

End Namespace
