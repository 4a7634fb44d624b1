' Declares version validators for the RndvAu, RndvIe, RndvIp, RndvMt and RndvPp entities as
' private nested classes of ObjectVersionValidator, each built on VersionValidatorBase. Each
' constructor hands the session straight to the base class. The validators here keep no fields of
' their own. Three overridden flags tell the base class which kinds of id a validator accepts. The
' Ie, Ip and Mt validators also turn a decimal id into an expression tree that matches their
' entity's key column.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq.Expressions
Imports LorriVio.Logging
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Common
	Partial Public Class ObjectVersionValidator

#Region "Private Classes"

		Partial Private Class RndvAuVersionValidator
			Inherits VersionValidatorBase(Of RndvAu)

		End Class

		''' <summary>
		''' Accepts only decimal ids and matches them against the IE column.
		''' </summary>
		Private Class RndvIeVersionValidator
			Inherits VersionValidatorBase(Of RndvIe)

#Region "Constructor"

			''' <summary>
			''' The session goes directly to the base constructor, so the base class is the only
			''' place it is held.
			''' </summary>
			Public Sub New(aMSession As ISession(Of RnDConnection))
				MyBase.New(aMSession)
			End Sub

#End Region

#Region "VersionValidatorBase Members"

			''' <summary>
			''' RndvIe ids cannot be given as strings; only the decimal flag below is true.
			''' </summary>
			Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
				Get
					Return True
				End Get
			End Property

			Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			''' <summary>
			''' Returned as an expression tree rather than a compiled delegate, so a query provider
			''' can translate it. For example, aId = 42 selects rows whose IE equals 42.
			''' </summary>
			Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvIe, Boolean))
				Return Function(x) x.IE = aId
			End Function

#End Region

		End Class

		''' <summary>
		''' Same shape as the Ie validator, but the key is the IP column.
		''' </summary>
		Private Class RndvIpVersionValidator
			Inherits VersionValidatorBase(Of RndvIp)

#Region "Constructor"

			Public Sub New(aMSession As ISession(Of RnDConnection))
				MyBase.New(aMSession)
			End Sub

#End Region

#Region "VersionValidatorBase Members"

			Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
				Get
					Return True
				End Get
			End Property

			Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			''' <summary>
			''' For example, aId = 7 matches rows where IP = 7.
			''' </summary>
			Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvIp, Boolean))
				Return Function(x) x.IP = aId
			End Function

#End Region

		End Class

		''' <summary>
		''' Same shape again, keyed on the MT column.
		''' </summary>
		Private Class RndvMtVersionValidator
			Inherits VersionValidatorBase(Of RndvMt)

#Region "Constructor"

			Public Sub New(aMSession As ISession(Of RnDConnection))
				MyBase.New(aMSession)
			End Sub

#End Region

#Region "VersionValidatorBase Members"

			Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
				Get
					Return True
				End Get
			End Property

			Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			''' <summary>
			''' Compares the decimal id directly with MT, with no conversion.
			''' </summary>
			Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvMt, Boolean))
				Return Function(x) x.MT = aId
			End Function

#End Region

		End Class

		Partial Private Class RndvPpVersionValidator
			Inherits VersionValidatorBase(Of RndvPp)

#Region "Constructor"

			Public Sub New(aMSession As ISession(Of RnDConnection))
				MyBase.New(aMSession)
			End Sub

#End Region

#Region "VersionValidatorBase Members"

			Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
				Get
					Return False
				End Get
			End Property

			Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
				Get
					Return True
				End Get
			End Property

			''' <summary>
			''' RndvPp is the only validator here that accepts context-based ids as well as decimal
			''' ones.
			''' </summary>
			Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
				Get
					Return True
				End Get
			End Property

#End Region

		End Class

#End Region

	End Class
End Namespace
