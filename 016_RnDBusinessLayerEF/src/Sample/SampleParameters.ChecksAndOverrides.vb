' Decides whether a sample parameter may be reanalysed by finding its record and then checking its
' parameter group, and supplies the save-pipeline hooks for parameters. Each lookup searches the
' context's Local cache first, so unsaved in-memory changes win over database rows, and falls back
' to a database query only when nothing is tracked. When a parameter gets a new node number, the
' dependent records tracked in Local are given the same number. The other overrides choose which
' stubs need inserting and pass version checks, authorization and value validation to shared
' helpers.
Imports RnD.BusinessLayer.Interfaces.Restricted
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports System.Data.Entity

Namespace Sample
''' <summary>
''' Sample parameters which are displayed under Parameter groups.
''' </summary>
''' <remarks></remarks>
Partial Class SampleParameters
    Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
    Implements ISampleParameters

    #Region "Properties"

    #End Region

    #Region "Public Methods"

    ''' <summary>
    ''' Gets the value indicating whether the reanalysis is allowed for the current input parameter. (Method implemented for Sharepoint)
    ''' </summary>
    ''' <returns>true, if reanalysis is allowed for this parameter. false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function IsReanalysisAllowed(ByVal aParameter As ParameterHeaderDTO) As Boolean
        ' Tracked entities, including added or modified ones not yet saved, are searched before
        ' the database. Every key part is read through .Value, so each nullable field of
        ' aParameter must be set, or an InvalidOperationException is thrown.
        Dim lParent = Session.Context.RndvScPa.Local.FirstOrDefault(
            Function(x) x.SC = aParameter.SampleId.Value AndAlso x.PG = aParameter.ParameterGroup.Value AndAlso x.PGNODE = aParameter.ParameterGroupNode.Value AndAlso
                        x.PA = aParameter.Parameter.Value AndAlso x.PANODE = aParameter.ParameterNode.Value)

        If lParent Is Nothing Then
            ' This database query only runs when no tracked entity matches all five key parts.
            lParent = Session.Context.RndvScPa.FirstOrDefault(Function(x) x.SC = aParameter.SampleId.Value AndAlso
                                                                         x.PG = aParameter.ParameterGroup.Value AndAlso
                                                                         x.PGNODE = aParameter.ParameterGroupNode.Value AndAlso
                                                                         x.PA = aParameter.Parameter.Value AndAlso
                                                                         x.PANODE = aParameter.ParameterNode.Value)
        End If


        ' With no record in memory or in the database, reanalysis is refused.
        If lParent Is Nothing Then
            Return False
        End If

        If Not IsParentModifiable(lParent) Then
            Return False
        End If

        ' Even a modifiable parameter can only be reanalysed once execution has started, so a
        ' missing ExecutionStartDate gives False.
        Return aParameter.ExecutionStartDate IsNot Nothing

    End Function

#End Region

    #Region "Friend Methods"

    ''' <summary>
    ''' Returns True only when the parameter group's ALLOW_MODIFY is Yes and
    ''' ParameterGroups.IsParentModifiable also accepts the group. The argument must be an RndvScPa,
    ''' or DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Function IsParentModifiable(ByVal aParameter As IEntityWithLifecycle) As Boolean
        Dim lParameter = DirectCast(aParameter, RndvScPa)

        Dim lParent = Session.Context.RndvScPg.Local.FirstOrDefault(
            Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE)

        If lParent Is Nothing Then
            ' This uses the same local-then-database lookup as IsReanalysisAllowed, keyed only on
            ' sample, group and group node.
            lParent = Session.Context.RndvScPg.FirstOrDefault(Function(x) x.SC = lParameter.SC AndAlso
                                                                         x.PG = lParameter.PG AndAlso
                                                                         x.PGNODE = lParameter.PGNODE)
        End If

        ' No stops at once, before the group's own ancestors are checked. Any value other than No
        ' or Yes passes this step but still ends as False at the last return. For example, Yes
        ' with a modifiable ancestry gives True, and Yes with a non-modifiable ancestry gives
        ' False.
        If lParent.ALLOW_MODIFY = AllowModify.No Then
            Return False
        End If

        If Not ParameterGroups.IsParentModifiable(lParent) Then
            Return False
        End If

        If lParent.ALLOW_MODIFY = AllowModify.Yes Then
            Return True
        End If

        Return False
    End Function

    #End Region

    #Region "Overridden Methods"

    ''' <summary>
    ''' Related records are matched on the parameter's current PANODE, so this must run while the
    ''' parameter still holds its old node number. Only entities in Local are changed, and rows that
    ''' the context does not track are left as they are.
    ''' </summary>
    Protected Overrides Sub UpdateRelatedEntities(ByVal aEntity As IHasNodeNumber, ByVal lNewNodeNr As Decimal)
        'When a parameter is merged from Project into PA, or terminated and then restored, then in addition some more values have to be updated.
        If TypeOf aEntity Is RndvScPa Then
            Dim lParameter = DirectCast(aEntity, RndvScPa)

            ' Each query is copied to a list with ToList before any key field is assigned, so the
            ' assignments below cannot disturb the enumeration.
            Dim lParameterAuthorizations = Session.Context.RndvScPaAu.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE AndAlso x.PA = lParameter.PA AndAlso x.PANODE = lParameter.PANODE).ToList
            Dim lResultsCellOutputs = Session.Context.RndvScMeCellOutput.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.SAVE_PG = lParameter.PG AndAlso x.SAVE_PGNODE = lParameter.PGNODE AndAlso x.SAVE_PA = lParameter.PA AndAlso x.SAVE_PANODE = lParameter.PANODE).ToList
            Dim lSpreadSheetCellOutputs = Session.Context.RndvScMeCellSpreadSheetCellOutput.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.SAVE_PG = lParameter.PG AndAlso x.SAVE_PGNODE = lParameter.PGNODE AndAlso x.SAVE_PA = lParameter.PA AndAlso x.SAVE_PANODE = lParameter.PANODE).ToList
            Dim lInputParameters = Session.Context.RndvScMeCellInput.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.INPUT_PG = lParameter.PG AndAlso x.INPUT_PGNODE = lParameter.PGNODE AndAlso x.INPUT_PA = lParameter.PA AndAlso x.INPUT_PANODE = lParameter.PANODE).ToList
            Dim lSpa = Session.Context.RndvScPaSpa.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE AndAlso x.PA = lParameter.PA AndAlso x.PANODE = lParameter.PANODE).ToList
            Dim lSpb = Session.Context.RndvScPaSpb.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE AndAlso x.PA = lParameter.PA AndAlso x.PANODE = lParameter.PANODE).ToList
            Dim lSpc = Session.Context.RndvScPaSpc.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE AndAlso x.PA = lParameter.PA AndAlso x.PANODE = lParameter.PANODE).ToList
            Dim lChDp = Session.Context.RndvChDpPa.Local.Where(Function(x) x.SC = lParameter.SC AndAlso x.PG = lParameter.PG AndAlso x.PGNODE = lParameter.PGNODE AndAlso x.PA = lParameter.PA AndAlso x.PANODE = lParameter.PANODE).ToList


            ' Authorizations are renumbered only when IsAdded accepts them, while every other
            ' collection is renumbered whatever its state.
            For Each lParameterAuthorization In lParameterAuthorizations.Where(AddressOf IsAdded)
                lParameterAuthorization.PANODE = lNewNodeNr
            Next

            ' Cell outputs point to the parameter through their SAVE_ fields, and cell inputs
            ' through their INPUT_ fields.
            For Each lResultCellOutput In lResultsCellOutputs
                lResultCellOutput.SAVE_PANODE = lNewNodeNr
            Next

            For Each lSpreadSheetCellOutput In lSpreadSheetCellOutputs
                lSpreadSheetCellOutput.SAVE_PANODE = lNewNodeNr
            Next

            For Each lInputParameter In lInputParameters
                lInputParameter.INPUT_PANODE = lNewNodeNr
            Next

            For Each lSpaRecord In lSpa
                lSpaRecord.PANODE = lNewNodeNr
            Next

            For Each lSpbRecord In lSpb
                lSpbRecord.PANODE = lNewNodeNr
            Next

            For Each lSpcRecord In lSpc
                lSpcRecord.PANODE = lNewNodeNr
            Next

            For Each lChDipRecord In lChDp
                lChDipRecord.PANODE = lNewNodeNr
            Next
        End If
    End Sub

    ''' <summary>
    ''' A stub with NodeNumber 0 is paired with a new, unattached RndvScPa. A stub with a nonzero
    ''' node is included only if its entity is already in the Added state, for example one added
    ''' earlier in this session but not saved. Stubs whose entity is unchanged, modified or not
    ''' found are left out.
    ''' </summary>
    Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of ParameterStub)) As List(Of StubEntityPair(Of IHasNodeNumber))

        Dim lResult = New List(Of StubEntityPair(Of IHasNodeNumber))

        For Each lStub In aStubs

            If lStub.NodeNumber = 0 Then 'New item
                lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = New RndvScPa})
            Else
                ' DbSet.Find looks at tracked entities before it queries the database. The
                ' argument order SampleId, ParameterGroup, ParameterGroupNode, Parameter,
                ' ParameterNode must follow the entity's key order.
                Dim lEntity = Session.Context.RndvScPa.Find(lStub.SampleId, lStub.ParameterGroup, lStub.ParameterGroupNode, lStub.Parameter, lStub.ParameterNode)

                If lEntity IsNot Nothing AndAlso Session.Context.Entry(lEntity).State = EntityState.Added Then
                    lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = lEntity})
                End If
            End If

        Next

        Return lResult

    End Function


    Protected Overrides Sub CheckVersion(aStubToCheck As ParameterStub)
        ' The version check is done by the shared CheckParameterVersion helper.
        CheckParameterVersion(aStubToCheck)
    End Sub


    Protected Overrides Function GetAuthorization(aStubToAuthorize As ParameterStub, Optional ByVal aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
        ' The parameter's authorization comes from the session's authorizer, and aGetFromParent is
        ' passed on unchanged.
        Return Session.Authorizer.GetParameterAuthorization(aStubToAuthorize, aGetFromParent)
    End Function

    Protected Overrides Sub ValidateValues(aStubToValidate As ParameterStub)
        ' The values are checked by the shared ValidateParameterValues helper.
        ValidateParameterValues(aStubToValidate)
    End Sub


    #End Region

End Class
End Namespace
