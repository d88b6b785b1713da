''' <summary>
''' Strongly typed access to the AltaLia.Resources strings; edits here are overwritten whenever
''' the resource designer rebuilds this module.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleName(), _
 Global.System.Diagnostics.DebuggerNonUserCode(), _
 Global.System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")> _
Friend Module UiMessages

    ''' <summary>
    ''' Created on the first read of ResourceManager and reused afterwards.
    ''' </summary>
    Private resourceMan As Global.System.Resources.ResourceManager
    ''' <summary>
    ''' While this is Nothing, lookups use the current UI culture.
    ''' </summary>
    Private resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' The base name must match the embedded resource name in this assembly, otherwise
                ' lookups fail at run time.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("AltaLia.Resources", GetType(UiMessages).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    ''' <summary>
    ''' Setting this overrides the culture for every lookup made through this module, and Nothing
    ''' restores the current UI culture.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

End Module
