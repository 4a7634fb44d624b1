' Converts between the RndvWdg entity and two DTO shapes, WidgetDTO and TaskShortcutWidgetDTO. The
' entity-to-WidgetDTO direction uses one shared expression tree, which is compiled lazily into a
' cached delegate that Map(RndvWdg) invokes. The two reverse Map overloads copy the same eighteen
' properties onto a caller-supplied entity. Any new column has to be added to the projection and
' to both write-back overloads, or the directions will no longer round-trip.
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.Model.EF

Namespace ModelAssemblers.Launchpad
    Public Class WidgetAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Each DTO property is taken straight from one entity column with no conversion. Because
        ''' this is an expression, a query provider can also use it as a Select projection, so only
        ''' constructs the provider can translate belong here.
        ''' </summary>
        Friend Shared ReadOnly RndvWdg_Dto As Expression(Of Func(Of RndvWdg, WidgetDTO)) =
        Function(aSource As RndvWdg) New WidgetDTO With {
             .ID = aSource.WDG,
             .Title = aSource.TITLE,
             .Description = aSource.DESCRIPTION,
             .Type = aSource.TYPE,
             .Category = aSource.CATEGORY,
             .Action = aSource.ACTION,
             .Icon = aSource.ICON,
             .Url = aSource.URL,
             .TaskType = aSource.TK_TP,
             .CreatedBy = aSource.CREATED_BY,
             .AllowNotifications = aSource.ALLOW_NOTIFICATIONS,
             .Applic = aSource.APPLIC,
             .Feature = aSource.FEATURE,
             .Topic = aSource.TOPIC,
             .License = aSource.LICENSE,
             .ObjectType = aSource.OBJECT_TYPE,
             .IsPersonal = aSource.IS_PERSONAL,
             .UniqueId = aSource.UNIQUE_ID
            }

        Private Shared _RndvWdg_DtoCompiled As Func(Of RndvWdg, WidgetDTO)
        Private Shared ReadOnly Property RndvWdg_DtoCompiled As Func(Of RndvWdg, WidgetDTO)
            Get
                ' The first call compiles the expression and stores the delegate in the backing
                ' field. Every later call reuses that delegate instead of rebuilding it.
                If _RndvWdg_DtoCompiled Is Nothing Then _RndvWdg_DtoCompiled = RndvWdg_Dto.Compile()
                Return _RndvWdg_DtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        Friend Function Map(ByVal aSource As RndvWdg) As WidgetDTO
            ' A Nothing entity is not checked, so the lambda's member access throws
            ' NullReferenceException.
            Return RndvWdg_DtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' Both arguments are validated before anything is written, so a Nothing argument leaves
        ''' the destination unchanged.
        ''' </summary>
        Friend Sub Map(ByVal source As WidgetDTO, ByVal destination As RndvWdg)
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            ' WDG is overwritten as well, so an attached entity takes whatever ID the DTO carries.
            destination.WDG = source.ID
            destination.TITLE = source.Title
            destination.DESCRIPTION = source.Description
            destination.TYPE = source.Type
            destination.CATEGORY = source.Category
            destination.ACTION = source.Action
            destination.ICON = source.Icon
            destination.URL = source.Url
            destination.TK_TP = source.TaskType
            destination.CREATED_BY = source.CreatedBy
            destination.ALLOW_NOTIFICATIONS = source.AllowNotifications
            destination.APPLIC = source.Applic
            destination.FEATURE = source.Feature
            destination.TOPIC = source.Topic
            destination.LICENSE = source.License
            destination.OBJECT_TYPE = source.ObjectType
            destination.IS_PERSONAL = source.IsPersonal
            destination.UNIQUE_ID = source.UniqueId
        End Sub

        ''' <summary>
        ''' This overload makes the same assignments as the WidgetDTO overload but takes
        ''' TaskShortcutWidgetDTO. Changes to the field list must therefore be made in both places.
        ''' </summary>
        Friend Sub Map(ByVal source As TaskShortcutWidgetDTO, ByVal destination As RndvWdg)
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            ' The copy order matches the WidgetDTO overload, so the two can be compared line by
            ' line.
            destination.WDG = source.ID
            destination.TITLE = source.Title
            destination.DESCRIPTION = source.Description
            destination.TYPE = source.Type
            destination.CATEGORY = source.Category
            destination.ACTION = source.Action
            destination.ICON = source.Icon
            destination.URL = source.Url
            destination.TK_TP = source.TaskType
            destination.CREATED_BY = source.CreatedBy
            destination.ALLOW_NOTIFICATIONS = source.AllowNotifications
            destination.APPLIC = source.Applic
            destination.FEATURE = source.Feature
            destination.TOPIC = source.Topic
            destination.LICENSE = source.License
            destination.OBJECT_TYPE = source.ObjectType
            destination.IS_PERSONAL = source.IsPersonal
            destination.UNIQUE_ID = source.UniqueId
        End Sub

#End Region

    End Class
End Namespace
