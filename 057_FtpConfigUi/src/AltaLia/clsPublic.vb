' Holds string constants and two enums shared across the configuration UI. The strings cover XML
' node names for site settings, context-menu item names, service account and policy names, the
' event log name and a resource name. The enums give button themes and help topics.
Imports FtpConfigUi
Imports System.ServiceProcess
Imports System.Security
Imports Microsoft.VisualBasic.ControlChars
Imports DevComponents.DotNetBar

Namespace Global.AltaLia

	Public NotInheritable Class clsPublic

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
		''' Escaped form of "&amp;", for text written into or compared against XML.
		''' </summary>
		Public Const XML_AMPERSAND_ESCAPE As String = "&amp;"
		Public Const LOG_ON_AS_A_SERVICE_POLICY_NAME As String = "SeServiceLogonRight"
		Public Const BUILT_IN_DOMAIN_NAME As String = "BUILTIN"
		Public Const APP_EVENT_LOG_NAME As String = "Application"
		Public Const RESOURCE_FILE_NAME As String = "resUIMessages"

		''' <summary>
		''' ThemeApplier reads these values. Default and Orange both give orange Office2007 buttons.
		''' Blue changes only the colour table. Gray keeps orange but switches to the Office2000
		''' style with ThemeAware on.
		''' </summary>
		Public Enum ButtonTheme As Integer
			[Default] = 0
			Blue = 1
			Orange = 2
			Gray = 3
		End Enum

		''' <summary>
		''' The values are implicit, running from 0 to 5 in declaration order, so reordering or
		''' inserting a member renumbers every later topic.
		''' </summary>
		Public Enum HelpTopics As Integer
			AddFTPSite
			EditFTPSite
			FTPEnablingConnection
			FTPServiceControl
			FTPConnectionTest
			ControlPanel
		End Enum

	End Class
End Namespace
