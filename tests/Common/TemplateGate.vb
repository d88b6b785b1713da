Imports System.Reflection

''' <summary>The state a passed Template.Authenticate leaves, set from a test.</summary>
Public Module TemplateGate

    Public Function Authenticated(t As Zalbevio.Remark.Template) As Zalbevio.Remark.Template
        GetType(Zalbevio.Remark.Template).GetField("_Authenticated", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(t, True)
        Return t
    End Function

    Public Function AuthenticatedTemplate() As Zalbevio.Remark.Template
        Return Authenticated(New Zalbevio.Remark.Template())
    End Function

End Module
