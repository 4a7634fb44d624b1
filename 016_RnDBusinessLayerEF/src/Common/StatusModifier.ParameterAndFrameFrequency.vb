' Nested private handlers, one per entity type, supply the type-specific step for
' assignment-frequency copying under the shared AssignmentFrequencyHandlerBase. Each override
' takes an active and a historic object, hands their matching link collections to the inherited
' HandleLinks, and tags the call with a What value naming the link kind.
#Region "Imports"

Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common.WorkFlowHelper
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.MultiTimezone.NodaTime
Imports System.Data.Entity.Migrations

#End Region


Namespace Common

Partial Public Class StatusModifier
  Inherits BusinessObject
  Implements IStatusModifier


  Private Class ParameterProfileAssignmentFrequencyHandler
    Inherits AssignmentFrequencyHandlerBase(Of RndvPp)

    ''' <summary>
    ''' Passes the active collection first and the historic one second, the same order as this
    ''' method's parameters.
    ''' </summary>
    Public Overrides Sub CopyAssignmentFrequencyData(ByVal aActiveObject As RndvPp, ByVal aHistoricObject As RndvPp)
      HandleLinks(aActiveObject.RndvPpPr, aHistoricObject.RndvPpPr, What.ParameterProfileParameter)
    End Sub

  End Class


  Private Class ParameterDefinitionAssignmentFrequencyHandler
    Inherits AssignmentFrequencyHandlerBase(Of RndvPr)

    ''' <summary>
    ''' Empty constructor, so only base construction runs.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides Sub CopyAssignmentFrequencyData(ByVal aActiveObject As RndvPr, ByVal aHistoricObject As RndvPr)
      HandleLinks(aActiveObject.RndvPrMt, aHistoricObject.RndvPrMt, What.ParameterMethod)
    End Sub

  End Class


  Private Class FrameAssignmentFrequencyHandler
    Inherits AssignmentFrequencyHandlerBase(Of RndvFr)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Frames use their RndvFrIp links, tagged as FrameInfoProfile.
    ''' </summary>
    Public Overrides Sub CopyAssignmentFrequencyData(ByVal aActiveObject As RndvFr, ByVal aHistoricObject As RndvFr)
      HandleLinks(aActiveObject.RndvFrIp, aHistoricObject.RndvFrIp, What.FrameInfoProfile)
    End Sub

  End Class

End Class

End Namespace
