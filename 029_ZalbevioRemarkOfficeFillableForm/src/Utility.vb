<ComClass(Utility.ClassId, Utility.InterfaceId, Utility.EventsId)> _
Public Class Utility

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "73baa914-94fc-4cba-9e96-cc100d798cba"
    Public Const InterfaceId As String = "37a23c1f-13b8-49b8-bcbf-efcd0887ba16"
    Public Const EventsId As String = "d9b6ab93-7127-452e-b0fb-5235714a0bcb"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' ByRef lets the flag set by the inner Generate reach the COM caller.
    ''' </summary>
    Public Function Generate(ByVal templateFile As String, ByVal templatePdf As String, ByVal fillablePdf As String, ByRef suppliedTemplatePDFUsed As Boolean) As String
        ' Global. makes the name resolve from the outermost namespace, so this calls the other
        ' Utility class rather than itself.
        Return Global.Zalbevio.Remark.Office.Fillable.Form.Utility.Generate(templateFile, templatePdf, fillablePdf, suppliedTemplatePDFUsed)
    End Function

End Class
