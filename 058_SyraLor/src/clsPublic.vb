' Gathers shared string constants and enums for XML node names, menu item names, Windows account
' and policy names, and UI theming.
Option Strict On
Option Explicit On
Public Class clsPublic


    Public Enum HelpTopics
        AddFTPSite
        EditFTPSite
        FTPEnablingConnection
        FTPServiceControl
        FTPConnectionTest
        ControlPanel
    End Enum

    Public Const CONFIG_NODE_NAME As String = "Config"
    Public Const DEFAULT_FILE_FILTER As String = "*.*"
    Public Const DESCRIPTION_NODE_NAME As String = "Description"
    Public Const LOCAL_SYSTEM_USERNAME As String = "LocalSystem"
    Public Const SITE_ID_NODE_NAME As String = "SiteID"
    Public Const FTP_PREFIX As String = "ftp://"
    Public Const MENU_ITEM_EDIT As String = "mniEdit"
    Public Const MENU_ITEM_DELETE As String = "mniDelete"
    Public Const MENU_ITEM_ACTIVATE As String = "mniActivate"
    Public Const MENU_ITEM_TESTCONN As String = "mniTestConnectivity"
    ''' <summary>
    ''' The XML entity for a literal ampersand.
    ''' </summary>
    Public Const XML_AMPERSAND_ESCAPE As String = "&amp;"
    ''' <summary>
    ''' The Windows user right name for logging on as a service.
    ''' </summary>
    Public Const LOG_ON_AS_A_SERVICE_POLICY_NAME As String = "SeServiceLogonRight"
    Public Const BUILT_IN_DOMAIN_NAME As String = "BUILTIN"
    Public Const APP_EVENT_LOG_NAME As String = "Application"
    Public Const RESOURCE_FILE_NAME As String = "resUIMessages"
    ''' <summary>
    ''' Read by the modTheme routines, where Default matches no case and so keeps Orange buttons in
    ''' Office2007 style.
    ''' </summary>
    Public Enum ButtonTheme
        [Default]
        Blue
        Orange
        Gray
    End Enum
End Class
