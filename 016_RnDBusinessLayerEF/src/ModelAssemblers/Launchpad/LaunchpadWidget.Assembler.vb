Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.Model.EF

Namespace ModelAssemblers.Launchpad
    ''' <summary>
    ''' Maps a widget's place on one launchpad (RndvLpWdg: the link row with its span and
    ''' position) to and from the WidgetDTO the launchpad shows.
    ''' </summary>
    Public Class LaunchpadWidgetAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Expression tree so EF can run it inside queries; keep it to plain assignments. The
        ''' widget's own columns come from the linked RndvWdg, span and position from the link.
        ''' </summary>
        Friend Shared ReadOnly RndvLpWdg_Dto As Expression(Of Func(Of RndvLpWdg, WidgetDTO)) =
        Function(aSource As RndvLpWdg) New WidgetDTO With {
             .ID = aSource.RndvWdg.WDG,
             .Title = aSource.RndvWdg.TITLE,
             .Description = aSource.RndvWdg.DESCRIPTION,
             .Type = aSource.RndvWdg.TYPE,
             .Category = aSource.RndvWdg.CATEGORY,
             .Action = aSource.RndvWdg.ACTION,
             .Icon = aSource.RndvWdg.ICON,
             .Url = aSource.RndvWdg.URL,
             .TaskType = aSource.RndvWdg.TK_TP,
             .CreatedBy = aSource.RndvWdg.CREATED_BY,
             .AllowNotifications = aSource.RndvWdg.ALLOW_NOTIFICATIONS,
             .Applic = aSource.RndvWdg.APPLIC,
             .Feature = aSource.RndvWdg.FEATURE,
             .Topic = aSource.RndvWdg.TOPIC,
             .License = aSource.RndvWdg.LICENSE,
             .ObjectType = aSource.RndvWdg.OBJECT_TYPE,
             .IsPersonal = aSource.RndvWdg.IS_PERSONAL,
             .UniqueId = aSource.RndvWdg.UNIQUE_ID,
             .ColumnSpan = aSource.COLUMN_SPAN,
             .RowSpan = aSource.ROW_SPAN,
             .PositionX = aSource.POSITION_X,
             .PositionY = aSource.POSITION_Y
            }

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' Writes the widget key, span and position onto the link row; LP is left as the caller
        ''' set it.
        ''' </summary>
        Friend Sub Map(ByVal source As WidgetDTO, ByVal destination As RndvLpWdg)
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            destination.WDG = source.ID
            destination.COLUMN_SPAN = source.ColumnSpan
            destination.ROW_SPAN = source.RowSpan
            destination.POSITION_X = source.PositionX
            destination.POSITION_Y = source.PositionY
        End Sub

#End Region

    End Class
End Namespace
