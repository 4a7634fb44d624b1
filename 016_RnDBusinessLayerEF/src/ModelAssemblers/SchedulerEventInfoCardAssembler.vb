Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Converts a scheduler event's info cards (RndvSchEvIc) and info fields (RndvSchEvIi) to
    ''' DTOs. The projections run inside Entity Framework queries; keep them to plain column
    ''' assignments.
    ''' </summary>
    Public Class SchedulerEventInfoCardAssembler

        ''' <summary>The info card projection CustomMapper holds.</summary>
        Friend Shared ReadOnly RndvSchEvIc_FullDTO As Expression(Of Func(Of RndvSchEvIc, InfoCardFullDTO)) = CustomMapper.RndvSchEvIc_FullDTO

        Friend Shared ReadOnly RndvSchEvIi_FullDto As Expression(Of Func(Of RndvSchEvIi, InfoFieldFullDTO)) =
            Function(aSource As RndvSchEvIi) New InfoFieldFullDTO With {
                .ParentId = aSource.EV,
                .InfoCard = aSource.IC,
                .InfoCardNodeNumber = aSource.ICNODE,
                .ID = aSource.II,
                .ShortDescription = aSource.II_SHORT_DESC,
                .InfoFieldNodeNumber = aSource.IINODE,
                .ObjectVersion = aSource.IE_VERSION,
                .InfoFieldValue = aSource.IIVALUE,
                .InfoFieldValueF = aSource.IIVALUEF,
                .PositionX = If(aSource.POS_X, 0D),
                .PositionY = If(aSource.POS_Y, 0D),
                .IsProtected = aSource.IS_PROTECTED,
                .IsMandatory = aSource.MANDATORY,
                .IsHidden = aSource.HIDDEN,
                .DisplayTitle = aSource.DSP_TITLE,
                .DisplayLength = If(aSource.DSP_LEN, 0D),
                .DisplayType = aSource.DSP_TP,
                .DisplayRows = If(aSource.DSP_ROWS, 0D),
                .InfoFieldClass = aSource.II_CLASS,
                .LogHistory = aSource.LOG_HS,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .CommentRequired = aSource.COMMENT_REQUIRED,
                .CalculationFormula = aSource.CALC_FORMULA,
                .Identifier = aSource.IDENTIFIER,
                .RadioButtonGroup = aSource.RADIO_BUTTON_GROUP,
                .LookUpPtr = aSource.LOOK_UP_PTR_IE,
                .AllowModify = aSource.ALLOW_MODIFY,
                .Active = aSource.ACTIVE,
                .AccessRight = aSource.AR
            }

        Private Shared _RndvSchEvIc_FullDTOCompiled As Func(Of RndvSchEvIc, InfoCardFullDTO)

        ''' <summary>
        ''' The info card projection run in memory; access rights, attributes and info fields are
        ''' filled by the caller.
        ''' </summary>
        Friend Function MapToFull(ByVal aSource As RndvSchEvIc) As InfoCardFullDTO
            If _RndvSchEvIc_FullDTOCompiled Is Nothing Then _RndvSchEvIc_FullDTOCompiled = RndvSchEvIc_FullDTO.Compile()
            Return _RndvSchEvIc_FullDTOCompiled(aSource)
        End Function

        ''' <summary>
        ''' Copies an info field record onto the given DTO (CustomMapper's mapping).
        ''' </summary>
        Friend Shared Sub Map(ByVal aSource As RndvSchEvIi, ByVal aDestination As InfoFieldFullDTO)
            CustomMapper.Map(aSource, DirectCast(aDestination, InfoFieldDTO))
        End Sub

    End Class
End Namespace
