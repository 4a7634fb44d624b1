' Works out which launchpad the current user sees, loads it and its widgets through the session's
' EF context, and reports whether it matches the launchpad assigned to the user. The launchpad id
' comes from the user's saved preference or, if none is saved, from the session's licences. Entity
' rows become DTOs through assembler projections. The assemblers and the report and preference
' helpers are created on first use and then reused for the lifetime of this object. GetLaunchpad
' chains the preference lookup, the load by id and the check against the assigned launchpad.
Imports RnD.BusinessLayer.EF.ModelAssemblers.Launchpad
Imports RnD.BusinessLayer.EF.Report
Imports RnD.BusinessLayer.EF.UserManagement
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Task

Namespace Launchpad
Partial Public Class Launchpad
    Inherits Base.BusinessObject
    Implements ILaunchpad

    ''' <summary>
    ''' The ids of the global launchpads a user without a saved launchpad gets, by licence: both
    ''' quality and specification management, quality management, specification management, and
    ''' the quality task alone.
    ''' </summary>
    Private Const FullLaunchpadId As Integer = 1
    Private Const QualityLaunchpadId As Integer = 2
    Private Const SpecificationLaunchpadId As Integer = 3
    Private Const QualityTaskLaunchpadId As Integer = 4

    Private mLogger As ILog = LogManager.GetLogger(GetType(TaskKeys))
    Private mReport As Report.Report = Nothing
    Private mPreference As UserPreferences = Nothing
    Private mWidgetAssembler As WidgetAssembler = Nothing
    Private mLaunchpadAssembler As LaunchpadAssembler = Nothing
    Private mLaunchpadWidgetAssembler As LaunchpadWidgetAssembler = Nothing

    ''' <summary>
    ''' Constructor of the class.
    ''' </summary>
    ''' <param name="aSession">A session object that allows us to interact with the underlying ORM.</param>
    ''' <contract>
    ''' <requires name="aSession" condition="not null"></requires>
    ''' </contract>
    Public Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Created on first read and kept in the field, so every query in this object projects through
    ''' the same assembler instance.
    ''' </summary>
    Public ReadOnly Property LaunchpadAssembler As LaunchpadAssembler
        Get
            If mLaunchpadAssembler Is Nothing Then
                mLaunchpadAssembler = New LaunchpadAssembler()
            End If
            Return mLaunchpadAssembler
        End Get
    End Property

    Public ReadOnly Property LaunchpadWidgetAssembler As LaunchpadWidgetAssembler
        Get
            If mLaunchpadWidgetAssembler Is Nothing Then
                mLaunchpadWidgetAssembler = New LaunchpadWidgetAssembler()
            End If
            Return mLaunchpadWidgetAssembler
        End Get
    End Property

    Public ReadOnly Property WidgetAssembler As WidgetAssembler
        Get
            If mWidgetAssembler Is Nothing Then
                mWidgetAssembler = New WidgetAssembler()
            End If
            Return mWidgetAssembler
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with this object's session, so the report helper works against the same
    ''' context as the queries here.
    ''' </summary>
    Public ReadOnly Property Report() As Report.Report
        Get
            If mReport Is Nothing Then
                mReport = New Report.Report(Session)
            End If
            Return mReport
        End Get
    End Property

    Public ReadOnly Property Preference() As UserPreferences
        Get
            If mPreference Is Nothing Then
                mPreference = New UserPreferences(Session)
            End If
            Return mPreference
        End Get
    End Property

    Friend Function GetLaunchpad() As LaunchpadDTO Implements ILaunchpad.GetLaunchpad
        ' The id comes from GetLaunchpadPreference, so a saved preference wins over the default
        ' chosen by licence.
        Dim launchpadId As Integer = GetLaunchpadPreference()
        Dim userId As Decimal = Session.User.UserId
        Dim launchpadDto As LaunchpadDTO = GetLaunchpadById(launchpadId)

        ' Looks for the user's link row with LP_TP 0. SingleOrDefault gives Nothing when there is
        ' no such row and throws when the user has more than one.
        Dim userAssignedLaunchpad = Session.Context.RndvUsLp.Where(Function(x) x.US = userId AndAlso x.LP_TP = 0).SingleOrDefault
        ' With no link row, IsAssigned keeps whatever value the assembler gave it. For example, if
        ' the row points at launchpad 5 and the loaded launchpad is 5, IsAssigned is True; if it
        ' points at 3, it is False.
        If userAssignedLaunchpad IsNot Nothing Then
            If (userAssignedLaunchpad.LP = launchpadDto.ID) Then
                launchpadDto.IsAssigned = True
            Else
                launchpadDto.IsAssigned = False
            End If
        End If

        Return launchpadDto
    End Function

    Friend Function GetLaunchpadById(launchpadId As Decimal) As LaunchpadDTO Implements ILaunchpad.GetLaunchpadById
        Dim widgets As List(Of WidgetDTO)
        ' The licence list is fetched once before the query, and only widgets whose LICENSE
        ' appears in it are loaded for the launchpad.
        Dim availableLicenses = GetAvailableLicenses()
        Dim launchpadDto As LaunchpadDTO = Session.Context.RndvLp.Where(Function(x) x.LP = launchpadId).Select(LaunchpadAssembler.RndvLp_Dto).SingleOrDefault
        widgets = Session.Context.RndvLpWdg.Where(Function(x) x.LP = launchpadId AndAlso availableLicenses.Contains(x.RndvWdg.LICENSE)).Select(LaunchpadWidgetAssembler.RndvLpWdg_Dto).ToList

        ' Enabled and Url are not part of the projection, so they are filled for each widget after
        ' ToList has materialised the list.
        For Each widget In widgets
            widget.Enabled = GetEnabledState(widget)
            widget.Url = GetUrl(widget)
        Next

        launchpadDto.Widgets = widgets

        Return launchpadDto
    End Function

    Friend Function GetLaunchpadPreference() As Integer Implements ILaunchpad.GetLaunchpadPreference
        ' The preference is stored as a string under the key Launchpad and is parsed as an
        ' integer, so a non-numeric saved value makes Integer.Parse throw.
        Dim savedLaunchpadId As String = Preference.GetValue("Launchpad")

        If savedLaunchpadId Is Nothing Then
            ' Licences are checked from broadest to narrowest. A user with both quality and
            ' specification management gets 1, quality management alone gives 2, specification
            ' management alone gives 3, and the quality task alone gives 4.
            If Session.Licenses.RnDSuiteQualityManagement AndAlso Session.Licenses.RnDSuiteSpecificationManagement Then
                Return FullLaunchpadId
            ElseIf Session.Licenses.RnDSuiteQualityManagement Then
                Return QualityLaunchpadId
            ElseIf Session.Licenses.RnDSuiteSpecificationManagement Then
                Return SpecificationLaunchpadId
            ElseIf Session.Licenses.RnDSuiteQualityTask Then
                Return QualityTaskLaunchpadId
            End If
        End If

        Return Integer.Parse(savedLaunchpadId)
    End Function

    ''' <summary>
    ''' Both wrappers pass a UserLaunchpadType to GetUserLaunchpad and return its result unchanged.
    ''' </summary>
    Friend Function GetLaunchpadAssigned() As Decimal Implements ILaunchpad.GetLaunchpadAssigned
        Return GetUserLaunchpad(UserLaunchpadType.Assigned)
    End Function

    Friend Function GetLaunchpadPersonal() As Decimal Implements ILaunchpad.GetLaunchpadPersonal
        Return GetUserLaunchpad(UserLaunchpadType.Personal)
    End Function

    Friend Function GetGlobalLaunchpads() As IEnumerable(Of LaunchpadDTO) Implements ILaunchpad.GetGlobalLaunchpads
        Dim launchpads As IEnumerable(Of LaunchpadDTO)
        ' ToList runs the query here, so callers get a materialised list of the launchpads with
        ' TYPE 0, sorted by short description, rather than a deferred query.
        launchpads = Session.Context.RndvLp.Where(Function(x) x.TYPE = 0).Select(LaunchpadAssembler.RndvLp_Dto).OrderBy(Function(x) x.ShortDescription).ToList()
        Return launchpads
    End Function

End Class
End Namespace
