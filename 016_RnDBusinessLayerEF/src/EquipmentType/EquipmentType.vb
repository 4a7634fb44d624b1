' Loads and saves equipment types through the session's Entity Framework context, mapping between
' RndvEqTp entities and EquipmentTypeFullDTO objects. GetFull reads one record and attaches its
' assigned equipments, translations and localizable properties. UpdateEquipmentType compares the
' edited DTO with the one loaded earlier and writes the record only when they differ. It then
' hands the equipment links and translations on, and stamps the tracked entity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.EquipmentType
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace EquipmentType
Partial Public Class EquipmentType
  Inherits BusinessObject
  Implements IEquipmentType
#Region " Constructors "

  Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

#End Region

#Region " Properties "

  Private mEquipmentTypeEquipments As EquipmentTypeEquipments
  ''' <summary>
  ''' Created on first use and then reused, so reading and updating share one helper bound to this
  ''' session.
  ''' </summary>
  Private ReadOnly Property Equipments() As EquipmentTypeEquipments
    Get
      If mEquipmentTypeEquipments Is Nothing Then
        mEquipmentTypeEquipments = New EquipmentTypeEquipments(Session)
      End If
      Return mEquipmentTypeEquipments
    End Get
  End Property

#End Region

  Public Function GetFull(ByVal aEquipmentId As Decimal) As EquipmentTypeFullDTO Implements IEquipmentType.GetFull
    ' SingleOrDefault gives Nothing when no row has this id and throws when more than one does.
    Dim lEquipmentType = (From lEqTp In Session.Context.RndvEqTp
                          Where lEqTp.EQ_TP = aEquipmentId).Select(CustomMapper.RndvEqTp_Dto).SingleOrDefault

    If lEquipmentType IsNot Nothing Then
      lEquipmentType.Equipments = Equipments.GetAssignedEquipments(lEquipmentType.ID)
      lEquipmentType.Translations = MultiLanguage.GetTranslations(lEquipmentType)
      lEquipmentType.LocalizableProperties = MultiLanguage.GetProperties(lEquipmentType)
    End If

    Return lEquipmentType
  End Function

  Public Sub UpdateEquipmentType(ByVal aNewEquipmentType As EquipmentTypeFullDTO, ByVal aOldEquipmentType As EquipmentTypeFullDTO) Implements IEquipmentType.UpdateEquipmentType
    'try to compare object from user interface with one stored previously in database
    Dim lCompare = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(EquipmentTypeFullDTO))
    ' ID must hold a value, and zero marks a new record, which receives a sequence number before
    ' the comparison.
    If aNewEquipmentType.ID.Value = 0 Then
      'when no ID is set, then generate it
      aNewEquipmentType.ID = SequenceGenerator.GetSequence(Of RndvEqTp)()
    End If
    Dim lDifferences = lCompare.Compare(aNewEquipmentType, aOldEquipmentType)
    ' Only the main record depends on the comparison; equipment links and translations are updated
    ' whether or not it found differences.
    If lDifferences.Differences.Any Then
      UpdateEquipmentTypeRecord(aNewEquipmentType)
    End If

    ' A missing collection becomes an empty list, so the helper always receives two lists to
    ' compare.
    Equipments.Update(If(aNewEquipmentType.Equipments IsNot Nothing, aNewEquipmentType.Equipments.ToList,
                                                                     New List(Of EquipmentTypeLinkDTO)),
                      If(aOldEquipmentType.Equipments IsNot Nothing, aOldEquipmentType.Equipments.ToList,
                                                                     New List(Of EquipmentTypeLinkDTO)))
    MultiLanguage.UpdateTranslations(aNewEquipmentType)

    ' Searching Local finds only entities the context already tracks, such as one just added or
    ' mapped, without querying the database.
    Dim lDbEntity = (From lEqTp In Session.Context.RndvEqTp.Local
                     Where lEqTp.EQ_TP = aNewEquipmentType.ID).SingleOrDefault

    If lDbEntity IsNot Nothing Then
      lDbEntity.LAST_MODIFIED = Date.UtcNow
      lDbEntity.TRANSFERRED = RnD.Common.Enums.NullableBool.Undefined
    End If
  End Sub

  Public Function CreateEquipmentType() As EquipmentTypeFullDTO Implements IEquipmentType.CreateEquipmentType
    Dim lEquipmentType As New EquipmentTypeFullDTO
    ' Mapping from a new entity that carries only a fresh sequence value gives the DTO its new ID
    ' plus the mapper's defaults.
    CustomMapper.Map(New RndvEqTp With {.EQ_TP = SequenceGenerator.GetSequence(Of RndvEqTp)()}, lEquipmentType)
    Return lEquipmentType
  End Function

  Private Sub UpdateEquipmentTypeRecord(ByVal aNewEquipmentTypeDto As EquipmentTypeFullDTO)
    Dim lRecordFromDb = Session.Context.RndvEqTp.FindFast(Session.Context, aNewEquipmentTypeDto.ID)
    ' When no stored row has this id the DTO is inserted; otherwise its values overwrite the
    ' entity.
    If lRecordFromDb Is Nothing Then
      InsertEquipmentType(aNewEquipmentTypeDto)
    Else
      CustomMapper.Map(aNewEquipmentTypeDto, lRecordFromDb)
      lRecordFromDb.TRANSFERRED = RnD.Common.Enums.NullableBool.Undefined
    End If
  End Sub

  Private Sub InsertEquipmentType(ByVal aNewEquipmentTypeDto As EquipmentTypeFullDTO)
    ' Short descriptions must differ, ignoring case, from those of every other id, so "Pump"
    ' clashes with a stored "PUMP".
    If (From lEqTp In Session.Context.RndvEqTp
        Where aNewEquipmentTypeDto.ShortDescription.ToLower = lEqTp.SHORT_DESC.ToLower AndAlso
              lEqTp.EQ_TP <> aNewEquipmentTypeDto.ID
        Select lEqTp).Any Then
      Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc"), aNewEquipmentTypeDto.ShortDescription))
    Else
      Dim lEquipmentType As New RndvEqTp
      CustomMapper.Map(aNewEquipmentTypeDto, lEquipmentType)
      Session.Context.RndvEqTp.AddFast(Session.Context, lEquipmentType)
    End If
  End Sub
End Class
End Namespace
