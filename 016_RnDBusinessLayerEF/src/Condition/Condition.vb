' Reads and creates condition records for the session's context. GetConditions loads every RndvCn
' row sorted by short description, maps each row to a ConditionDTO and returns the in-memory list
' as a queryable. InsertCondition takes a new identifier from the lazily created sequence
' generator and adds a row whose description and short description both come from the DTO's short
' description. The private ICondition_ methods forward the interface calls to these Friend
' members.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Condition


Namespace Condition
    Public Class Condition
        Inherits SessionObject
        Implements ICondition

        Friend ReadOnly Property SequenceGenerator As IdSequenceGenerator
            Get
                ' The generator is created on first use and then reused, so every insert from this
                ' object draws from one generator bound to the same session.
                If mIdSequenceGenerator Is Nothing Then
                    mIdSequenceGenerator = New IdSequenceGenerator(Session)
                End If
                Return mIdSequenceGenerator
            End Get
        End Property

        Private mIdSequenceGenerator As IdSequenceGenerator = Nothing

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetConditions() As IQueryable(Of ConditionDTO)
            Dim lConditions = New List(Of ConditionDTO)

            ' ToList runs the query at once, so the returned IQueryable works over the mapped
            ' objects in memory rather than over the database.
            Dim lQueryList = (From q In Session.Context.RndvCn.OrderBy(Function(RndvCn) RndvCn.SHORT_DESC).Select(Function(RndvCn) RndvCn) Select q).ToList

            For Each query In lQueryList
                Dim qDto = New ConditionDTO()
                CustomMapper.Map(query, qDto)
                lConditions.Add(qDto)
            Next

            Return lConditions.AsQueryable
        End Function

        Private Function ICondition_GetConditions() As IQueryable(Of ConditionDTO) Implements ICondition.GetConditions
            Return GetConditions()
        End Function

        Friend Function InsertCondition(aCsCn As ConditionSetConditionDTO) As Decimal
            Dim lRnDvCn As Global.RnD.Model.EF.RndvCn
            lRnDvCn = New Global.RnD.Model.EF.RndvCn() With {.CN = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvCn), .DESCRIPTION = aCsCn.ConditionShortDescription, .SHORT_DESC = aCsCn.ConditionShortDescription}

            Session.Context.RndvCn.AddFast(Session.Context, lRnDvCn)

            ' The returned CN is the value assigned from the sequence generator above, so callers
            ' get the new row's key directly from this call.
            Return lRnDvCn.CN
        End Function

        Private Function ICondition_InsertCondition(aCsCn As ConditionSetConditionDTO) As Decimal Implements ICondition.InsertCondition
            Return InsertCondition(aCsCn)
        End Function
    End Class
End Namespace
