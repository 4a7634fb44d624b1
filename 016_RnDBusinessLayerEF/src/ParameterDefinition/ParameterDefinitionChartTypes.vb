' Keeps the links between a parameter definition, keyed by id and version, and chart types, which
' are stored as RndvPrCy rows in Session.Context. The read methods turn those links into DTOs.
' GetHeaders maps the linked chart types themselves. GetHeaderRelations maps the link rows and
' fills in each one's chart type header through the lazily built ChartType helper. Update runs
' Save only when the new and old DTO lists differ. Save validates the new list, adds links that
' are not yet stored through AddChartType, and removes links that remain only in the old list,
' writing audit information for each add and delete.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Contracts
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ChartType
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ParameterDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports validation = RnD.Common.Utils.Validation

Namespace ParameterDefinition
   Public Class ParameterDefinitionChartTypes
      Inherits BusinessObject
      Implements IParameterDefinitionChartTypes

#Region "Constructors & starters"

      Friend Sub New(
         aSession As ISession(Of RnDConnection))

         MyBase.New(aSession)
      End Sub

#End Region

      ''' <summary>
      ''' Unlike GetHeaderRelations, this method requires the parameter definition to exist. It
      ''' yields one header per RndvPrCy link, mapped from the chart type that the link resolves to.
      ''' </summary>
      Friend Function GetHeaders(
         aParameterDefinitionId As Decimal,
         aParameterDefinitionVersion As Decimal) As IEnumerable(Of ChartTypeHeaderDTO) Implements IParameterDefinitionChartTypes.GetHeaders

         Dim rndParameterDefinition = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
         ' A missing id/version pair is an error here and throws a translated BusinessException.
         If rndParameterDefinition Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterDefIDNotFound")))
         End If

         Dim result As New List(Of ChartTypeHeaderDTO)

         For Each relation As RndvPrCy In rndParameterDefinition.RndvPrCy
            ' The chart type is reached through the NavigableRndvPrCy wrapper, not read directly
            ' from the link row.
            Dim rndChartType = New NavigableRndvPrCy(Session, relation, True).RndvCy

            Dim chartTypeDto As New ChartTypeHeaderDTO

            CustomMapper.Map(rndChartType, chartTypeDto)

            result.Add(chartTypeDto)
         Next

         Return result

      End Function

      ''' <summary>
      ''' Each DTO describes the link row itself (context and context keys), and its ChartType is
      ''' filled in by a separate header lookup.
      ''' </summary>
      Public Function GetHeaderRelations(aParameterDefinitionId As Decimal,
                                     aParameterDefinitionVersion As Decimal) As IQueryable(Of ParameterDefinitionChartTypeDTO) Implements IParameterDefinitionChartTypes.GetHeaderRelations

         Dim result As New List(Of ParameterDefinitionChartTypeDTO)
         Dim paramterDefinition = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)

         ' An unknown parameter definition gives an empty result instead of an exception.
         If paramterDefinition IsNot Nothing Then

            For Each relation In paramterDefinition.RndvPrCy
               Dim chartTypeDto As New ParameterDefinitionChartTypeDTO
               CustomMapper.Map(relation, chartTypeDto)

               chartTypeDto.ChartType = Me.ChartType.GetHeader(relation.CY, relation.CY_VERSION)

               result.Add(chartTypeDto)
            Next

         End If

         ' AsQueryable wraps the list that is already in memory, so any further query operators
         ' run over those DTOs and not against the database.
         Return result.AsQueryable()
      End Function

      Friend Sub Update(aNewChartTypes As List(Of ParameterDefinitionChartTypeDTO),
                        aOldChartTypes As List(Of ParameterDefinitionChartTypeDTO),
                        aParentId As Decimal,
                        aParentVersion As Decimal) Implements IParameterDefinitionChartTypes.Update

         ' A single comparison of the whole lists decides the matter, so identical lists cause no
         ' lookups, adds or deletes at all.
         If CompareObjectsUtils.GetObjectComparer(CType(Nothing, Integer?)).Compare(aNewChartTypes, aOldChartTypes).Differences.Any() Then
            Save(aNewChartTypes, aOldChartTypes, aParentId, aParentVersion)
         End If


      End Sub

      ''' <summary>
      ''' The three passes must run in this order. Validation runs first, so a bad list throws
      ''' before anything is staged. The add pass removes every matched entry from aOldDtos, so the
      ''' caller's old collection is changed, and whatever is left in it is what the delete pass
      ''' removes.
      ''' </summary>
      Private Sub Save(
         aNewDtos As ICollection(Of ParameterDefinitionChartTypeDTO),
         aOldDtos As ICollection(Of ParameterDefinitionChartTypeDTO),
         aParentId As Decimal,
         aParentVersion As Decimal)

         Dim temp As New List(Of ParameterDefinitionChartTypeDTO)
         'Add entity
         For Each dto As ParameterDefinitionChartTypeDTO In aNewDtos
            ' A Context of zero or less skips the mandatory context-key check for that DTO.
            If dto.Context > 0 Then
               Me.ContextKeys.MandatoryContextKeyCheck(dto.Context, dto)
            End If

            ' The uniqueness key is the chart type id, the Context and the five context keys.
            ' Parameter definition and version are not part of it. For example, two new DTOs for
            ' chart type 7 with context 2 and equal keys throw DuplicateContextConfiguration.
            If temp.Any(Function(x) x.ChartTypeId = dto.ChartTypeId AndAlso x.Context = dto.Context _
               AndAlso x.CONTEXT_KEY1 = dto.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = dto.CONTEXT_KEY2 AndAlso
               x.CONTEXT_KEY3 = dto.CONTEXT_KEY3 AndAlso x.CONTEXT_KEY4 = dto.CONTEXT_KEY4 AndAlso
               x.CONTEXT_KEY5 = dto.CONTEXT_KEY5) Then
               Throw New BusinessException(GetTranslatedException("DuplicateContextConfiguration"))
            End If

            temp.Add(dto)
         Next


         'Update 
         For Each persistedDto In aNewDtos
            ' The match against the old list also compares ParameterDefinition and Version. A new
            ' DTO whose parent fields differ therefore leaves its old counterpart in place to be
            ' deleted.
            Dim oldDto = aOldDtos.FirstOrDefault(Function(x) x.ParameterDefinition = persistedDto.ParameterDefinition AndAlso
                                                    x.Version = persistedDto.Version AndAlso x.ChartTypeId = persistedDto.ChartTypeId AndAlso
                                                    x.Context = persistedDto.Context AndAlso x.CONTEXT_KEY1 = persistedDto.CONTEXT_KEY1 AndAlso
                                                    x.CONTEXT_KEY2 = persistedDto.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = persistedDto.CONTEXT_KEY3 AndAlso
                                                    x.CONTEXT_KEY4 = persistedDto.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = persistedDto.CONTEXT_KEY5)

            If oldDto IsNot Nothing Then aOldDtos.Remove(oldDto)
            ' The stored row is looked up under the given parent with chart type version -1, the
            ' same value AddChartType writes. An existing row is left unchanged; only missing rows
            ' are added.
            Dim entity = Session.Context.RndvPrCy.FindFast(Session.Context, aParentId, aParentVersion, persistedDto.ChartTypeId,
                                                            -1, persistedDto.Context, persistedDto.CONTEXT_KEY1, persistedDto.CONTEXT_KEY2, persistedDto.CONTEXT_KEY3, persistedDto.CONTEXT_KEY4, persistedDto.CONTEXT_KEY5)
            If entity Is Nothing Then
               AddChartType(persistedDto, aParentId, aParentVersion)
            End If
         Next

         'Delete
         For Each dto In aOldDtos
            ' Deletion uses the parent id and version carried by each old DTO, not aParentId and
            ' aParentVersion.
            Dim entity = Session.Context.RndvPrCy.FindFast(Session.Context, dto.ParameterDefinition, dto.Version, dto.ChartTypeId,
                                                       -1, dto.Context, dto.CONTEXT_KEY1, dto.CONTEXT_KEY2, dto.CONTEXT_KEY3, dto.CONTEXT_KEY4, dto.CONTEXT_KEY5)
            If entity IsNot Nothing Then
               ' WHAT is set before the audit call so that SetAuditWhatDescription records the
               ' deleted state.
               entity.WHAT = RnD.Common.Enums.What.Deleted.GetDescription
               Dim rndChartType = New NavigableRndvPrCy(Session, entity, True).RndvCy
               Dim cyShortdesc As String 'Used for audit info
               ' If navigation gives no chart type, the first RndvCy with the same CY supplies the
               ' short description for the audit entry.
               If rndChartType Is Nothing Then
                  Dim cyEntity = Session.Context.RndvCy.FirstOrDefault(Function(x) x.CY = entity.CY)
                  ' When no chart type with that CY exists at all, the loop moves on and this link
                  ' is not removed.
                  If cyEntity Is Nothing Then Continue For
                  cyShortdesc = cyEntity.SHORT_DESC
               Else
                  cyShortdesc = rndChartType.SHORT_DESC
               End If
               Dim additionalInfo As New Dictionary(Of String, Object)
               additionalInfo.Add("CY_SHORT_DESC", cyShortdesc)
               ' The context description goes into the audit data. A context that is not found,
               ' for example Context 0, is recorded as an empty string.
               Dim rndaContext As RndvContext = Session.Context.RndvContext.FindFast(Session.Context, dto.Context)
               If Not IsNothing(rndaContext) Then
                  additionalInfo.Add("CONTEXT_SHORT_DESC", rndaContext.DESCRIPTION)
               Else
                  additionalInfo.Add("CONTEXT_SHORT_DESC", "")
               End If

               entity.SetAuditWhatDescription(entity.WHAT, Session, Nothing, additionalInfo)
               Session.Context.RndvPrCy.Remove(entity)
            End If
         Next

      End Sub

      ''' <summary>
      ''' The DTO passed in is changed before it is mapped. Its parent id and version are
      ''' overwritten with the given parent, and ChartTypeVersion is forced to -1, which matches the
      ''' version used by the FindFast lookups in Save.
      ''' </summary>
      Private Sub AddChartType(aParameterDefinitionChartType As ParameterDefinitionChartTypeDTO,
                              aParentId As Decimal, aParentVersion As Decimal)

         Dim relationEntity As New RndvPrCy
         aParameterDefinitionChartType.ParameterDefinition = aParentId
         aParameterDefinitionChartType.Version = aParentVersion
         'used to identify a standalone chart type (only for BusinessDTO- SeqNum used as prim_Key)
         aParameterDefinitionChartType.ChartTypeVersion = Decimal.MinusOne
         CustomMapper.Map(aParameterDefinitionChartType, relationEntity)
         relationEntity.WHAT = RnD.Common.Enums.What.Added.GetDescription

         Dim additionalInfo As New Dictionary(Of String, Object)

         Dim cyShortdesc As String = String.Empty
         ' The audit short description prefers the chart type header already on the DTO. Otherwise
         ' it is looked up, and it stays empty when nothing is found.
         If aParameterDefinitionChartType.ChartType IsNot Nothing Then
            cyShortdesc = aParameterDefinitionChartType.ChartType.ShortDescription
         Else
            ' ChartTypeVersion is already -1 at this point, so the lookup is made with that
            ' version.
            Dim rndChartType = Session.Context.RndvCy.FindFast(Session.Context, aParameterDefinitionChartType.ChartTypeId, aParameterDefinitionChartType.ChartTypeVersion)
            cyShortdesc = If(rndChartType IsNot Nothing, rndChartType.SHORT_DESC, cyShortdesc)
         End If

         additionalInfo.Add("CY_SHORT_DESC", cyShortdesc)

         Dim rndaContext As RndvContext = Session.Context.RndvContext.FindFast(Session.Context, aParameterDefinitionChartType.Context)
         If Not IsNothing(rndaContext) Then
            additionalInfo.Add("CONTEXT_SHORT_DESC", rndaContext.DESCRIPTION)
         Else
            additionalInfo.Add("CONTEXT_SHORT_DESC", "")
         End If

         relationEntity.SetAuditWhatDescription(relationEntity.WHAT, Session, Nothing, additionalInfo)
         ' The new row is added only after WHAT and the audit description are set on it.
         Session.Context.RndvPrCy.AddFast(Session.Context, relationEntity)
      End Sub

      ''' <summary>
      ''' This method compares the new DTO against the old one. When no old DTO is given, the old
      ''' values are mapped from the stored row instead. If they differ, old goes through
      ''' SetObjectDifferenceOnly and is then mapped back onto the stored row, which is marked
      ''' Modified.
      ''' </summary>
      Private Sub UpdateChartType(aNewParameterDefinitionChartType As ParameterDefinitionChartTypeDTO,
                                  aOldParameterDefinitionChartType As ParameterDefinitionChartTypeDTO,
                                  aParentId As Decimal,
                                  aParentVersion As Decimal)

         Dim rndParameterChartType = Session.Context.RndvPrCy.FindFast(Session.Context, aParentId, aParentVersion, aNewParameterDefinitionChartType.ChartTypeId,
                                                            -1, aNewParameterDefinitionChartType.Context, aNewParameterDefinitionChartType.CONTEXT_KEY1,
                                                                aNewParameterDefinitionChartType.CONTEXT_KEY2, aNewParameterDefinitionChartType.CONTEXT_KEY3, aNewParameterDefinitionChartType.CONTEXT_KEY4,
                                                                aNewParameterDefinitionChartType.CONTEXT_KEY5)

         Dim compareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ParameterDefinitionChartTypeDTO))
         Dim old As ParameterDefinitionChartTypeDTO

         If aOldParameterDefinitionChartType IsNot Nothing Then
            old = aOldParameterDefinitionChartType
         Else
            old = New ParameterDefinitionChartTypeDTO
            CustomMapper.Map(rndParameterChartType, old)
         End If

         Dim result = compareLogic.Compare(aNewParameterDefinitionChartType, old)

         ' The stored row is written only when the comparer reports at least one difference.
         If result.Differences.Any Then
            Call result.SetObjectDifferenceOnly(old)
            Call CustomMapper.Map(old, rndParameterChartType)
            rndParameterChartType.WHAT = What.Modified.ToString
         End If

      End Sub

      ''' <summary>
      ''' The helper is created on first use and then reused for every lookup this object makes,
      ''' including each link in GetHeaderRelations.
      ''' </summary>
      Public ReadOnly Property ChartType As ChartType.ChartType
         Get
            If mChartType Is Nothing Then
               mChartType = New ChartType.ChartType(Session)
            End If
            Return mChartType
         End Get
      End Property
      Private mChartType As ChartType.ChartType

      ''' <summary>
      ''' This is created on first use with the same session, and Save uses it for the mandatory
      ''' context-key check.
      ''' </summary>
      Private ReadOnly Property ContextKeys As ContextKey
         Get
            If mContextKey Is Nothing Then
               mContextKey = New ContextKey(Session)
            End If
            Return mContextKey
         End Get
      End Property
      Private mContextKey As ContextKey

   End Class
End Namespace
