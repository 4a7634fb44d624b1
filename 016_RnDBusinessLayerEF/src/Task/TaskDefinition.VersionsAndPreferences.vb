' Reads task definitions and their preference settings from the entity context held by Session,
' and passes user preference saves on to UserTaskPreferences. Queries against RndvTk pick active
' or editable task rows and copy them into DTOs through CustomMapper, returning Nothing when no
' row matches. The preference methods each build fresh providers over the context's sets and let a
' factory choose a configuration by task type. The public configuration methods then sort each
' option's values by display value. Every member reads Session, so it must be set before any call.
Imports System.Data.Entity
Imports System.Linq.Expressions

Imports DistributedLock

Imports AutoMapper

Imports Ninject

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constant
Imports RnD.BusinessLayer.EF.DTO
Imports RnD.BusinessLayer.EF.Filter
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Exception
Imports RnD.BusinessLayer.Interfaces.Filter
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports LorriVio.Logger

Imports RnD.Security

Namespace Task

    Partial Public Class TaskDefinition
        Inherits BusinessObject
        Implements ITaskDefinition


#Region "Props and Methods"

        ''' <summary>
        ''' Backing field for TaskKeys; it stays Nothing until the property is first read.
        ''' </summary>
        Private mTaskKeys As TaskKeys
        Private ReadOnly Property TaskKeys() As TaskKeys
            Get
                ' Created lazily on first access and then reused for the life of this object, so
                ' it stays bound to the Session current at that first read.
                If mTaskKeys Is Nothing Then
                    mTaskKeys = New TaskKeys(Session)
                End If

                Return mTaskKeys
            End Get
        End Property



#End Region


#Region "ITaskDefinition"

        ''' <summary>
        ''' Returns active rows of task type "schevlist". ToList runs the query at once, so any
        ''' operators the caller adds to the returned IQueryable run in memory, not in the database.
        ''' </summary>
        Friend Function GetSchTasks() As IQueryable(Of TaskDefinitionHeaderDTO) Implements ITaskDefinition.GetSchTasks
            Return Session.Context.RndvTk.
                Where(Function(sch) sch.TK_TP = "schevlist" AndAlso sch.ACTIVE = NullableBool.True).
                Select(CustomMapper.RndvTk_HeaderDto).
                ToList.
                AsQueryable
        End Function

        ''' <summary>
        ''' Get the list of task types stored
        ''' </summary>
        Friend Function GetTaskTypes() As List(Of TaskTypeDTO) Implements ITaskDefinition.GetTaskTypes
            Dim theList = New List(Of TaskTypeDTO)
            'Use context information to retrieve data
            Dim lTasks = Session.Context.RndvTkTypes

            ' Ordering is applied to the context query, so rows arrive already sorted by
            ' description. An empty type table gives an empty list, never Nothing.
            For Each tk In lTasks.OrderBy(Function(x) x.DESCRIPTION)
                theList.Add(New TaskTypeDTO With {.TaskType = tk.TK_TP, .Description = tk.DESCRIPTION})
            Next

            Return theList
        End Function

#End Region


#Region "Load Task Definition"

        Public Function GetEditableVersion(aId As Decimal?) As TaskDefinitionFullDTO Implements ITaskDefinition.GetEditableVersion
            ' aId must have a value, or .Value throws before the query runs. Only an inactive row
            ' with ALLOW_MODIFY of 2 counts as editable. SingleOrDefault throws if more than one
            ' such row matches.
            Dim theTk = Session.Context.RndvTk.SingleOrDefault(Function(aTk) aTk.TK = aId.Value AndAlso aTk.ALLOW_MODIFY = 2 AndAlso aTk.ACTIVE = NullableBool.False)

            If (theTk IsNot Nothing) Then
                Dim rVal As New TaskDefinitionFullDTO()
                CustomMapper.Map(theTk, rVal)

                Return rVal
            Else
                Return Nothing
            End If

        End Function

        Public Function GetActiveVersion(aTaskType As String, aTaskId As Decimal) As TaskDefinitionHeaderDTO Implements ITaskDefinition.GetActiveVersion
            ' Matches on type, id and active flag together. Two active rows for the same pair make
            ' SingleOrDefault throw.
            Dim theTk = Session.Context.RndvTk.SingleOrDefault(Function(aTk) aTk.TK_TP = aTaskType And aTk.TK = aTaskId AndAlso aTk.ACTIVE = NullableBool.True)

            If (theTk IsNot Nothing) Then
                ' A full DTO is built but returned through the header return type.
                Dim rVal As New TaskDefinitionFullDTO()
                CustomMapper.Map(theTk, rVal)

                Return rVal
            Else
                Return Nothing
            End If
        End Function

#End Region


#Region "Task Preferences"

        ''' <summary>
        ''' Each call builds new providers over the layout, task, preference and context sets. The
        ''' factory picks the configuration class for the given task type.
        ''' </summary>
        Public Function GetTaskPreferenceConfiguration(aTaskType As String) As TaskPreferenceConfigurationDTO Implements ITaskDefinition.GetTaskPreferenceConfiguration
            Dim layout = New LayoutProvider(Session.Context.RndvLy)
            Dim task = New TaskProvider(Session.Context.RndvTk)
            Dim preferences = New PreferenceProvider(Session.Context.RndvPref)
            Dim contextProvider = New ContextProvider(Session.Context.RndvContext)

            ' The options' value lists are sorted in place after loading. List.Sort is unstable,
            ' so values with equal display text may come back in either order.
            Dim rVal = TaskPreferenceConfigurationFactory.GetTaskKeyConfiguration(aTaskType, layout, task, preferences, contextProvider).LoadConfiguration

            'Order possible preferences by display value
            rVal.PreferenceOptions.ForEach(Sub(c) c.Values.Sort(Function(x, y) x.DisplayValue.CompareTo(y.DisplayValue)))

            Return rVal
        End Function

        ''' <summary>
        ''' Same providers and factory as GetTaskPreferenceConfiguration, but loads default values,
        ''' and the result is not sorted.
        ''' </summary>
        Private Function GetTaskPreferenceDefaultValues(aTaskType As String) As List(Of TaskDefaultPreferenceOptionDTO)
            Dim layout = New LayoutProvider(Session.Context.RndvLy)
            Dim task = New TaskProvider(Session.Context.RndvTk)
            Dim preferences = New PreferenceProvider(Session.Context.RndvPref)
            Dim contextProvider = New ContextProvider(Session.Context.RndvContext)

            Return TaskPreferenceConfigurationFactory.GetTaskKeyConfiguration(aTaskType, layout, task, preferences, contextProvider).LoadDefaultConfiguration
        End Function

        ''' <summary>
        ''' Returns configuration for given task, task version, pref name and possible defined value
        ''' </summary>
        Public Function GetUserTaskPreferenceConfiguration(aTaskType As String, aTaskId As Decimal, aTaskVersion As Decimal, aPrefName As String) As UserTaskPreferenceConfigurationDTO Implements ITaskDefinition.GetUserTaskPreferenceConfiguration
            Dim layout = New LayoutProvider(Session.Context.RndvLy)
            Dim task = New TaskProvider(Session.Context.RndvTk)
            Dim preferences = New PreferenceProvider(Session.Context.RndvPref)
            Dim taskPreference = New TaskPreferenceProvider(Session.Context.RndvTkPref)
            ' This provider gets the session user's id, unlike the others, which take only a
            ' context set.
            Dim userTaskPreference = New UserTaskPreferenceProvider(Session.Context.RndvUsTkPref, Session.User.UserId)
            Dim contextProvider = New ContextProvider(Session.Context.RndvContext)

            ' The preference name, task id and version are passed to the loader; the type only
            ' steers which configuration the factory builds.
            Dim rVal = UserTaskPreferenceConfigurationFactory.GetTaskKeyConfiguration(aTaskType, layout, task, preferences, taskPreference, userTaskPreference, contextProvider).LoadConfigurationForUserTaskPreference(aPrefName, aTaskId, aTaskVersion)

            'Order possible preferences by display value
            For Each opt In rVal.PreferenceOptions
                opt.Values.Sort(Function(x, y) x.DisplayValue.CompareTo(y.DisplayValue))
            Next

            Return rVal
        End Function

        Public Sub SaveUserTaskPreferences(aUserTaskPreference As UserTaskPreferenceDTO) Implements ITaskDefinition.SaveUserTaskPreferences
            ' No checks are made here before the save.
            UserTaskPreferences.SaveUserTaskPreferences(aUserTaskPreference)
        End Sub


#End Region


    End Class

End Namespace
