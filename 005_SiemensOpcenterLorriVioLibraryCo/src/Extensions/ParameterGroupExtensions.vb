#Region "Imports"

Imports RnD.Model
Imports RnD.Model.EF
Imports System.Data.Entity
Imports RnD.API

#End Region

Namespace Extensions
	''' <summary>
	''' Parameter group related extension methods
	''' </summary>
	Public Module ParameterGroupExtensions

		''' <summary>
		''' Adds a new attribute to the provided parameter group
		''' </summary>
		<System.Runtime.CompilerServices.Extension>
		Public Sub AddAttribute(aParameterGroup As IParameterGroup, aAttributeDefinition As RndvAu, aValue As String, aDatabaseContext As RnDConnection)
			Dim lAu As List(Of RndvScPgAu) = aDatabaseContext.RndvScPgAu.Where(Function(aPgAu) aPgAu.SC = aParameterGroup.Sample.Value AndAlso aPgAu.PG = aParameterGroup.ParameterGroup.Value AndAlso aPgAu.PGNODE = aParameterGroup.ParameterGroupNode.Value).ToList()

			' Pending additions are only in Local and not returned by the query, so several calls
			' before saving still get distinct AUSEQ values. For example, a saved maximum of 3
			' plus a pending 4 gives 5.
			lAu.AddRange(aDatabaseContext.RndvScPgAu.Local.Where(Function(au) au.SC = aParameterGroup.Sample.Value AndAlso au.PG = aParameterGroup.ParameterGroup.Value AndAlso au.PGNODE = aParameterGroup.ParameterGroupNode.Value).ToList())
			' Get the maximum existing AUSEQ, so we can create a new attribute with the next AUSEQ value
			Dim lNextId As Decimal = -1
			If (Not lAu.Any()) Then
				' A parameter group without attributes starts at 1.
				lNextId = 1
			Else
				lNextId = lAu.Max(Function(aPgAu As RndvScPgAu) aPgAu.AUSEQ) + 1
			End If
			Dim lPgAu As RndvScPgAu = New RndvScPgAu() With {.SC = aParameterGroup.Sample.Value, .PG = aParameterGroup.ParameterGroup.Value, .PGNODE = aParameterGroup.ParameterGroupNode.Value, .AUSEQ = lNextId, .AU = aAttributeDefinition.AU, .AU_VERSION = aAttributeDefinition.VERSION, .VALUE = aValue}
			' The attribute is only tracked here; the caller has to save the context.
			aDatabaseContext.RndvScPgAu.Add(lPgAu)
		End Sub

		<System.Runtime.CompilerServices.Extension>
		Public Sub ForceProperAccessRights(aPg As IParameterGroup, aApi As IAPI, aDatabaseContext As RnDConnection, aContext As ICustomContext)
			' Update the access rights of the parameter group
			aApi.EvaluateLifecycle(aPg, aContext.Event)
			Dim lUps As List(Of IUserProfile) = aApi.UserProfile.GetUserProfiles()
			' ToList runs the query before matching against the in-memory profile list. Profile
			' rows whose UP matches no user profile are skipped.
			Dim lNewAccessRights As List(Of IAccessRight) = aDatabaseContext.RndvPpAc.Where(Function(lPpAc) lPpAc.PP = aPg.ParameterGroup AndAlso lPpAc.VERSION = aPg.ParameterProfileVersion).Select(Function(lPpAc) lPpAc).ToList().Select(Function(lPpAc) New With {Key .lPpAc = lPpAc, Key .lUp = lUps.SingleOrDefault(Function(aUp) aUp.UserProfileId = lPpAc.UP)}).Where(Function(o) Not (o.lUp Is Nothing)).Select(Function(o) aApi.GetAccesRightInstance(o.lUp, o.lPpAc.AR)).ToList()
			aApi.UpdateAccessRight(aPg, lNewAccessRights)
			' Update the parameters of the parameter group
			If (Not (aPg.Parameters) Is Nothing) Then
				' Parameters get the same recomputation after the group.
				For Each lParam As IParameter In aPg.Parameters
					lParam.ForceProperAccessRights(aApi, aDatabaseContext, aContext)
				Next lParam
			End If
		End Sub

		''' <summary>
		''' The parameter's counterpart of the group's: its access rights are recomputed from those of
		''' its parameter definition, in the version the parameter uses.
		''' </summary>
		<System.Runtime.CompilerServices.Extension>
		Public Sub ForceProperAccessRights(aPa As IParameter, aApi As IAPI, aDatabaseContext As RnDConnection, aContext As ICustomContext)
			aApi.EvaluateLifecycle(aPa, aContext.Event)
			Dim lUps As List(Of IUserProfile) = aApi.UserProfile.GetUserProfiles()
			Dim lNewAccessRights As List(Of IAccessRight) = aDatabaseContext.RndvPrAc.Where(Function(lPrAc) lPrAc.PR = aPa.Parameter AndAlso lPrAc.VERSION = aPa.Version).Select(Function(lPrAc) lPrAc).ToList().Select(Function(lPrAc) New With {Key .lPrAc = lPrAc, Key .lUp = lUps.SingleOrDefault(Function(aUp) aUp.UserProfileId = lPrAc.UP)}).Where(Function(o) Not (o.lUp Is Nothing)).Select(Function(o) aApi.GetAccesRightInstance(o.lUp, o.lPrAc.AccessRight)).ToList()
			aApi.UpdateAccessRight(aPa, lNewAccessRights)
		End Sub

	End Module
End Namespace
