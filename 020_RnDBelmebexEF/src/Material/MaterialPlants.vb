' Manages the links between a material and its plants, held as RndvMaterialLo rows in the session
' context. Each public entry point first loads the material or the link and throws a translated
' BusinessException if it is missing. Update compares the new and old plant lists and calls Save
' only when they differ. Save adds each new plant and then removes the plants left over from the
' old list. Each add or remove sets an audit description and, when a parent entity is given,
' records a history entry on it; a removal throws if a BOM at that plant still uses the material.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.Interfaces.Belmebex.Material
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Belmebex.EF.ModelAssemblers
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Material

    Public Class MaterialPlants
        Inherits BusinessObject
        Implements IMaterialPlants

        ''' <summary>
        ''' These three helpers are created the first time their properties are read and then reused
        ''' for the life of this object.
        ''' </summary>
        Private mHistory As History
        Private mHistoryManager As HistoryManager
        Private mMaterialPlantAssembler As MaterialPlantAssembler

        Friend Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public ReadOnly Property HistoryObject As History
            Get
                If mHistory Is Nothing Then
                    mHistory = New History(Session)
                End If
                Return mHistory
            End Get
        End Property

        Private ReadOnly Property HistoryManagerObject As HistoryManager
            Get
                If mHistoryManager Is Nothing Then
                    mHistoryManager = New HistoryManager(Session)
                End If
                Return mHistoryManager
            End Get
        End Property

        Private ReadOnly Property PlantAssembler As MaterialPlantAssembler
            Get
                If mMaterialPlantAssembler Is Nothing Then
                    mMaterialPlantAssembler = New MaterialPlantAssembler()
                End If
                Return mMaterialPlantAssembler
            End Get
        End Property

        ''' <summary>
        ''' The loaded material entity is the parent for history. If the link already exists,
        ''' AddAssociation does nothing. The DTO passed in is returned unchanged.
        ''' </summary>
        Public Function AddPlant(ByVal aMaterialLocationFullDTO As MaterialLocationFullDTO, ByVal aMaterial As MaterialDTO) As LocationHeaderDTO Implements IMaterialPlants.AddPlant
            Dim lMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aMaterial.ID)
            If lMaterial Is Nothing Then Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
            AddAssociation(aMaterialLocationFullDTO, aMaterial, lMaterial)
            Return aMaterialLocationFullDTO
        End Function

        ''' <summary>
        ''' Wraps the one DTO in a list so it can reuse RemoveAssociations. That call throws
        ''' PlantIsInUse if a BOM still refers to the plant.
        ''' </summary>
        Public Sub RemovePlant(ByVal aMaterialLocationFullDTO As MaterialLocationFullDTO, ByVal aMaterial As MaterialDTO) Implements IMaterialPlants.RemovePlant
            Dim lMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aMaterial.ID)
            If lMaterial Is Nothing Then Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
            Dim lLocations = New List(Of LocationHeaderDTO)
            lLocations.Add(aMaterialLocationFullDTO)
            RemoveAssociations(lLocations, aMaterial, lMaterial)
        End Sub

        ''' <summary>
        ''' Copies the DTO fields onto the existing tracked link entity. No row is added or removed
        ''' here.
        ''' </summary>
        Public Sub UpdatePlant(ByVal aMaterialLocationFullDTO As MaterialLocationFullDTO, ByVal aMaterial As MaterialDTO) Implements IMaterialPlants.UpdatePlant
            Dim lMaterialLocation = Session.Context.RndvMaterialLo _
                .FindFast(Session.Context, aMaterial.ID, aMaterialLocationFullDTO.ID)
            If lMaterialLocation Is Nothing Then Throw New BusinessException(GetTranslatedException("MaterialLocationNotFound"))
            PlantAssembler.Map(aMaterialLocationFullDTO, lMaterialLocation)
        End Sub

        ''' <summary>
        ''' If the comparer finds no differences, nothing is written. Otherwise Save runs, and it
        ''' removes entries from the aOldPlants list the caller passed in.
        ''' </summary>
        Friend Sub Update(ByVal aNewPlants As List(Of LocationHeaderDTO), ByVal aOldPlants As List(Of LocationHeaderDTO), ByVal aMaterial As MaterialDTO, Optional aParentObject As IEntity = Nothing) Implements IMaterialPlants.Update
            Dim lComparer = CompareObjectsUtils.GetObjectComparer()
            Dim lResult = lComparer.Compare(aNewPlants, aOldPlants)
            If lResult.Differences.Any Then
                Save(aNewPlants, aOldPlants, aMaterial, aParentObject)
            End If
        End Sub

        Private Sub Save(ByVal aNewPlants As IEnumerable(Of LocationHeaderDTO), ByVal aOldPlants As ICollection(Of LocationHeaderDTO), ByVal aMaterial As MaterialDTO, Optional aParentObject As IEntity = Nothing)
            For Each lPlant In aNewPlants
                ' The loop variable is copied into a local before the lambda captures it.
                Dim lAux = lPlant
                Dim lOldPlant = aOldPlants.FirstOrDefault(Function(aOldPlant) aOldPlant.ID.Equals(lAux.ID))
                ' Dropping each old plant that reappears leaves only the plants that were dropped.
                ' For example, old {1,2,3} and new {2,4} leave {1,3}. Plant 2 then gets no new
                ' row, because AddAssociation finds its existing link.
                If lOldPlant IsNot Nothing Then aOldPlants.Remove(lOldPlant)
                AddAssociation(lPlant, aMaterial, aParentObject)
            Next
            ' Removals run after all additions, so a PlantIsInUse error is raised only after every
            ' new link has been added to the context.
            RemoveAssociations(aOldPlants, aMaterial, aParentObject)
        End Sub


        Private Sub AddAssociation(ByVal aLocationDto As LocationHeaderDTO, ByVal aMaterial As MaterialDTO, Optional aParentObject As IEntity = Nothing)
            Dim lMaterialLocation = Session.Context.RndvMaterialLo.FindFast(Session.Context, aMaterial.ID, aLocationDto.ID)
            If lMaterialLocation Is Nothing Then
                ' Four text fields start as a single space. Mapping below may overwrite them when
                ' a full location DTO is supplied.
                Dim lNewAssociation As New RndvMaterialLo() With {.MA = aMaterial.ID, .LO = aLocationDto.ID, .RELEVENCY_TO_COSTING = " ", .BULK_MATERIAL = " ", .ITEM_CATEGORY = " ", .COMPONENT_SCRAP_SYNC = " "}
                ' A header-only DTO gets just the keys and the defaults.
                Dim lMaterialPlant = TryCast(aLocationDto, MaterialLocationFullDTO)
                If lMaterialPlant IsNot Nothing Then
                    PlantAssembler.Map(lMaterialPlant, lNewAssociation)
                End If
                lNewAssociation.WHAT = What.Added.GetDescription()
                Dim lExtraFields = New Dictionary(Of String, Object)
                ' These extra values give the audit text the plant's short description and the
                ' material value.
                lExtraFields.Add("LO_SHORT_DESC", aLocationDto.ShortDescription)
                lExtraFields.Add("MA_MA_VALUE", aMaterial.MaterialValue)
                lNewAssociation.SetAuditWhatDescription(lNewAssociation.WHAT, Session, Nothing, lExtraFields)
                Session.Context.RndvMaterialLo.AddFast(Session.Context, lNewAssociation)
                InsertHistory(aParentObject, aLocationDto.ShortDescription, What.MaterialPlantAdded)
                ' The navigation to the material is set after the new row is added to the context.
                lNewAssociation.RndvMaterial = Session.Context.RndvMaterial.FindFast(Session.Context, aMaterial.ID)
            End If
        End Sub

        Private Sub RemoveAssociations(ByVal aOldPlants As IEnumerable(Of LocationHeaderDTO), ByVal aMaterial As MaterialDTO, Optional aParentObject As IEntity = Nothing)
            For Each lOldPlant In aOldPlants
                ' The link lookup happens before the in-use check. A throw on a later plant leaves
                ' earlier removals in this loop already applied to the context.
                Dim lRndLocation = Session.Context.RndvMaterialLo.FindFast(Session.Context, aMaterial.ID, lOldPlant.ID)
                ' A plant still in use throws even when no link row exists for it.
                If CanBeRemoved(lOldPlant, aMaterial) Then
                    If lRndLocation IsNot Nothing Then
                        lRndLocation.WHAT = What.Removed.GetDescription()
                        Dim lExtraFields = New Dictionary(Of String, Object)
                        lExtraFields.Add("LO_SHORT_DESC", lOldPlant.ShortDescription)
                        lExtraFields.Add("MA_MA_VALUE", aMaterial.MaterialValue)
                        lRndLocation.SetAuditWhatDescription(lRndLocation.WHAT, Session, Nothing, lExtraFields)
                        Session.Context.RndvMaterialLo.RemoveFast(Session.Context, lRndLocation)
                        InsertHistory(aParentObject, lOldPlant.ShortDescription, What.MaterialPlantRemoved)
                    End If
                Else
                    Throw New BusinessException(String.Format(GetTranslatedException("PlantIsInUse"), lOldPlant.ShortDescription))
                End If
            Next
        End Sub

        Public Function CanBeRemoved(ByVal aPlant As LocationHeaderDTO, ByVal aMaterial As MaterialDTO) As Boolean
            ' ID.Value throws InvalidOperationException if the material ID has no value. Otherwise
            ' this collects every SP id tied to the material.
            Dim lSpIds = Session.Context.RndvSpContext.Where(Function(x) x.MA = aMaterial.ID.Value).Select(Function(x) x.SP).ToList()
            For Each lSpId In lSpIds
                ' For each SP id, this makes up to two Any queries. A match on a BOM header or a
                ' BOM item component at this plant blocks the removal.
                If Session.Context.RndvBomHeader.Any(Function(x) x.SP = lSpId AndAlso x.LO = aPlant.ID) Then
                    Return False
                End If
                If Session.Context.RndvBomItem.Any(Function(x) x.COMPONENT_SP = lSpId AndAlso x.LO = aPlant.ID) Then
                    Return False
                End If
            Next
            ' Reached when the material has no SP ids or none of them appear in a BOM at this
            ' plant.
            Return True
        End Function

        Public Sub InsertHistory(ByVal aParentObject As IEntity, ByVal aPlantShortDesc As String, ByVal aWhat As What)
            ' With no parent entity, no history is written. The audit description set by the
            ' callers still applies.
            If aParentObject IsNot Nothing Then
                ' The returned body is a format template, and the plant short description fills
                ' its placeholder. The What name is used both as the template key and as the
                ' history type.
                Dim lBody = HistoryManagerObject.GetWhatDescription(aParentObject, aWhat.ToString(), Nothing, Nothing)
                HistoryObject.AddHistoryToEntity(aParentObject, aWhat.GetDescription(), String.Format(lBody, aPlantShortDesc), aWhat.ToString())
            End If
        End Sub

    End Class
End Namespace
