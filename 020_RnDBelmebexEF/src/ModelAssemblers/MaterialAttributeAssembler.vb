Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Converts a material's attribute values (RndvMaterialAu) to attribute DTOs, with the definition's descriptions and flags taken from the linked RndvAu.
    ''' </summary>
    Public Class MaterialAttributeAssembler

        ''' <summary>
        ''' When the attribute definition is not loaded its fields get the defaults: not protected,
        ''' single valued, no new values, no value list, comment requirement unset.
        ''' </summary>
        Friend Shared ReadOnly RndvMaterialAu_Dto As Expression(Of Func(Of RndvMaterialAu, AttributeDTO)) =
            Function(aSource As RndvMaterialAu) New AttributeDTO With {
                .ParentId = aSource.MA,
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

        Private Shared _RndvMaterialAu_DtoCompiled As Func(Of RndvMaterialAu, AttributeDTO)
        ''' <summary>
        ''' Compiled on first use and cached.
        ''' </summary>
        Friend Shared ReadOnly Property RndvMaterialAu_DtoCompiled As Func(Of RndvMaterialAu, AttributeDTO)
            Get
                If _RndvMaterialAu_DtoCompiled Is Nothing Then _RndvMaterialAu_DtoCompiled = RndvMaterialAu_Dto.Compile()
                Return _RndvMaterialAu_DtoCompiled
            End Get
        End Property

        Friend Function Map(ByVal aSource As RndvMaterialAu) As AttributeDTO
            Return RndvMaterialAu_DtoCompiled(aSource)
        End Function

    End Class
End Namespace
