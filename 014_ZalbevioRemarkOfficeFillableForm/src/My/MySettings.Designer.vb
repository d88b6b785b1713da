Option Strict On
Option Explicit On

Namespace My

    'The generator's remembered choices: the template folder and its two check boxes.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean
        Private Shared addedHandlerLockObject As New Object

        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property templatesDirectory() As String
            Get
                Return CType(Me("templatesDirectory"), String)
            End Get
            Set
                Me("templatesDirectory") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property editTemplatesOnFailure() As Boolean
            Get
                Return CType(Me("editTemplatesOnFailure"), Boolean)
            End Get
            Set
                Me("editTemplatesOnFailure") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property openPdfsOnSuccess() As Boolean
            Get
                Return CType(Me("openPdfsOnSuccess"), Boolean)
            End Get
            Set
                Me("openPdfsOnSuccess") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Zalbevio.Remark.Office.Fillable.Form.Generator.My.MySettings
            Get
                Return Global.Zalbevio.Remark.Office.Fillable.Form.Generator.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
