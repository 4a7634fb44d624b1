Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Converts an enquiry's attribute values (RndvEnAu) to attribute DTOs, with the definition's
    ''' descriptions and flags taken from the linked RndvAu.
    ''' </summary>
    Public Class EnquiryAttributeAssembler

        ''' <summary>
        ''' When the attribute definition is not loaded its fields get the defaults: not protected,
        ''' single valued, no new values, no value list, comment requirement unset.
        ''' </summary>
        Friend Shared ReadOnly RndvEnAu_Dto As Expression(Of Func(Of RndvEnAu, AttributeDTO)) =
            Function(aSource As RndvEnAu) New AttributeDTO With {
                .ParentId = aSource.EN,
                .ID = aSource.AU,
                .ObjectVersion = aSource.AU_VERSION,
                .Sequence = aSource.AUSEQ,
                .Value = aSource.VALUE,
                .ShortDescription = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.SHORT_DESC),
                .Description = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.DESCRIPTION),
                .Format = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.FORMAT),
                .IsProtected = If(aSource.RndvAu Is Nothing, ThreeState.No, aSource.RndvAu.IS_PROTECTED),
                .IsSingleValued = If(aSource.RndvAu Is Nothing, NullableBool.True, aSource.RndvAu.SINGLE_VALUED),
                .AllowsNewValues = If(aSource.RndvAu Is Nothing, NullableBool.False, aSource.RndvAu.NEW_VAL_ALLOWED),
                .ValueListType = If(aSource.RndvAu Is Nothing, ValueListType.None, aSource.RndvAu.VALUE_LIST_TP),
                .CommentRequired = If(aSource.RndvAu Is Nothing, NullableBool.Undefined, aSource.RndvAu.COMMENT_REQUIRED)
            }

        Private Shared _RndvEnAu_DtoCompiled As Func(Of RndvEnAu, AttributeDTO)
        ''' <summary>
        ''' Compiled on first use and cached.
        ''' </summary>
        Friend Shared ReadOnly Property RndvEnAu_DtoCompiled As Func(Of RndvEnAu, AttributeDTO)
            Get
                If _RndvEnAu_DtoCompiled Is Nothing Then _RndvEnAu_DtoCompiled = RndvEnAu_Dto.Compile()
                Return _RndvEnAu_DtoCompiled
            End Get
        End Property

        Friend Function Map(ByVal aSource As RndvEnAu) As AttributeDTO
            Return RndvEnAu_DtoCompiled(aSource)
        End Function

    End Class
End Namespace
