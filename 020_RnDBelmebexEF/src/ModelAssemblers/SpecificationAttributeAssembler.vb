Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Converts a specification's attribute values (RndvSpAu) to attribute DTOs and back, with the definition's descriptions and flags taken from the linked RndvAu.
    ''' </summary>
    Public Class SpecificationAttributeAssembler

        ''' <summary>
        ''' When the attribute definition is not loaded its fields get the defaults: not protected,
        ''' single valued, no new values, no value list, comment requirement unset.
        ''' </summary>
        Friend Shared ReadOnly RndvSpAu_Dto As Expression(Of Func(Of RndvSpAu, AttributeDTO)) =
            Function(aSource As RndvSpAu) New AttributeDTO With {
                .ParentId = aSource.SP,
                .ParentVersion = aSource.SP_VERSION,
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

        Private Shared _RndvSpAu_DtoCompiled As Func(Of RndvSpAu, AttributeDTO)
        ''' <summary>
        ''' Compiled on first use and cached.
        ''' </summary>
        Friend Shared ReadOnly Property RndvSpAu_DtoCompiled As Func(Of RndvSpAu, AttributeDTO)
            Get
                If _RndvSpAu_DtoCompiled Is Nothing Then _RndvSpAu_DtoCompiled = RndvSpAu_Dto.Compile()
                Return _RndvSpAu_DtoCompiled
            End Get
        End Property

        Friend Function Map(ByVal aSource As RndvSpAu) As AttributeDTO
            Return RndvSpAu_DtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' A new record holding the attribute's key, sequence and value (the reverse of Map).
        ''' </summary>
        Friend Function Map(ByVal aSource As AttributeDTO) As RndvSpAu
            Return New RndvSpAu With {
                .SP = aSource.ParentId.GetValueOrDefault(),
                .SP_VERSION = aSource.ParentVersion.GetValueOrDefault(),
                .AU = aSource.ID.GetValueOrDefault(),
                .AU_VERSION = aSource.ObjectVersion.GetValueOrDefault(),
                .AUSEQ = aSource.Sequence.GetValueOrDefault(),
                .VALUE = aSource.Value
            }
        End Function

    End Class
End Namespace
