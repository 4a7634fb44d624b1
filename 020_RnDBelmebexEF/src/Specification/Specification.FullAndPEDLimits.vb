' Builds the full specification view and keeps a revision's planned effective date (PED) between
' those of its neighbouring revisions. GetFull maps the header, then adds PED bounds only when the
' lifecycle status is pre-active, along with access rights, attributes and, for a stored
' specification, its material and plants. GetPEDLimits reads the effective dates of revisions one
' below and one above. SetPEDLimits clamps that window to the client's current day for display.
' ValidatePEDLimits checks a changed date against the unclamped window.
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Infocards
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utils.DB.ConnectionManager
Imports RnD.BusinessLayer.EF.Utils.DateTimeUtils
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Model.Enums
Imports RnD.Common
Imports RnD.Belmebex.EF.Material

Namespace Specification

    Partial Public Class Specification
        Inherits BusinessObject
        Implements ISpecification

        ''' <summary>
        ''' A new specification skips the context lookup, so Material and Plants stay unset and
        ''' InfoCards stays empty.
        ''' </summary>
        Public Function GetFull(aSpecId As Decimal, aVersion As Decimal, Optional aIsNewSpec As Boolean = False) As SpecificationFullDTO Implements ISpecification.GetFull
            Dim lSpHeader = Me.GetHeader(aSpecId, aVersion)
            Dim lResult As SpecificationFullDTO = Me.Assembler.Map(lSpHeader)
            lResult.PreActiveStatus = Me.IsPreActiveStatus(lResult.LifeCycle, lResult.LifeCycleVersion, lResult.Status)
            If lResult.PreActiveStatus Then
                Me.SetPEDLimits(lResult)
            End If
            lResult.AccessRights = Me.AccessRights.GetHeaders(lSpHeader.ID.Value, lSpHeader.Version.Value).ToList()
            lResult.Attributes = Me.Attributes.GetHeaders(lSpHeader.ID, lSpHeader.Version)

            lResult.InfoCards = New List(Of InfoCardFullDTO)
            If Not aIsNewSpec Then
                ' The context row must match the header's own context; a missing row is a business
                ' error rather than an empty material.
                Dim lMasterCtx = Me.Session.Context.RndvSpContext.FirstOrDefault(Function(spcontext) spcontext.SP = aSpecId AndAlso spcontext.SP_VERSION = aVersion AndAlso spcontext.CONTEXT = lSpHeader.Context)
                If (lMasterCtx Is Nothing) Then
                    Throw New BusinessException(GetTranslatedException("SpecificationContext"))
                End If

                lResult.Material = Me.Material.GetHeader(lMasterCtx.MA)
                lResult.Plants = Me.Material.GetMaterialPlants(lMasterCtx.RndvMaterial, True)

            End If

            Return lResult
        End Function

        Private Function GetPEDLimits(aSpecId As Decimal, aSpecRev As Decimal) As PEDLimits
            ' Only the immediately adjacent revisions bound the window. A missing neighbour leaves
            ' that side open (Nothing). ToDictionary throws if two rows share a version.
            Dim lMinRev = aSpecRev - 1
            Dim lMaxRev = aSpecRev + 1

            Dim lResult As New PEDLimits
            Dim lAccRecs = (From x In Me.Session.Context.RndvSp
                            Where x.SP = aSpecId AndAlso (x.SP_VERSION = lMinRev OrElse x.SP_VERSION = lMaxRev)
                            Select New With {Key .REV = x.SP_VERSION, Key .PED = x.EFFECTIVE_FROM}).
                            ToDictionary(Function(x) x.REV, Function(x) x.PED)

            lResult.MinPEDOffset = If(lAccRecs.ContainsKey(lMinRev), lAccRecs(lMinRev), Nothing)
            lResult.MaxPEDOffset = If(lAccRecs.ContainsKey(lMaxRev), lAccRecs(lMaxRev), Nothing)
            If lResult.MinPEDOffset IsNot Nothing Then
                ' The lower bound is the previous revision's calendar day plus PED_MIN_TIME. The
                ' rebuilt offset keeps that row's original UTC offset.
                lResult.MinPED = lResult.MinPEDOffset.Value.Date.Add(PED_MIN_TIME)
                lResult.MinPEDOffset = New DateTimeOffset(lResult.MinPED, lResult.MinPEDOffset.Value.Offset)
            End If
            If lResult.MaxPEDOffset IsNot Nothing Then
                ' Subtracting one tick from the next revision's date gives the last tick of the
                ' day before it. For example, a next PED on day D at any hour gives an upper bound
                ' just before midnight starting D.
                lResult.MaxPED = lResult.MaxPEDOffset.Value.Date.Subtract(TIMESPAN_1_TICK)
                lResult.MaxPEDOffset = New DateTimeOffset(lResult.MaxPED, lResult.MaxPEDOffset.Value.Offset)
            End If

            Return lResult
        End Function

        Private Sub SetPEDLimits(aSpec As SpecificationFullDTO)
            Dim lTimeZoneNow = Me.TimeZone.ClientTimeZoneNow()
            Dim lDtNow = lTimeZoneNow.Date
            Dim lOffsetNow = lTimeZoneNow.Offset

            Dim lPEDLimits = Me.GetPEDLimits(aSpec.ID, aSpec.Version)

            ' The null-conditional makes the test Nothing when there is no lower bound, so a
            ' missing bound and one not later than today's midnight are both replaced by today
            ' plus PED_MIN_TIME. After this, MinPED always has a value.
            If Not True.Equals(lPEDLimits.MinPED?.CompareTo(lDtNow).Equals(1)) Then
                lPEDLimits.MinPED = lDtNow.Add(PED_MIN_TIME)
            End If

            ' If the next revision's bound falls before the clamped low, the window collapses onto
            ' the specification's own PED day. This requires EffectiveFrom to be set.
            If True.Equals(lPEDLimits.MaxPED?.CompareTo(lPEDLimits.MinPED.Value).Equals(-1)) Then
                lPEDLimits.MinPED = aSpec.EffectiveFrom.Value.Date
                lPEDLimits.MaxPED = lPEDLimits.MinPED.Value.Add(PED_MIN_TIME - TIMESPAN_1_TICK)
                lPEDLimits.MaxPEDOffset = New DateTimeOffset(lPEDLimits.MaxPED, lOffsetNow)
            End If

            aSpec.PEDLow = New DateTimeOffset(lPEDLimits.MinPED, lOffsetNow)
            ' A Nothing PEDHigh means no upper bound.
            aSpec.PEDHigh = lPEDLimits.MaxPEDOffset

        End Sub

        Public Sub ValidatePEDLimits(aSpec As SpecificationFullDTO, aRndvSp As RndvSp) Implements ISpecification.ValidatePEDLimits
            If aSpec.EffectiveFrom Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoValueForPED")))
            End If

            ' An unchanged date is accepted without checking limits, even if it now lies outside
            ' them.
            If aRndvSp.EFFECTIVE_FROM.Equals(aSpec.EffectiveFrom) Then
                'NOTHING TO DO
                Return
            End If

            ' Comparison is done in UTC against the neighbour bounds only, not against the
            ' today-based clamp used by SetPEDLimits.
            Dim lPED = aSpec.EffectiveFrom.Value.UtcDateTime
            Dim lPEDLimits = Me.GetPEDLimits(aSpec.ID, aSpec.Version)
            If (lPEDLimits.MinPEDOffset IsNot Nothing AndAlso lPED < lPEDLimits.MinPEDOffset.Value.UtcDateTime) OrElse
                    (lPEDLimits.MaxPEDOffset IsNot Nothing AndAlso lPED > lPEDLimits.MaxPEDOffset.Value.UtcDateTime) Then
                Throw New BusinessException(String.Format(GetTranslatedException("PEDOutsideLimits")))
            End If
        End Sub

        Private Function IsPreActiveStatus(aLcId As Decimal?, aLcVersion As Decimal?, aStatus As Decimal?) As Boolean
            ' Any missing lifecycle, version or status counts as not pre-active, so GetFull then
            ' sets no PED bounds.
            If aLcId Is Nothing OrElse aLcVersion Is Nothing OrElse aStatus Is Nothing Then
                Return False
            End If

            Dim lPreActiveStatuses As New List(Of Decimal?)
            GetStatusesBeforeTheActive(aLcId.Value, aLcVersion.Value, lPreActiveStatuses)

            Return lPreActiveStatuses.Contains(aStatus.Value)

        End Function

    End Class

End Namespace
