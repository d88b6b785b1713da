Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("60000")>  _
        Public Property Timeout() As Integer
            Get
                Return CType(Me("Timeout"),Integer)
            End Get
            Set
                Me("Timeout") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsLocalServer() As Boolean
            Get
                Return CType(Me("IsLocalServer"),Boolean)
            End Get
            Set
                Me("IsLocalServer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PFJTQUtleVZhbHVlPjxNb2R1bHVzPnhjVnBESkwya2pjeWNZRXBGSllmeDJGSjNFa3Fk"& _ 
            "SEVDekxSajRzcW1tdStBNUlkeUFWWGFDbk43R2xjemZhb09JWkFXYTBUbndFVDB4SHo3UklrNUVK"& _ 
            "cldDdzIrcDBsYlpVZHllWlZYcjVMbVhmWHBEWURzdWNCSUJ6SGwrYlRBQnpNbXE5ZHB6WHk4bHVt"& _ 
            "blNVR0lCUHFTa2N2UTdHcHhzZVVqUnpxV0JhU3JCQjlrU0JrSDhIOHJjbHRkUjNYSVBVYXB6U1Nu"& _ 
            "WXJMRmxEVXM4cW9neEtjd1FudFYxZWJTdk1aWDhySU9Bd3BUY2dhQzIra29uRkpBajQ0V2tPcHJh"& _ 
            "ejNHYU55NyswTUdncnhoUHRCR0RDUmxCbmhsSWtvdGJXc3FiOUZGZ2ZGZGMwcmRRaGxRUmNaRWVW"& _ 
            "UUhSTisyTDdraWFIeHhXUlJrTVNrSWhoNWlFUT09PC9Nb2R1bHVzPjxFeHBvbmVudD5BUUFCPC9F"& _ 
            "eHBvbmVudD48L1JTQUtleVZhbHVlPg==")>  _
        Public Property ApiPublicKey() As String
            Get
                Return CType(Me("ApiPublicKey"),String)
            End Get
            Set
                Me("ApiPublicKey") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://activations.example")>  _
        Public Property ActivationsURL() As String
            Get
                Return CType(Me("ActivationsURL"),String)
            End Get
            Set
                Me("ActivationsURL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Containers() As Integer
            Get
                Return CType(Me("Containers"),Integer)
            End Get
            Set
                Me("Containers") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Zalbevio.Remark.Cloud.Licensing.My.MySettings
            Get
                Return Global.Zalbevio.Remark.Cloud.Licensing.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
