' COM-visible validator. Initialize checks the template and the profile file and requires an
' authenticated template. It then builds TemplateReferences, sets the shared TemplateReadType, and
' loads the profile against those references. Validate runs every satisfied rule's actions over
' list copies of the parallel data and flags arrays and writes them back only if some action
' reported a result. Validate returns False until Initialize has succeeded. Exceptions are written
' to the event log and rethrown.
Imports Zalbevio.Remark.Template
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Zalbevio.Remark.TemplateInterop

<ComClass(Validator.ClassId, Validator.InterfaceId, Validator.EventsId)> _
Public Class Validator
	''' <summary>
	''' Fixed COM identities for the class, interface and events; changing them breaks clients
	''' registered against them.
	''' </summary>
	Public Const ClassId As String = "b5f00f3e-de04-4bc6-b85a-78f27b5d0a73"
	Public Const InterfaceId As String = "e2ae59be-f167-4196-ad21-aff4e3543330"
	Public Const EventsId As String = "4132bbf5-b8a3-4006-81e5-7000126d3565"

	Private _Profile As Persistence.Profile
	Private _TemplateReferences As TemplateReferences

	Public Sub New()
		MyBase.New()
	End Sub

	Public Enum ProfileCompatibility
		Match
		Compatible
		Incompatible
	End Enum

	''' <summary>
	''' The ByRef compatibility value is passed through to profile loading, which can report how
	''' well the profile fits the template.
	''' </summary>
	Public Sub Initialize(ByVal officeTemplate As OfficeTemplate, ByVal profile As String, Optional ByRef compatibility As ProfileCompatibility = ProfileCompatibility.Match)
		Try
			If officeTemplate Is Nothing Then
				Throw New ArgumentNullException("officeTemplate")
			End If
			Me.Initialize(officeTemplate.Base, profile, compatibility)

		Catch ex As Exception
			WriteEventLogEntry(ex)
			Throw
		End Try
	End Sub

	<ComVisible(False)> _
	Private Sub Initialize(ByVal template As Template, ByVal profile As String, Optional ByRef compatibility As ProfileCompatibility = ProfileCompatibility.Match)
		Try
			' Check preconditions: valid template and profile file.
			If template Is Nothing Then
				Throw New ArgumentException("template")
			End If

			If String.IsNullOrEmpty(profile) OrElse (Not File.Exists(profile)) Then
				Throw New ArgumentException("profile")
			End If

			' Ensure the template is authenticated before using it as the basis for loading a profile.
			If Not template.Authenticated Then
				Throw New Exception(My.Resources.TemplateAuthenticationFailed)
			End If

			' Retrieve an up-to-date list of known template objects.
			Me.TemplateReferences = New TemplateReferences(template)
			TemplateReadType = template.Type

			' Load the specified profile configuration.
			LoadedProfile = Persistence.LoadProfile(profile, Me.TemplateReferences, compatibility)

		Catch ex As Exception
			WriteEventLogEntry(ex)
			Throw
		End Try
	End Sub

	Public ReadOnly Property IsInitialized() As Boolean
		Get
			Return (LoadedProfile IsNot Nothing) AndAlso (Me.TemplateReferences IsNot Nothing)
		End Get
	End Property

	Public Function Validate(ByRef data As String(), ByRef flags As String()) As Boolean
		Try
			' Check preconditions: initialized.
			If (LoadedProfile Is Nothing) OrElse (Not LoadedProfile.Rules.Any()) Then
				Return False
			End If

			Dim lstData As Generic.List(Of String) = data.ToList()
			Dim lstFlags As Generic.List(Of String) = flags.ToList()

			' Both empty returns False here; one empty and one not fails the count check below.
			If (Not lstData.Any()) AndAlso (Not lstFlags.Any()) Then
				Return False
			End If

			Dim count As Integer = lstData.Count
			' Data and flags are parallel by index, e.g. 3 data entries with 2 flags returns
			' False.
			If count <> lstFlags.Count Then
				Return False
			End If

			' Change states.
			Dim returnTrue As Boolean
			' Rules run in profile order on the same lists, so later rules see the changes made by
			' earlier ones.
			For Each rule As Persistence.Rule In LoadedProfile.Rules
				If rule.IsSatisfied(lstData, lstFlags, Me.TemplateReferences) Then
					' ApplyActions sits before OrElse so it still runs once returnTrue is True;
					' swapping the operands would skip the actions of later rules.
					returnTrue = rule.ApplyActions(lstData, lstFlags, Me.TemplateReferences).Any() OrElse returnTrue
				End If
			Next

			If Not returnTrue Then
				Return False
			End If

			' The ByRef arrays are replaced only when some action reported a result; otherwise the
			' caller keeps its originals.
			data = lstData.ToArray()
			flags = lstFlags.ToArray()

			Return True

		Catch ex As Exception
			WriteEventLogEntry(ex)
			Throw
		End Try
	End Function

	Friend Property TemplateReferences() As TemplateReferences
		Get
			Return _TemplateReferences
		End Get
		Set(ByVal value As TemplateReferences)
			_TemplateReferences = value
		End Set
	End Property

	Private Property LoadedProfile() As Persistence.Profile
		Get
			Return _Profile
		End Get
		Set(ByVal value As Persistence.Profile)
			_Profile = value
		End Set
	End Property

	''' <summary>
	''' A Regex built from a wildcard pattern in which * matches any run of characters and ? matches
	''' one character.
	''' </summary>
	Friend Class Wildcard
		Inherits Regex

		Public Sub New(ByVal pattern As String)
			MyBase.New(ToRegex(pattern))
		End Sub

		Public Sub New(ByVal pattern As String, ByVal options As RegexOptions)
			MyBase.New(ToRegex(pattern), options)
		End Sub

		Public Shared Function ToRegex(ByVal pattern As String) As String
			' Escape protects all other characters first, e.g. "A*?.txt" becomes "^A.*.\.txt$",
			' anchored so the whole input must match.
			Return "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".") & "$"
		End Function

	End Class

End Class
