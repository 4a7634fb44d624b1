Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EquipmentType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports Ninject.Infrastructure.Language

Namespace EquipmentType

    ''' <summary>
    ''' Class implement the business functions for Equipment Type Equipments data
    ''' </summary>
    Public Class EquipmentTypeEquipments
        Inherits BusinessObject
        Implements IEquipmentTypeEquipments

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(EquipmentTypeEquipments))

        ''' <summary>
        ''' Dictionary that stores the mapping between an Equipment Type ID and the corresponding Equipment Type
        ''' </summary>
        Private ReadOnly mEquipmentTypes As New Concurrent.ConcurrentDictionary(Of Decimal, RndvEqTp)

        ''' <summary>
        ''' Creates an instance of EquipmentTypeEquipments.
        ''' Must NOT be called outside the RnD.BusinessLayer assembly.
        ''' </summary>
        ''' <param name="aSession"> the session to be used</param>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Gets the equipments associated to the specified Equipment Type. 
        ''' </summary>
        ''' <param name="aEquipmentTypeId">the ID of the Equipment Type</param>
        ''' <returns>the equipments linked to the Equipment Type, ordered by sequence</returns>
        Friend Function GetAssignedEquipments(aEquipmentTypeId As Decimal?) As IEnumerable(Of EquipmentTypeLinkDTO) Implements IEquipmentTypeEquipments.GetAssignedEquipments
            Dim lEqType = Session.Context.RndvEqTp.FindFast(Session.Context, aEquipmentTypeId)
            Dim lEquipmentTypeEquipmentDtos As New List(Of EquipmentTypeLinkDTO)
            For Each lAssignedEq In lEqType.RndvEqEqTp
                Dim lEquipmentTypetEquipmentDto = New EquipmentTypeLinkDTO
                CustomMapper.Map(lAssignedEq, lEquipmentTypetEquipmentDto)
                ' The equipment may not be found. In that case the DTO keeps only the fields
                ' mapped from the link, and its descriptions and AllowModify stay at their
                ' defaults.
                Dim lEq = New NavigableRndvEqEqTp(Session, lAssignedEq, True).RndvEq()
                Dim lEqDto = New EquipmentFullDTO()
                If Not (lEq Is Nothing) Then
                    CustomMapper.Map(lEq, lEqDto)
                    lEquipmentTypetEquipmentDto.ShortDescription = lEqDto.ShortDescription
                    lEquipmentTypetEquipmentDto.Description = lEqDto.Description
                    lEquipmentTypetEquipmentDto.AllowModify = lEqDto.AllowModify
                End If
                lEquipmentTypeEquipmentDtos.Add(lEquipmentTypetEquipmentDto)
            Next
            ' OrderBy is a stable sort, so links with equal sequences keep the order of the type's
            ' collection.
            Return lEquipmentTypeEquipmentDtos.AsEnumerable().OrderBy(Function(x) x.Sequence)
        End Function

        ''' <summary>
        ''' Gets the Equipment Types associated to the specified Equipment. 
        ''' </summary>
        ''' <returns>the Equipment Types linked to the Equipment, ordered by sequence</returns>
        Friend Function GetAssignedEquipmentTypes(aEquipment As EquipmentHeaderDTO) As IEnumerable(Of EquipmentTypeLinkDTO)
            ' The equipment is looked up by both ID and version, so only the links of that version
            ' are listed.
            Return (From lAssignedEqTp In Session.Context.RndvEq.FindFast(Session.Context, aEquipment.ID, aEquipment.ObjectVersion).RndvEqEqTp
                    Select lAssignedEqTp, lRndvEqTpInstance = GetOrAddEquipmentType(lAssignedEqTp.EQ_TP)).Select(Function(lAssignedEqTp) New EquipmentTypeLinkDTO With {
                                                                               .ParentId = lAssignedEqTp.lAssignedEqTp.EQ,
                                                                               .ParentVersion = lAssignedEqTp.lAssignedEqTp.VERSION,
                                                                               .EQ_TP = lAssignedEqTp.lAssignedEqTp.EQ_TP,
                                                                               .Sequence = lAssignedEqTp.lAssignedEqTp.SEQ,
                                                                               .ShortDescription = lAssignedEqTp.lRndvEqTpInstance.SHORT_DESC,
                                                                               .Description = lAssignedEqTp.lRndvEqTpInstance.DESCRIPTION}).AsEnumerable().OrderBy(Function(x) x.Sequence)
        End Function
        ''' <summary>
        ''' Updates the links between Equipments and an Equipment Type by performing the following operations:
        ''' - Verifies and updates the sequences of the links
        ''' - Adds links
        ''' - Removes links
        ''' </summary>
        ''' <param name="aNewEquipments">the TypeEquipments to be updated </param>
        ''' <param name="aOldEquipments">the TypeEquipments old state </param>
        ''' <returns>True if there were differences that have been saved, otherwise False</returns>
        Friend Function Update(aNewEquipments As List(Of EquipmentTypeLinkDTO), aOldEquipments As List(Of EquipmentTypeLinkDTO)) As Boolean
            If aNewEquipments.Count <> 0 Or aOldEquipments.Count <> 0 Then
                ' The sequence step runs only when at least one list has items, because the type
                ' ID is read from element 0. The type comes from the first new link, or from the
                ' first old link when no new ones remain. The flag is True when the number of
                ' links stored for that type differs from the number of old links passed in.
                SequenceCalculator.VerifyAndUpdateSequences(aNewEquipments.ToEnumerable, Not GetEquipmentTypeEquipmentsCount(If(aNewEquipments.Count <> 0, aNewEquipments(0).EQ_TP, aOldEquipments(0).EQ_TP)) = aOldEquipments.Count)
            End If
            ' The comparison runs after the sequence step, so sequence changes made there count as
            ' differences and trigger a save.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewEquipments, aOldEquipments).Differences.Any() Then
                Save(aNewEquipments, aOldEquipments)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Gets the numbers of Equipments having the Equipment type equal with  eqtp
        ''' </summary>
        ''' <param name="eqtp">RndvEqTp</param>
        ''' <returns>the number of Equipment/Equipment Type links</returns>
        Private Function GetEquipmentTypeEquipmentsCount(eqtp As Decimal?) As Integer
            ' EQ_TP must have a value, because .Value throws when it is Nothing.
            Return Session.Context.RndvEqEqTp.Where(Function(x) x.EQ_TP = eqtp.Value).Count
        End Function
        ''' <summary>
        ''' Adds/Removes the links between the Equipments and the Equipment Type
        ''' </summary>
        ''' <param name="aNewEquipments">the TypeEquipments to be updated </param>
        ''' <param name="aOldEquipments">the TypeEquipments old state </param>
        Private Sub Save(aNewEquipments As IEnumerable(Of EquipmentTypeLinkDTO), aOldEquipments As ICollection(Of EquipmentTypeLinkDTO))
            For Each lNewEqEqTp As EquipmentTypeLinkDTO In aNewEquipments
                ' Sequence is part of the match. A link whose sequence changed is not matched; it
                ' is added under the new sequence, and the old entry is removed afterwards.
                Dim lOldEqtp = aOldEquipments.FirstOrDefault(Function(aOldEquipment) aOldEquipment.EQ_TP.Equals(lNewEqEqTp.EQ_TP) AndAlso
                                                  aOldEquipment.ParentId.Equals(lNewEqEqTp.ParentId) AndAlso
                                                  aOldEquipment.ParentVersion.Equals(lNewEqEqTp.ParentVersion) AndAlso
                                                  aOldEquipment.Sequence.Equals(lNewEqEqTp.Sequence))
                If lOldEqtp IsNot Nothing Then
                    ' This removes the item from the caller's old list. Whatever is left after the
                    ' loop is treated as links to delete.
                    aOldEquipments.Remove(lOldEqtp)
                End If
                ' This is called for matched links too. AddAssociation skips links that already
                ' exist, so unchanged links get no duplicate and no audit entry.
                AddAssociation(lNewEqEqTp)
            Next
            RemoveAssociations(aOldEquipments)
        End Sub

        ''' <summary>
        ''' Created the link between an Equipment and an Equipment Type
        ''' </summary>
        ''' <param name="aEqEqTpDto">the Equipment/Equipment Type link</param>
        Private Sub AddAssociation(aEqEqTpDto As EquipmentTypeLinkDTO)
            ' A link is identified by equipment ID, equipment version, type and sequence together.
            If Session.Context.RndvEqEqTp.FindFast(Session.Context, aEqEqTpDto.ParentId, aEqEqTpDto.ParentVersion, aEqEqTpDto.EQ_TP, aEqEqTpDto.Sequence) Is Nothing Then

                Dim lDbEqEqEqTp = New RndvEqEqTp With {.EQ = aEqEqTpDto.ParentId, .VERSION = aEqEqTpDto.ParentVersion, .EQ_TP = aEqEqTpDto.EQ_TP, .SEQ = aEqEqTpDto.Sequence}
                Session.Context.RndvEqEqTp.AddFast(Session.Context, lDbEqEqEqTp)
                ' The type navigation is set on the new link, and the audit description below uses
                ' the equipment and type short descriptions.
                lDbEqEqEqTp.RndvEqTp = Session.Context.RndvEqTp.FindFast(Session.Context, lDbEqEqEqTp.EQ_TP)
                lDbEqEqEqTp.WHAT = What.Adds.ToString
                Dim lEqTp As RndvEqTp = Session.Context.RndvEqTp.FindFast(Session.Context, aEqEqTpDto.EQ_TP)
                Dim lDbEq As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEqEqTpDto.ParentId, aEqEqTpDto.ParentVersion)
                lDbEqEqEqTp.WHAT = What.Adds.ToString
                Dim lParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
                lParams.Add("SHORT_DESC", lDbEq.SHORT_DESC)
                lParams.Add("EQTP_SHORT_DESC", lEqTp.SHORT_DESC)
                lDbEqEqEqTp.SetAuditWhatDescription(lDbEqEqEqTp.WHAT, Session, Nothing, lParams)
            End If
        End Sub
        ''' <summary>
        ''' Deletes Links between Equipment and Equipment Type
        ''' </summary>
        ''' <param name="aOldEquipments">Old Equipment types to be deleted </param>
        Private Sub RemoveAssociations(aOldEquipments As IEnumerable(Of EquipmentTypeLinkDTO))
            For Each lOldEqTp As EquipmentTypeLinkDTO In aOldEquipments
                Dim lEq As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, lOldEqTp.ParentId, lOldEqTp.ParentVersion)
                Dim lDbEq_EqTp As RndvEqEqTp = Session.Context.RndvEqEqTp.FindFast(Session.Context, lOldEqTp.ParentId, lOldEqTp.ParentVersion, lOldEqTp.EQ_TP, lOldEqTp.Sequence)
                ' The link is removed only when both the equipment and the link are found.
                ' Otherwise no history is written for it.
                If lDbEq_EqTp IsNot Nothing And lEq IsNot Nothing Then
                    lEq.RndvEqEqTp.Remove(lDbEq_EqTp)
                    Dim lEqTp As RndvEqTp = Session.Context.RndvEqTp.FindFast(Session.Context, lOldEqTp.EQ_TP)

                    ' The history entry goes on the equipment, because the link entity itself is
                    ' removed.
                    lEq.WHAT = What.EquipmentTypeDelete.ToString
                    Dim lParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()

                    lParams.Add("EQTP_SHORT_DESC", lEqTp.SHORT_DESC)
                    Dim lMessage As String = HistoryManagerObject.GetWhatDescription(lEq, What.EquipmentTypeDelete.ToString, Nothing, lParams)
                    ' The two format arguments fill the message placeholders with "Equipment" and
                    ' an empty string.
                    HistoryObject.AddHistoryToEntity(lEq, (What.EquipmentTypeDelete).GetDescription, String.Format(lMessage, "Equipment", ""), "")
                End If
            Next
        End Sub

        Private mHistoryManager As HistoryManager
        ''' <summary>
        ''' Gets the History Manager implementation
        ''' </summary>
        Private ReadOnly Property HistoryManagerObject As HistoryManager
            Get
                If mHistoryManager Is Nothing Then
                    ' This is created on first use and then reused for this instance.
                    mHistoryManager = New HistoryManager(Session)
                End If
                Return mHistoryManager
            End Get
        End Property

        Private mHistory As History.History
        ''' <summary>
        ''' Gets the History implementation
        ''' </summary>
        Public ReadOnly Property HistoryObject As History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        ''' <summary>
        ''' Gets the Equipment type entity from the cached list of Equipments types or if it is not 
        ''' existing into the context, loads it into the context
        ''' </summary>
        ''' <param name="aEquipmentId">the Equipment type ID to be retrieved</param>
        ''' <returns>the Equipment type entity</returns>
        Private Function GetOrAddEquipmentType(aEquipmentId As Decimal) As RndvEqTp
            ' The cache lives for the life of this instance. A type that is not found is cached as
            ' Nothing, so the error below is logged again on each lookup and the placeholder is
            ' never cached.
            Dim lEquipmentType = mEquipmentTypes.GetOrAdd(aEquipmentId, Function() Session.Context.RndvEqTp.FindFast(Session.Context, aEquipmentId))
            If lEquipmentType Is Nothing Then
                Log.Error($"The EquipmentType with ID: {aEquipmentId} does not exist in the database.")
                ' This placeholder with empty descriptions lets the type list be built even when a
                ' linked type is missing.
                lEquipmentType = New RndvEqTp With {.EQ_TP = aEquipmentId, .SHORT_DESC = String.Empty, .DESCRIPTION = String.Empty}
            End If

            Return lEquipmentType
        End Function
    End Class
End Namespace
