' Reads one parameter definition from a parameter profile as a full data object, including its
' attributes and specs. The profile is resolved to its active version and loaded first. Its
' parameter rows are then scanned for the requested sequence number. The matching row's attributes
' and specs come from two helper business objects. Both helpers are created lazily on this
' object's session, so all reads go through the same session.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Converters
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Attributes

Namespace ParameterProfile


    Public Class ParameterProfileParameterDefinition
        Inherits BusinessObject
        Implements IParameterProfileParameterDefinition


        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


        ''' <summary>
        ''' Returns the first parameter row whose mapped Sequence equals aSeq. If no row matches, it
        ''' returns a new, unfilled DTO rather than Nothing, so callers cannot test the result for
        ''' Nothing to detect a miss. A missing profile raises a BusinessException from
        ''' GetParameterProfile.
        ''' </summary>
        Friend Function GetFull(aParameterProfileId As Decimal, aParameterProfileVersion As Decimal, aContext As Decimal,
                                aKey1 As String, aKey2 As String, aKey3 As String,
                                aKey4 As String, aKey5 As String, aSeq As Decimal) As ParameterProfileParameterDefinitionFullDTO Implements IParameterProfileParameterDefinition.GetFull
            Dim lResult As New ParameterProfileParameterDefinitionFullDTO

            Dim lPPPrEF As RndvPp = GetParameterProfile(aParameterProfileId, aParameterProfileVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)
            For Each lRndvPpPr As RndvPpPr In lPPPrEF.RndvPpPr
                Dim lParameterProfileParameterHeaderSF As New ParameterProfileParameterDefinitionFullDTO

                ' Each row is mapped before its sequence is checked, because Sequence is only read
                ' from the mapped DTO.
                Map(lRndvPpPr, lParameterProfileParameterHeaderSF)
                If lParameterProfileParameterHeaderSF.Sequence <> aSeq Then Continue For

                ' The attribute lookup is keyed by the profile keys plus the row's PR, its
                ' PR_Version converted to a non-nullable Decimal, and its Sequence.
                lParameterProfileParameterHeaderSF.Attributes = ParameterProfileParameterDefinitionAttributes.GetHeaders(aParameterProfileId, aParameterProfileVersion, aContext,
                                                                                                aKey1, aKey2, aKey3, aKey4, aKey5,
                                                                                                lParameterProfileParameterHeaderSF.PR,
                                                                                                DecimalConverter.ToNotNullable(lParameterProfileParameterHeaderSF.PR_Version),
                                                                                                lParameterProfileParameterHeaderSF.Sequence)

                ' Unlike the attribute lookup, the spec lookup passes no PR version, only the
                ' profile keys, PR and Sequence.
                lParameterProfileParameterHeaderSF.Specs = ParameterProfileParameterDefinitionSpecs.GetHeaders(aParameterProfileId, aParameterProfileVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5, lParameterProfileParameterHeaderSF.PR,
                                                                                    lParameterProfileParameterHeaderSF.Sequence)
                lResult = lParameterProfileParameterHeaderSF
                ' Leaving the loop here means any later rows with the same sequence are ignored.
                Exit For
            Next


            Return lResult
        End Function


        Private Function GetParameterProfile(aParameterProfileId As Decimal, aVersion As Decimal, aContext As Decimal,
                                 aKey1 As String, aKey2 As String, aKey3 As String,
                                 aKey4 As String, aKey5 As String) As RndvPp

            ' The requested version goes through VersionValidator, so the lookup below may use a
            ' different version from aVersion.
            Dim lParameterProfileVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvPp)(aParameterProfileId, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)
            Dim lResult As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, lParameterProfileVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)

            ' A null result means no profile row matched the resolved version and keys. The error
            ' message is formatted with the requested version and the five keys, not the profile
            ' id or context.
            If lResult Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileWithKeys"), aVersion, aKey1, aKey2, aKey3, aKey4, aKey5))
            End If

            Return lResult
        End Function


#Region "Embedded business objects"

        Private mParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
        Private ReadOnly Property ParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
            Get
                ' The helper is created on first use and then reused, so repeated GetFull calls
                ' share one instance bound to the same Session.
                If mParameterProfileParameterDefinitionAttributes Is Nothing Then mParameterProfileParameterDefinitionAttributes = New ParameterProfileParameterDefinitionAttributes(Session)
                Return mParameterProfileParameterDefinitionAttributes
            End Get
        End Property

        Private mParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
        Private ReadOnly Property ParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
            Get
                If mParameterProfileParameterDefinitionSpecs Is Nothing Then mParameterProfileParameterDefinitionSpecs = New ParameterProfileParameterDefinitionSpecs(Session)
                Return mParameterProfileParameterDefinitionSpecs
            End Get
        End Property

#End Region

    End Class

End Namespace
