Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace LifecycleManagement

    ''' <summary>
    ''' One lifecycle transition as the lifecycle manager evaluates it: the transition row and the
    ''' names of the custom actions that run when it is taken.
    ''' </summary>
    Public Class StatusTransition
        Inherits SessionObject

        Private ReadOnly mEntity As RndvLcTr
        Private mActions As List(Of String)

        Public Sub New(aSession As ISession(Of RnDConnection), aEntity As RndvLcTr)
            MyBase.New(aSession)
            mEntity = aEntity
        End Sub

        Public ReadOnly Property Entity As RndvLcTr
            Get
                Return mEntity
            End Get
        End Property

        ''' <summary>
        ''' The action function names of the transition in their SEQ order, read once through the
        ''' session's context (the transition row itself may come from the shared cache).
        ''' </summary>
        Public ReadOnly Property Actions As List(Of String)
            Get
                If mActions Is Nothing Then
                    Dim lLc = mEntity.LC, lVersion = mEntity.VERSION, lSsFrom = mEntity.SS_FROM, lSsTo = mEntity.SS_TO, lTrNo = mEntity.TR_NO
                    mActions = Session.Context.RndvLcAf.
                        Where(Function(x) x.LC = lLc AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lSsFrom AndAlso
                                          x.SS_TO = lSsTo AndAlso x.TR_NO = lTrNo).
                        OrderBy(Function(x) x.SEQ).
                        Select(Function(x) x.AF).
                        ToList()
                End If
                Return mActions
            End Get
        End Property

    End Class

End Namespace
