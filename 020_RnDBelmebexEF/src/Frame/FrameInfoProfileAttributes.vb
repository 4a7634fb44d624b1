Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common.CustomMapper
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Frame
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Belmebex.EF.ModelAssemblers

Namespace Frame

  ''' <summary>
  ''' Frame - Info Profile - Attribute header business operations
  ''' </summary>
  Public Class FrameInfoProfileAttributes
    Inherits AttributeBase(Of RndvFrIpAu, RndvFrIp)
    Implements IFrameInfoProfileAttributes

    ''' <summary>
    ''' Friend constructor, so instances can only be created within this assembly.
    ''' </summary>
    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#Region "Methods - Retrieval"

    ''' <summary>
    ''' Get attribute headers related to instance FR / FR_VERSION / IP / IP_VERSION / SEQ
    ''' </summary>
    Friend Function GetHeaders(aFrameId As Decimal?,
                               aFrameVersion As Decimal?,
                               aInfoProfileId As Decimal?,
                               aInfoProfileVersion As Decimal?,
                               aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO) _
                                                                 Implements IFrameInfoProfileAttributes.GetHeaders

      Dim _rtn As IQueryable(Of AttributeDTO)

      ' The rows are materialized here, so descriptions and value lists are filled on in-memory
      ' objects.
      Dim lAttributes As List(Of AttributeDTO) = (From lUvfrau In Session.Context.RndvFrIpAu
                                                  Where lUvfrau.FR = aFrameId _
                                                  AndAlso lUvfrau.FR_VERSION = aFrameVersion _
                                                  AndAlso lUvfrau.IP = aInfoProfileId _
                                                  AndAlso lUvfrau.IP_VERSION = aInfoProfileVersion _
                                                  AndAlso lUvfrau.SEQ = aInfoProfileSequence _
                                                  Order By lUvfrau.AUSEQ).
                                                  Select(FrameInfoProfileAssembler.RndvFrIpAu_DtoCompiled).ToList

      ' Populate descriptions
      Attributes.TryPopulateDescriptions(lAttributes)

      ' Populate list of values / LOV's
      FillValueList(lAttributes.AsQueryable)

      ' Any further query composed on this result runs in memory, not against the database.
      _rtn = lAttributes.AsQueryable

      Return _rtn

    End Function

#End Region

#Region "Methods - AuditDTO Generation"

    ''' <summary>
    ''' Create UPDATED state of entity
    ''' </summary>
    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

      Dim _rtn As New AttributeAuditDetails
      ' Any other entity type yields Nothing, so Values stays unset while What is still filled.
      Dim lRndvFrIpAu As RndvFrIpAu = TryCast(aEntityObject, RndvFrIpAu)

      ' Set audit data
      If Not IsNothing(lRndvFrIpAu) Then _rtn.Values = GetAuditDetails(lRndvFrIpAu)

      ' What is set even when the cast failed.
      _rtn.What = What.CONFIG_FR_IP_ATTRIBUTE_MODIFIED.GetDescription
      Return _rtn

    End Function

    ''' <summary>
    ''' Create ADDED state of entity
    ''' </summary>
    Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

      Dim _rtn As New AttributeAuditDetails
      Dim lRndvFrIpAu As RndvFrIpAu = TryCast(aEntityObject, RndvFrIpAu)

      ' Set audit data
      If Not IsNothing(lRndvFrIpAu) Then _rtn.Values = GetAuditDetails(lRndvFrIpAu)

      _rtn.What = What.CONFIG_FR_IP_ATTRIBUTE_ADDED.GetDescription
      Return _rtn

    End Function

    ''' <summary>
    ''' Create REMOVED state of entity
    ''' </summary>
    Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

      Dim _rtn As New AttributeAuditDetails
      Dim lRndvFrIpAu As RndvFrIpAu = TryCast(aEntityObject, RndvFrIpAu)

      ' Set audit data
      If Not IsNothing(lRndvFrIpAu) Then _rtn.Values = GetAuditDetails(lRndvFrIpAu)

      _rtn.What = What.CONFIG_FR_IP_ATTRIBUTE_REMOVED.GetDescription
      Return _rtn

    End Function

#End Region

#Region "Methods - Sequence Numbering"

    ''' <summary>
    ''' Generate Next Sequence No. to use (Max Sequence No + 1)
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvFrIp) As Decimal

      Dim _rtn As Decimal
      ' The local (tracked) set is read first because added but unsaved rows are not returned by a
      ' database query. Without it, two additions in one session would get the same number.
      ' IP_VERSION is not filtered, so numbering runs across all profile versions under the same
      ' FR, FR_VERSION, IP and SEQ.
      Dim lSameIp As List(Of RndvFrIpAu) = (From aX In Session.Context.RndvFrIpAu.Local
                                            Where aX.FR = aParentInstance.FR _
                                            AndAlso aX.FR_VERSION = aParentInstance.FR_VERSION _
                                            AndAlso aX.IP = aParentInstance.IP _
                                            AndAlso aX.SEQ = aParentInstance.SEQ).ToList

      ' NOTE: Default to 1 here for setting up new/starter information sets.
      'NOTE: No guarantee of data that no holes exist in numbering (i.e. no large problem if a number in sequence is skipped i.e. 1, 2, 3, 5, 6 etc.).
      '      Audit table purpose allow to trace sequence of changes. Larger problem/confusion if NOT unique.

      ' Need to merge any in-memory objects with source DB data. Could easily lead to duplicated sequence numbers 
      ' within an ADO.Net Session
      lSameIp.AddRange(Session.Context.RndvFrIpAu.Where(Function(aX) aX.FR = aParentInstance.FR _
                                                                     AndAlso aX.FR_VERSION = aParentInstance.FR_VERSION _
                                                                     AndAlso aX.IP = aParentInstance.IP _
                                                                     AndAlso aX.SEQ = aParentInstance.SEQ).ToList)
      ' With no rows either in memory or in the database, numbering starts at 1.
      If Not lSameIp.Any Then
        _rtn = 1

      Else
        ' Duplicates from the merge do not change the maximum. Example: saved rows with AUSEQ 1
        ' and 2 plus an unsaved row with 3 give 4.
        _rtn = lSameIp.Select(Function(aX) aX.AUSEQ).Max + 1

      End If

      Return _rtn

    End Function

#End Region

#Region "Methods - Audit DTO related"

    ''' <summary>
    ''' Frame Info profile specific attribute AuditDetails
    ''' </summary>
    Private Function GetAuditDetails(aRndvFrIpAu As RndvFrIpAu) As Dictionary(Of String, Object)

      ' The only audit value recorded is the profile short description.
      Dim _rtn As New Dictionary(Of String, Object)
      ' When IP_VERSION is -1, the active profile row is used. Otherwise the row with that exact
      ' version is used.
      Dim lHeader As InfoProfileHeaderDTO = Nothing

      ' Need Info profile details from either current session Db context or any objects already created, yet to be saved.
      If aRndvFrIpAu.IP_VERSION = -1 Then
        ' Header
        lHeader = (From lUvIp In Session.Context.RndvIp
                   Where lUvIp.IP = aRndvFrIpAu.IP _
                   AndAlso lUvIp.ACTIVE = NullableBool.True).Select(RndvIp_Dto).FirstOrDefault

      Else
        ' Attribute
        lHeader = (From lUvIp In Session.Context.RndvIp
                   Where lUvIp.IP = aRndvFrIpAu.IP _
                   AndAlso lUvIp.VERSION = aRndvFrIpAu.IP_VERSION).Select(RndvIp_Dto).FirstOrDefault

      End If

      ' Check for pre-existence of object
      If IsNothing(lHeader) Then
        ' Reached only when neither the active row nor the exact version matched.
        Dim lHeaders As IQueryable(Of InfoProfileHeaderDTO) = Session.Context.RndvIp.Where(Function(lUvIp) lUvIp.IP = aRndvFrIpAu.IP).Select(RndvIp_Dto)
        ' Fallback takes the row with the highest version of the profile. The inner Max is
        ' evaluated as part of the same query.
        lHeader = lHeaders.Where(Function(x) x.ObjectVersion.Value = lHeaders.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault
      End If

      ' Set IP 
      _rtn.Add("IP_SHORT_DESC", lHeader.ShortDescription)

      Return _rtn

    End Function

#End Region

  End Class

End Namespace
