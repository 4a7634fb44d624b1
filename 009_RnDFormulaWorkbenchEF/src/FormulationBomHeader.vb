' Reads, creates, updates and copies the BOM header row keyed by a request number, working through
' the session's database context. Reads, SaveOrUpdate and CopyBomHeader all locate rows through
' GetFormulationBomHeaderEntity. SaveOrUpdate chooses Update for an existing row and Save for a
' new one. No method here calls SaveChanges, so the caller must commit the session afterwards.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF.ExtensionMethods

Public Class FormulationBomHeader : Inherits BusinessObject : Implements IFormulationBomHeader

    Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

	Public Function GetFormulationBomHeaderEntity(aRequest As Decimal) As RndvFmBomHeader Implements IFormulationBomHeader.GetFormulationBomHeaderEntity
        ' Find searches by primary key, here the request number, and returns Nothing when no row
        ' matches.
        Return Session.Context.RndvFmBomHeader.Find(aRequest)
    End Function

    Public Function GetFormulationBomHeader(aRequest As Decimal) As FormulationBomHeaderDTO Implements IFormulationBomHeader.GetFormulationBomHeader

        Dim bomHeaderEntity = GetFormulationBomHeaderEntity(aRequest)
		Dim bomHeader = New FormulationBomHeaderDTO
        If bomHeaderEntity IsNot Nothing Then
            bomHeader = CustomMapper.Map(bomHeaderEntity, bomHeader)
        Else
            ' Returns Nothing rather than an empty DTO, so callers can tell a missing header from
            ' a blank one.
            bomHeader = Nothing
        End If

        Return bomHeader
    End Function

    Public Sub SaveOrUpdate(aFormulationBomHeader As FormulationBomHeaderDTO) Implements IFormulationBomHeader.SaveOrUpdate
        ' A Nothing argument is ignored without error.
        If aFormulationBomHeader IsNot Nothing Then
            Dim bomHeader = GetFormulationBomHeaderEntity(aFormulationBomHeader.Request)
            If bomHeader IsNot Nothing Then 'Update
                ' Update edits the entity the context already tracks, so the request key itself is
                ' never changed.
                Update(bomHeader, aFormulationBomHeader)
            Else
                Save(aFormulationBomHeader)
            End If
        End If
    End Sub

    Function CopyBomHeader(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulationBomHeaderDTO Implements IFormulationBomHeader.CopyBomHeader
        Dim sourceBomHeaderDTO = GetFormulationBomHeader(aSourceRequestId)
        Dim copiedHeader As FormulationBomHeaderDTO = Nothing

        If sourceBomHeaderDTO IsNot Nothing Then
            ' Only Alternative, BomUsage and Location carry over; Request is replaced by the
            ' destination number.
            copiedHeader = New FormulationBomHeaderDTO With {
                    .Request = aDestinationRequestId,
                    .Alternative = sourceBomHeaderDTO.Alternative,
                    .BomUsage = sourceBomHeaderDTO.BomUsage,
                    .Location = sourceBomHeaderDTO.Location
                }
            Save(copiedHeader)
        End If
        ' Nothing when the source request has no header, and then nothing is added.
        Return copiedHeader
    End Function

    Private Sub Save(ByVal aFormulationBomHeader As FormulationBomHeaderDTO)

        Dim formulationBomHeaderEntity As New RndvFmBomHeader
        formulationBomHeaderEntity = CustomMapper.Map(Of FormulationBomHeaderDTO, RndvFmBomHeader)(aFormulationBomHeader, formulationBomHeaderEntity)
        Session.Context.RndvFmBomHeader.AddFast(Session.Context, formulationBomHeaderEntity)
    End Sub

    Private Sub Update(ByVal aFormulationBomHeaderFromDb As RndvFmBomHeader, ByVal aFormulationBomHeader As FormulationBomHeaderDTO)
        ' The entity's LO column holds the DTO's Location.
        aFormulationBomHeaderFromDb.LO = aFormulationBomHeader.Location
        aFormulationBomHeaderFromDb.ALTERNATIVE = aFormulationBomHeader.Alternative
        aFormulationBomHeaderFromDb.BOM_USAGE = aFormulationBomHeader.BomUsage
    End Sub


End Class
