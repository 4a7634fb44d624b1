Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.Common.Enums
Imports RnD.Model.EF

''' <summary>
''' Attributes of the parameters of an enquiry info field's parameter spec set (RndvEnIiPsAu, under
''' RndvEnIiPs): read for one parameter and updated through the attribute base. The enquiry sibling
''' of 016's InfoFieldParameterSpecSetAttributes.
''' </summary>
Public Class EnquiryParameterSpecSetAttributes
    Inherits AttributeBase(Of RndvEnIiPsAu, RndvEnIiPs)
    Implements IEnquiryParameterSpecSetAttributes

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The attributes of the parameter with sequence aSequence in the spec set of the enquiry info
    ''' field that aParameterSpecSetKeys names (Parent, InfoCardNodeNumber, InfoFieldNodeNumber).
    ''' </summary>
    Public Function GetFull(aParameterSpecSetKeys As ParameterSpecSetGridDTO, aSequence As Decimal?) As IQueryable(Of AttributeDTO) Implements IEnquiryParameterSpecSetAttributes.GetFull
        ' Include loads each attribute's RndvAu definition in the same query. ToList runs the
        ' query before Select because the null-propagating ?. cannot go into an expression tree,
        ' so the DTOs are built in memory. Where RndvAu is missing, the definition fields get the
        ' defaults: not protected, single valued, no new values, no value list, comment
        ' requirement undefined.
        Dim lAttributes = Session.Context.RndvEnIiPsAu.Include("RndvAu").
            Where(Function(x) x.EN = aParameterSpecSetKeys.Parent AndAlso x.ICNODE = aParameterSpecSetKeys.InfoCardNodeNumber AndAlso
                              x.IINODE = aParameterSpecSetKeys.InfoFieldNodeNumber AndAlso x.PR_SEQ = aSequence).
            OrderBy(Function(x) x.AUSEQ).ToList().
            Select(Function(x) New AttributeDTO With {
                .ParentId = x.EN,
                .SecondaryParentSequence = x.PR_SEQ,
                .ID = x.AU,
                .ObjectVersion = x.AU_VERSION,
                .Sequence = x.AUSEQ,
                .Value = x.VALUE,
                .ShortDescription = x.RndvAu?.SHORT_DESC,
                .Description = x.RndvAu?.DESCRIPTION,
                .Format = x.RndvAu?.FORMAT,
                .IsProtected = If(x.RndvAu Is Nothing, ThreeState.No, x.RndvAu.IS_PROTECTED),
                .IsSingleValued = If(x.RndvAu Is Nothing, NullableBool.True, x.RndvAu.SINGLE_VALUED),
                .AllowsNewValues = If(x.RndvAu Is Nothing, NullableBool.False, x.RndvAu.NEW_VAL_ALLOWED),
                .ValueListType = If(x.RndvAu Is Nothing, ValueListType.None, x.RndvAu.VALUE_LIST_TP),
                .CommentRequired = If(x.RndvAu Is Nothing, NullableBool.Undefined, x.RndvAu.COMMENT_REQUIRED)}).ToList()
        ' Both queryables wrap the same in-memory list, so the DTOs FillValueList is given are the
        ' ones returned.
        FillValueList(lAttributes.AsQueryable())
        Return lAttributes.AsQueryable()
    End Function

    ''' <summary>
    ''' The audit entries of this table record only the kind of change, as the description text of
    ''' the What value; nothing is taken from the entity.
    ''' </summary>
    Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.AttributeAdded.GetDescription()}
    End Function

    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.AttributeUpdated.GetDescription()}
    End Function

    Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.AttributeDeleted.GetDescription()}
    End Function

    ''' <summary>
    ''' The next AUSEQ under the parameter, unsaved rows included: one above the highest in use.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvEnIiPs) As Decimal
        ' Rows added to the context but not yet saved are visible only in Local. Reading them
        ' first keeps two adds before one save from getting the same AUSEQ.
        Dim lSequence = (From x In Session.Context.RndvEnIiPsAu.Local
                         Where x.EN = aParentInstance.EN AndAlso x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE AndAlso
                             x.IINODE = aParentInstance.IINODE AndAlso x.PR_SEQ = aParentInstance.PR_SEQ Select x.AUSEQ).ToList()
        ' Saved rows are read from the database. A row that is both loaded and saved appears
        ' twice, which leaves the maximum unchanged.
        lSequence.AddRange(Session.Context.RndvEnIiPsAu.Where(Function(x) x.EN = aParentInstance.EN AndAlso x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE AndAlso
                                                                 x.IINODE = aParentInstance.IINODE AndAlso x.PR_SEQ = aParentInstance.PR_SEQ).Select(Function(x) x.AUSEQ).ToList())
        ' A parameter with no attributes yet starts at 1.
        If Not lSequence.Any() Then Return 1
        ' Gaps are not reused. For example, AUSEQ values 1, 2 and 5 give 6.
        Return lSequence.Max() + 1
    End Function

End Class
