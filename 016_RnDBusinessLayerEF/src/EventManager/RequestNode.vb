' Decides which event nodes belong under a request node in the event tree. On the first
' TryAddChild call it loads the ids of the samples linked to this request, then accepts samples
' and sample children that match those ids. Accepted nodes go through Insert; rejected ones return
' False.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity
Imports RnD.Common.Extensions
Imports RnD.Common.Model

Namespace EventManager
	Public Class RequestNode
		Inherits DomainObjectNode

#Region " Variables "

		''' <summary>
		''' Sample ids linked to this request. Nothing until the first TryAddChild loads it, then
		''' reused, so links added later are not seen.
		''' </summary>
		Private mScIds As List(Of Decimal)

		''' <summary>
		''' Name of the primary key that holds the sample id on child nodes.
		''' </summary>
		Private Shared ReadOnly mScKey As String = "SC"

#End Region

#Region " Constructors "

		Public Sub New(ByVal aNodeData As EventData)
			MyBase.New(aNodeData)
		End Sub

#End Region

		Private Sub InitChildIds(ByVal aSession As ISession(Of RnDConnection))
			Dim lRqId = ObjectId.Value
			' Takes every SC value from RndvRqSc rows whose RQ equals this node's id.
			Me.mScIds = (From x In aSession.Context.RndvRqSc Where x.RQ = lRqId Select x.SC).ToList
		End Sub

#Region " Overrides "

		Protected Overrides Function TryAddChild(ByVal aInsertValue As DomainObjectNode, aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)) As Boolean

			If Me.mScIds Is Nothing Then
				InitChildIds(aSession)
			End If

			Select Case aInsertValue.ObjectType
				Case ObjectType.RequestSample
					Return False 'continue, currently all joins are handled at once
				Case ObjectType.Sample
					Return TryAddSample(aInsertValue, aSession)
				Case Else
					Return TryAddSampleChild(aInsertValue, aSession)
			End Select

		End Function

		Private Function TryAddSample(ByVal aInsertValue As DomainObjectNode, aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)) As Boolean
			' A sample without an id passes when ContainsPrimaryKeys accepts it. One with an id
			' passes only if that id is in mScIds.
			If (aInsertValue.ObjectId Is Nothing AndAlso ContainsPrimaryKeys(aInsertValue)) OrElse _
				(aInsertValue.ObjectId IsNot Nothing AndAlso mScIds.IndexOf(aInsertValue.ObjectId.Value) > -1) Then
				Insert(aInsertValue, aSession)
				Return True
			End If
			Return False
		End Function

		Private Function TryAddSampleChild(ByVal aInsertValue As DomainObjectNode, ByVal aSession As ISession(Of RnDConnection)) As Boolean
			' Children without an SC key are rejected. For example, SC 5 is accepted only when 5
			' is linked to this request.
			Dim lScId As PrimaryKey = aInsertValue.ObjectIds.FirstOrDefault(Function(x) x.Name.Equals(mScKey))
			If lScId IsNot Nothing AndAlso mScIds.IndexOf(DirectCast(lScId.Value, Decimal)) > -1 Then
				Insert(aInsertValue, aSession)
				Return True
			End If
			Return False
		End Function

#End Region

	End Class
End Namespace
