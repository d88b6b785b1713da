Option Strict On
Option Infer On

Imports System.Windows.Forms
Imports System.IO


''' <summary>
''' Class gives access to common dialogs used by applications.
''' </summary>
''' <remarks>
''' This class encapsulates common dailogs used by the application such as file get, file put, directory get etc.
''' </remarks>
Public Class clsGVCCommonDialog
    ''' <summary>
    ''' Each Show method creates a new dialog and stores it here, so settings from an earlier
    ''' call never carry into the next one.
    ''' </summary>
    Private oOpenDialog As OpenFileDialog
    Private oSaveDialog As SaveFileDialog
    Private oFolderBrowser As FolderBrowserDialog
    Private sFileFilter As String = String.Empty
    Private sDialogTitle As String = String.Empty
    Private sDirectory As String = String.Empty
    Private sFileName As String = String.Empty
    Private bShowHelp As Boolean
    Private iHelpID As Integer
    Private sHelpFile As String
    ''' <summary>
    ''' Defaults to prompting, which matches the value Reset gives a new save dialog.
    ''' </summary>
    Private bOverwritePrompt As Boolean = True

    Private Const SAVE_FILE_TITLE As String = "Save As"
    Private Const OPEN_FILE_TITLE As String = "Open"
    Private Const SELECT_DIRECTORY_TITLE As String = "Select Directory"
    Private Const FILE_FILTER_ALL As String = "All files (*.*)|*.*"

#Region "properties"

    ''' <summary>
    ''' Property gives access to the Help file
    ''' </summary>
    ''' <value>string containing the help file name</value>
    ''' <remarks></remarks>
    Public WriteOnly Property HelpFile() As String
        Set(ByVal Value As String)
            sHelpFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Property gives access to the Help Identifier
    ''' </summary>
    ''' <value>Integer containing the Help Identifier</value>
    ''' <remarks></remarks>
    Public WriteOnly Property HelpID() As Integer
        Set(ByVal Value As Integer)
            iHelpID = Value
        End Set
    End Property

    ''' <summary>
    ''' Property gives access to the control for whether to show Help passed
    ''' </summary>
    ''' <value>boolean containing the value passed</value>
    ''' <remarks></remarks>
    Public WriteOnly Property ShowHelp() As Boolean
        Set(ByVal value As Boolean)
            bShowHelp = value
        End Set
    End Property

    ''' <summary>
    ''' property contains the directory
    ''' </summary>
    ''' <value>Gives access to the directory</value>
    ''' <returns>returns the directory. If an empty directory is set, my documents is used </returns>
    ''' <remarks></remarks>
    Public Property Directory() As String
        Get
            Return sDirectory
        End Get
        Set(ByVal Value As String)
            ' A null or empty value falls back to the user's documents folder, so after any
            ' set this property is never empty. Until the first set it stays empty, and the
            ' Show methods then leave the dialog's starting folder as it is.
            If (Not String.IsNullOrEmpty(Value)) Then
                sDirectory = Value
            Else
                sDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If
        End Set
    End Property

    ''' <summary>
    ''' property contains the file name
    ''' </summary>
    ''' <value>Gives access to the filename</value>
    ''' <returns>returns the file name </returns>
    ''' <remarks></remarks>
    Public Property FileName() As String
        Private Get
            Return sFileName
        End Get
        Set(ByVal Value As String)
            sFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Property gives access to the text displayed in UI's title bar
    ''' </summary>
    ''' <value>string containing the tile</value>
    ''' <remarks></remarks>
    Public Property DialogTitle() As String
        Private Get
            Return sDialogTitle
        End Get
        Set(ByVal Value As String)
            sDialogTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Property gives access to the file's filer
    ''' </summary>
    ''' <value>string containing the filter</value>
    ''' <remarks></remarks>
    Public Property FileFilter() As String
        Get
            Return sFileFilter
        End Get
        Set(ByVal Value As String)
            sFileFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Property gives access to the information whether to prompt when saving the file
    ''' </summary>
    ''' <value>boolean</value>
    ''' <remarks></remarks>
    Public Property OverwritePrompt() As Boolean
        Get
            Return bOverwritePrompt
        End Get
        Set(ByVal Value As Boolean)
            bOverwritePrompt = Value
        End Set
    End Property
#End Region

#Region " Private Methods"

    '------------------------------------------------------------------------------
    ' called when a helprequest event occurs for open file dialog box
    '------------------------------------------------------------------------------
    Private Sub HelpRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Help shows only when a positive topic ID and an existing help file have both been
        ' set; otherwise the request does nothing. The ID is passed as text, so 42 becomes the
        ' topic "42".
        If iHelpID > 0 AndAlso File.Exists(sHelpFile) Then
            Help.ShowHelp(Nothing, sHelpFile, HelpNavigator.TopicId, CStr(iHelpID))
        End If
    End Sub

    ''' <summary>
    ''' Applies shared defaults to whichever dialogs exist. Callers must run this before their
    ''' own settings, because it sets CheckFileExists, CheckPathExists and OverwritePrompt,
    ''' which they then override.
    ''' </summary>
    Private Sub Reset()
        If oOpenDialog IsNot Nothing Then
            oOpenDialog.RestoreDirectory = True
            oOpenDialog.AddExtension = True
            oOpenDialog.CheckFileExists = False
            oOpenDialog.CheckPathExists = False
            oOpenDialog.ValidateNames = True
        End If

        If oSaveDialog IsNot Nothing Then
            oSaveDialog.RestoreDirectory = True
            oSaveDialog.AddExtension = True
            oSaveDialog.CheckFileExists = False
            oSaveDialog.CheckPathExists = False
            oSaveDialog.ValidateNames = True
            oSaveDialog.OverwritePrompt = True
        End If
    End Sub

#End Region

#Region " Public Methods"

    ''' <summary>
    ''' Displays Show Directory dialog box
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShowDirectoryBrowser() As String
        Dim result As DialogResult
        Dim sDirName As String = Nothing

        oFolderBrowser = New FolderBrowserDialog()

        ' A missing or empty directory leaves the browser at its default start location.
        If IO.Directory.Exists(sDirectory) Then
            oFolderBrowser.SelectedPath = sDirectory
        End If


        If String.IsNullOrEmpty(sDialogTitle) Then
            oFolderBrowser.Description = SELECT_DIRECTORY_TITLE
        Else
            oFolderBrowser.Description = sDialogTitle
        End If

        result = oFolderBrowser.ShowDialog()

        ' Any other result, such as Cancel, returns Nothing.
        If result = DialogResult.OK OrElse result = DialogResult.Yes Then
            sDirName = oFolderBrowser.SelectedPath
        End If
        Return sDirName
    End Function

    ''' <summary>
    ''' Displays Add dialog box
    ''' </summary>
    ''' <returns>List of fully qualified file name </returns>
    ''' <remarks></remarks>
    Public Function ShowAdd() As String()
        Dim sFileNames() As String
        oOpenDialog = New OpenFileDialog

        Reset()

        oOpenDialog.ShowHelp = bShowHelp
        ' Every chosen file must already exist, overriding the default set by Reset.
        oOpenDialog.CheckFileExists = True
        oOpenDialog.CheckPathExists = True
        ' Cleared so that no preset file name appears when adding files.
        oOpenDialog.FileName = String.Empty
        oOpenDialog.Multiselect = True

        If IO.Directory.Exists(sDirectory) Then
            oOpenDialog.InitialDirectory = sDirectory
        End If

        If String.IsNullOrEmpty(sDialogTitle) Then
            oOpenDialog.Title = "Select Files"
        Else
            oOpenDialog.Title = sDialogTitle
        End If

        oOpenDialog.Filter = ReturnFileFilter()

        ' A cancelled dialog returns Nothing, not an empty array.
        If oOpenDialog.ShowDialog = DialogResult.OK Then
            sFileNames = oOpenDialog.FileNames
        Else
            sFileNames = Nothing
        End If
        Return (sFileNames)
    End Function

    ''' <summary>
    ''' Displays Save dialog box
    ''' </summary>
    ''' <returns>Fully qualified file name </returns>
    ''' <remarks></remarks>
    Public Function ShowSave() As String
        Dim sFileName As String = Nothing
        oSaveDialog = New SaveFileDialog

        Reset()

        oSaveDialog.ShowHelp = bShowHelp
        oSaveDialog.CheckPathExists = True
        ' Me. selects the field, because the local variable of the same name hides it inside
        ' this method.
        oSaveDialog.FileName = Me.sFileName
        ' Set after Reset, so the caller's choice replaces the default of True.
        oSaveDialog.OverwritePrompt = bOverwritePrompt
        If IO.Directory.Exists(sDirectory) Then
            oSaveDialog.InitialDirectory = sDirectory
        End If

        If String.IsNullOrEmpty(sDialogTitle) Then
            oSaveDialog.Title = SAVE_FILE_TITLE
        Else
            oSaveDialog.Title = sDialogTitle
        End If

        oSaveDialog.Filter = ReturnFileFilter()

        ' Any result other than OK returns Nothing.
        If oSaveDialog.ShowDialog = DialogResult.OK Then
            sFileName = oSaveDialog.FileName
        End If
        Return (sFileName)
    End Function

    ''' <summary>
    ''' Displays Open dialog box
    ''' </summary>
    ''' <returns>Fully qualified file name </returns>
    ''' <remarks></remarks>
    Public Function ShowOpen() As String
        Dim sFileName As String
        oOpenDialog = New OpenFileDialog

        Reset()

        ' The handler runs only when ShowHelp is True and the user asks for help.
        AddHandler oOpenDialog.HelpRequest, AddressOf HelpRequest
        oOpenDialog.ShowHelp = bShowHelp
        oOpenDialog.CheckFileExists = True
        oOpenDialog.CheckPathExists = True
        ' Me. selects the field, because the local variable of the same name hides it inside
        ' this method.
        oOpenDialog.FileName = Me.sFileName
        oOpenDialog.Multiselect = False
        If IO.Directory.Exists(sDirectory) Then
            oOpenDialog.InitialDirectory = sDirectory
        End If

        If String.IsNullOrEmpty(sDialogTitle) Then
            oOpenDialog.Title = OPEN_FILE_TITLE
        Else
            oOpenDialog.Title = sDialogTitle
        End If

        oOpenDialog.Filter = ReturnFileFilter()

        If oOpenDialog.ShowDialog = DialogResult.OK Then
            sFileName = oOpenDialog.FileName
        Else
            sFileName = Nothing
        End If
        Return (sFileName)
    End Function

    ''' <summary>
    ''' Falls back to showing all files when no filter has been set. A custom filter must use
    ''' the dialog's paired form of description|pattern.
    ''' </summary>
    Private Function ReturnFileFilter() As String
        Dim sFilter As String
        If String.IsNullOrEmpty(sFileFilter) Then
            sFilter = FILE_FILTER_ALL
        Else
            sFilter = sFileFilter
        End If

        Return sFilter
    End Function


#End Region

End Class
