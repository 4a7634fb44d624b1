' Resolves the starting specification and bill-of-material header for a regulatory explosion, and
' collects a specification's info fields with their info-profile attributes.
' FindRegulatoryExplosionRoot looks for a BOM header on the requested specification first. When
' none exists and the specification has a context, it falls back to another specification of the
' same material, chosen by context and effective date. Map then turns the pair into DTOs through
' assemblers that are created on first use and reused by every later call on the same instance.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.InfoProfile
Imports RnD.BusinessLayer.EF.Obsolete
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Customizations
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Belmebex
Imports LorriVio.Logger

Namespace Specification
Public Class RegulatoryExplosionConfigurationBase : Inherits BusinessObject

    ''' <summary>
    ''' Preference type and name read through GetPreferenceDecimalValue only on the fallback path,
    ''' to choose which context value to accept when no context-free sibling specification exists.
    ''' </summary>
    Private Const REGULATORY_PRODUCT_CONTEXT_PREF_TYPE As String = "us"
    Private Const REGULATORY_PRODUCT_CONTEXT_PREF_NAME As String = "RegProductContext"

    Private mInfoProfileInfoFieldAttributes As InfoProfileInfoFieldAttributes
    Private mInfoFieldAssembler As SpecificationInfoFieldAssembler
    Private mSpecificationAssembler As SpecificationAssembler
    Private mBillofMaterialAssembler As BillOfMaterialAssembler

    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' A missing specification or a missing specification type yields False instead of an
    ''' exception, so callers can use this as a plain filter.
    ''' </summary>
    Public Function IsRelevantToRegulatoryRollUp(aSP As Decimal, aVersion As Decimal) As Boolean
        'Check if SPST.RELEVANT_TO_REG_ROLLUP = 1
        Dim sp = Session.Context.RndvSp.FindFast(Session.Context, aSP, aVersion)
        If sp IsNot Nothing AndAlso sp.RndvStype IsNot Nothing Then
            Return sp.RndvStype.RELEVANT_TO_REG_ROLLUP = NullableBool.True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The constructor creates empty DTOs because Map fills BillofMaterialHeader in place. Map
    ''' replaces SpecificationHeader with the assembler's result.
    ''' </summary>
    Friend Class RegulatoryExplosionRoot
        Public Sub New()
            SpecificationHeader = New SpecificationHeaderDTO
            BillofMaterialHeader = New BillOfMaterialHeaderDTO
        End Sub

        Public Property SpecificationHeader As SpecificationHeaderDTO
        Public Property BillofMaterialHeader As BillOfMaterialHeaderDTO

    End Class

    ''' <summary>
    ''' aCalculationDate is only needed when the specification has no BOM header of its own, so
    ''' callers on the direct path may omit it.
    ''' </summary>
    Friend Function FindRegulatoryExplosionRoot(aSP As Decimal, aVersion As Decimal, Optional aCalculationDate As Nullable(Of DateTimeOffset) = Nothing) As RegulatoryExplosionRoot
        Dim sp = Session.Context.RndvSp.FindFast(Session.Context, aSP, aVersion)
        If sp Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("SpecificationIdVersionNotFound"), aSP, aVersion))
        End If

        ' When several alternatives exist, the one with the lowest ALTERNATIVE wins; for example,
        ' with alternatives 2 and 1, alternative 1 is used.
        Dim header = (From x In Session.Context.RndvBomHeader
                      Where x.SP = aSP AndAlso x.SP_VERSION = aVersion
                      Order By x.ALTERNATIVE
                      ).FirstOrDefault
        If header IsNot Nothing Then
            Return Map(sp, header)
        ElseIf sp.CONTEXT > 0 Then
            'Find spec matching same material
            Dim contextSpList As List(Of RndvSp) = (From x In Session.Context.RndvSp
                      Where x.SP_VALUE = sp.SP_VALUE AndAlso x.SP <> aSP AndAlso x.RndvSs IsNot Nothing AndAlso x.RndvSs.HISTORIC <> NullableBool.True
                      ).ToList
            ' Candidates share the material (SP_VALUE), have a different SP number, and must have
            ' a status that is not flagged historic. Rows with no status are excluded.
            If Not contextSpList.Any Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoSpecificationWithMaterial"), sp.SP_VALUE))
            End If
            ' Siblings with no context (null or 0) take priority, and the preference is consulted
            ' only when none of them exist.
            Dim contextSpWithPreferedContext = contextSpList.Where(Function(x) Not x.CONTEXT.HasValue OrElse x.CONTEXT.Value = 0).ToList
            If contextSpWithPreferedContext.Any Then
                contextSpList = contextSpWithPreferedContext
            Else
                'Find spec matching the preference setting
                'Try to find the defined preference value
                Dim prefValue As Decimal
                ' A missing preference row or a non-numeric value is rethrown with a message
                ' naming both the material and the preference, keeping the original as the inner
                ' exception.
                Try
                    prefValue = GetPreferenceDecimalValue(REGULATORY_PRODUCT_CONTEXT_PREF_TYPE, REGULATORY_PRODUCT_CONTEXT_PREF_NAME)
                Catch ex As Exception
                    Throw New BusinessException(String.Format(GetTranslatedException("NoSpecificationWithMaterialWithoutContext"), sp.SP_VALUE) & " " & String.Format(GetTranslatedException("ErrorWhileGettingPreference"), REGULATORY_PRODUCT_CONTEXT_PREF_NAME), ex)
                End Try

                ' Keeps only siblings whose CONTEXT equals the preference value exactly.
                contextSpList = contextSpList.Where(Function(x) x.CONTEXT.HasValue AndAlso x.CONTEXT.Value = prefValue).ToList
                If Not contextSpList.Any Then
                    Throw New BusinessException(String.Format(GetTranslatedException("NoSpecWithMaterialAndContextPrefFound"), sp.SP_VALUE, REGULATORY_PRODUCT_CONTEXT_PREF_NAME))
                End If
            End If
            ' The date is checked only here, after candidate filtering, so a missing date fails
            ' only on the fallback path.
            If Not aCalculationDate.HasValue Then
                Throw New BusinessException(GetTranslatedException("CalculationDateNotSet"))
            End If
            'Find active or in formulation sp matching the calculation date
            Dim targetSp = (From x In contextSpList
                            Where x.EFFECTIVE_FROM.HasValue AndAlso (x.EFFECTIVE_FROM.Value.UtcDateTime <= aCalculationDate.Value.UtcDateTime)
                            Order By x.EFFECTIVE_FROM.Value.UtcDateTime Descending
                            ).FirstOrDefault
            ' The target is the candidate with the latest EFFECTIVE_FROM at or before the
            ' calculation date, compared in UTC. Candidates effective from days 10 and 20 with a
            ' calculation on day 15 give the day-10 one. Candidates without EFFECTIVE_FROM never
            ' qualify.
            If targetSp Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoActiveOrDevSpecUpToCalcDate"), sp.SP_VALUE))
            End If

            ' The chosen sibling must have its own header, again taking the lowest alternative;
            ' there is no further fallback.
            header = (From x In Session.Context.RndvBomHeader
                      Where x.SP = targetSp.SP AndAlso x.SP_VERSION = targetSp.SP_VERSION
                      Order By x.ALTERNATIVE
                      ).FirstOrDefault
            If header Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("BomHeaderNotFound"), targetSp.SP_VALUE, targetSp.DESCRIPTION, targetSp.SP, targetSp.SP_VERSION))
            End If
            Return Map(targetSp, header)
        Else
            ' Reached when there is no BOM header and CONTEXT is null, zero or negative, because a
            ' null comparison counts as false in the If.
            Throw New BusinessException(String.Format(GetTranslatedException("NoBomHeaderNoContext"), sp.SP_VALUE, sp.DESCRIPTION, sp.SP, sp.SP_VERSION))
        End If
    End Function

    ''' <summary>
    ''' ContextDescription stays Nothing when the specification has no context row.
    ''' </summary>
    Friend Function Map(ByVal aRndvSp As RndvSp, ByVal aRndvBomHeader As RndvBomHeader) As RegulatoryExplosionRoot
        Dim iExplosionRoot As New RegulatoryExplosionRoot With
            {
                .SpecificationHeader = SpecificationAssembler.Map(aRndvSp)
            }
        iExplosionRoot.SpecificationHeader.ContextDescription = If(aRndvSp.RndvContext IsNot Nothing, aRndvSp.RndvContext.DESCRIPTION, Nothing)
        BillofMaterialAssembler.Map(aRndvBomHeader, iExplosionRoot.BillofMaterialHeader)
        Return iExplosionRoot
    End Function

    ''' <summary>
    ''' This property and the three below each build their helper on first access and keep it in the
    ''' matching field for later calls.
    ''' </summary>
    Private ReadOnly Property InfoFieldAssembler As SpecificationInfoFieldAssembler
        Get
            If mInfoFieldAssembler Is Nothing Then
                mInfoFieldAssembler = New SpecificationInfoFieldAssembler
            End If
            Return mInfoFieldAssembler
        End Get
    End Property

    Private ReadOnly Property InfoProfileInfoFieldAttributes As InfoProfileInfoFieldAttributes
        Get
            If mInfoProfileInfoFieldAttributes Is Nothing Then
                mInfoProfileInfoFieldAttributes = New InfoProfileInfoFieldAttributes(Session)
            End If
            Return mInfoProfileInfoFieldAttributes
        End Get
    End Property

    Private ReadOnly Property BillofMaterialAssembler As BillOfMaterialAssembler
        Get
            If mBillofMaterialAssembler Is Nothing Then
                mBillofMaterialAssembler = New BillOfMaterialAssembler
            End If
            Return mBillofMaterialAssembler
        End Get
    End Property

    Private ReadOnly Property SpecificationAssembler As SpecificationAssembler
        Get
            If mSpecificationAssembler Is Nothing Then
                mSpecificationAssembler = New SpecificationAssembler
            End If
            Return mSpecificationAssembler
        End Get
    End Property

    ''' <summary>
    ''' Returns every info field of the specification version with the given display type, in query
    ''' order. Fields that have no linked info card (RndvSpIc) or no matching profile entry are
    ''' still returned, just without Attributes.
    ''' </summary>
    Friend Function GetInfoFieldsWithAttributes(ByVal aSP As Decimal, ByVal aVersion As Decimal, aDisplayType As DisplayType) As List(Of RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO)
        Dim iRawInfoFields = (From x In Session.Context.RndvSpIi
                              Where x.SP = aSP AndAlso x.SP_VERSION = aVersion AndAlso x.DSP_TP = aDisplayType).ToList
        Dim iInfoFields As New List(Of RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO)
        For Each iInfoField In iRawInfoFields
            Dim iInfoFieldDTO = InfoFieldAssembler.Map(iInfoField)

            If iInfoField.RndvSpIc IsNot Nothing Then
                Dim ieKey = New With {.IE = iInfoField.II, .VERSION = iInfoField.IE_VERSION, .IDENTIFIER = iInfoField.IDENTIFIER}
                Dim ipKey = New With {.IP = iInfoField.RndvSpIc.IC, .VERSION = iInfoField.RndvSpIc.IP_VERSION}
                ' The profile is identified by the card's IC and IP_VERSION, and the info field by
                ' II and IDENTIFIER. This runs one query per info field.
                Dim iRawProfileInfoFields = (From x In Session.Context.RndvIpIe
                                             Where x.IP = ipKey.IP AndAlso x.VERSION = ipKey.VERSION.Value _
                                         AndAlso x.IE = ieKey.IE AndAlso x.IDENTIFIER = ieKey.IDENTIFIER).ToList
                ' An IE_VERSION of -1 acts as a wildcard. For field version 3, entries with 3 or
                ' -1 both qualify, and whichever comes first in the fetched list is used.
                Dim iInfoProfileInfoField = (From x In iRawProfileInfoFields Where x.IE_VERSION.Value = ieKey.VERSION.Value OrElse x.IE_VERSION.Value = -1).FirstOrDefault
                If iInfoProfileInfoField IsNot Nothing Then
                    iInfoFieldDTO.Attributes = InfoProfileInfoFieldAttributes.GetHeaders(iInfoProfileInfoField.IP, iInfoProfileInfoField.VERSION, iInfoProfileInfoField.IE, iInfoProfileInfoField.IE_VERSION, iInfoProfileInfoField.SEQ)
                End If
            End If
            iInfoFields.Add(iInfoFieldDTO)
        Next
        Return iInfoFields
    End Function

    ''' <summary>
    ''' Takes only the first row returned. A missing row and an unparsable value raise different
    ''' BusinessExceptions, so callers can tell them apart.
    ''' </summary>
    Protected Function GetPreferenceDecimalValue(ByVal aPreferenceType As String, ByVal aPreferenceName As String) As Decimal
        Dim iRow = Session.Context.RndfGetUsPrefList(aPreferenceType, aPreferenceName).FirstOrDefault
        If iRow Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeNotFound"), aPreferenceType, aPreferenceName))
        End If
        Dim iValue As Decimal
        ' Decimal.TryParse uses the current culture, so the decimal separator in PREF_VALUE must
        ' match it.
        Dim iExists = Decimal.TryParse(iRow.PREF_VALUE, iValue)
        If Not iExists Then
            Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeFailed"), aPreferenceType, aPreferenceName))
        End If
        Return iValue
    End Function

End Class
End Namespace
