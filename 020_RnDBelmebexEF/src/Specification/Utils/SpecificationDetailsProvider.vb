' Exposes one specification's header values and related rows through the
' ISpecificationDetailsProvider interface. Header values, attribute DTOs and info card DTOs come
' from the SpecificationFullDTO given to the constructor. Material locations and attributes are
' queried from the session context's sets. Every other row is read from the Entity Framework
' change tracker, keeping only entries in Added state. As a result, those methods see only rows
' added to this context and not yet saved; once SaveChanges marks them Unchanged, they return
' empty lists or Nothing. Lookups narrow level by level, from info card node to info item node to
' parameter sequence, each taking the keys of the level above.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces

Namespace Specification.Utils
    Public Class SpecificationDetailsProvider
        Implements ISpecificationDetailsProvider

        ''' <summary>
        ''' Supplies the context whose change tracker and sets every query method reads.
        ''' </summary>
        Protected Session As ISession(Of RnDConnection)
        Protected mSpecificationDTO As SpecificationFullDTO

        Public ReadOnly Property SpecificationId As Decimal Implements ISpecificationDetailsProvider.SpecificationId
            Get
                ' Reads .Value, so the DTO must carry an ID before this property is used. Every
                ' tracker query that filters on SP also depends on it.
                Return mSpecificationDTO.ID.Value
            End Get
        End Property

        Public ReadOnly Property SpecificationVersion As Decimal Implements ISpecificationDetailsProvider.SpecificationVersion
            Get
                Return mSpecificationDTO.Version.Value
            End Get
        End Property

        ''' <summary>
        ''' Nothing is queried here; each later call reads the session and DTO at call time.
        ''' Entities added to the context after construction are therefore still found.
        ''' </summary>
        Sub New(ByVal session As ISession(Of RnDConnection), ByVal aSourceSpecification As SpecificationFullDTO)
            Me.Session = session
            Me.mSpecificationDTO = aSourceSpecification
        End Sub

        Public ReadOnly Property FrameId As Decimal Implements ISpecificationDetailsProvider.FrameId
            Get
                Return mSpecificationDTO.FrameId
            End Get
        End Property

        Public ReadOnly Property FrameVersion As Decimal Implements ISpecificationDetailsProvider.FrameVersion
            Get
                Return mSpecificationDTO.FrameVersion
            End Get
        End Property

        Public ReadOnly Property Context As Decimal Implements ISpecificationDetailsProvider.Context
            Get
                Return mSpecificationDTO.Context
            End Get
        End Property

        Public ReadOnly Property SpecificationValue As String Implements ISpecificationDetailsProvider.SpecificationValue
            Get
                Return mSpecificationDTO.SpecificationValue
            End Get
        End Property


        Public Function GetSpecificationDTO() As SpecificationFullDTO Implements ISpecificationDetailsProvider.GetSpecificationDTO
            Return mSpecificationDTO
        End Function

        Public Function GetSpecificationAttributeEntities() As List(Of RndvSpAu) Implements ISpecificationDetailsProvider.GetSpecificationAttributeEntities
            ' Entries(Of T) enumerates entities already tracked in memory rather than querying the
            ' database. With no OrderBy, the result follows tracker enumeration order.
            Return (From e In Session.Context.ChangeTracker.Entries(Of RndvSpAu)
                    Where e.State = EntityState.Added AndAlso
                     e.Entity.SP = Me.SpecificationId AndAlso
                     e.Entity.SP_VERSION = Me.SpecificationVersion
                    Select e.Entity()
                    ).ToList()
        End Function

        Public Function GetSpecificationAttributeDTOs() As List(Of AttributeDTO) Implements ISpecificationDetailsProvider.GetSpecificationAttributeDTOs
            ' ToList returns a new list, so callers can add or remove items without changing the
            ' DTO's own collection; the elements themselves are shared.
            Return mSpecificationDTO.Attributes.ToList()
        End Function

        Public Function GetMaterialLocations() As List(Of RndvMaterialLo) Implements ISpecificationDetailsProvider.GetMaterialLocations
            ' Unlike the tracker-based methods, this queries the context's set by the DTO's
            ' MaterialId, so it is not limited to entries in Added state.
            Return (From mLo In Session.Context.RndvMaterialLo
                    Where mLo.MA = mSpecificationDTO.MaterialId).ToList()
        End Function

        Public Function GetInfoCardEntities() As List(Of SpecificationInfoCardRecord) Implements ISpecificationDetailsProvider.GetInfoCardEntities
            ' Sorting by ICNODE yields cards in node order, so a caller can walk them and pass
            ' each ICNODE to GetTargetInfoFieldEntities.
            Return (From x In Session.Context.ChangeTracker.Entries(Of SpecificationInfoCardRecord)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SP = Me.SpecificationId AndAlso
                        x.Entity.SP_VERSION = Me.SpecificationVersion
                    Select x.Entity
                    ).OrderBy(Function(x) x.ICNODE).ToList()
        End Function

        Public Function GetInfoCardDtoBy(ByVal aIcId As Decimal, ByVal aIcNode As Decimal) As InfoCardFullDTO Implements ISpecificationDetailsProvider.GetInfoCardDtoBy
            ' Both keys must match; for example, aIcId 5 with aIcNode 2 picks the card with ID 5
            ' at node 2 even if ID 5 also sits at node 1. AndAlso evaluates the node only once the
            ' ID matches. Returns Nothing when no card matches.
            Return mSpecificationDTO.InfoCards.FirstOrDefault(Function(x) x.ID.Value = aIcId AndAlso x.InfoCardNodeNumber.Value = aIcNode)
        End Function

        Public Function GetTargetInfoFieldEntities(ByVal aIcNode As Decimal) As List(Of SpecificationInfoItemRecord) Implements ISpecificationDetailsProvider.GetTargetInfoFieldEntities
            ' Returns the info items under one card node, ordered by IINODE. OrderBy runs on the
            ' entries and Select unwraps them afterwards, so the order is kept.
            Return (From x In Session.Context.ChangeTracker.Entries(Of SpecificationInfoItemRecord)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SP = Me.SpecificationId AndAlso
                        x.Entity.SP_VERSION = Me.SpecificationVersion AndAlso
                        x.Entity.ICNODE = aIcNode
                    ).OrderBy(Function(x) x.Entity.IINODE).Select(Function(x) x.Entity).ToList()
        End Function

        Public Function GetParameterEntitiesOf(ByVal aIcNode As Decimal, ByVal aIiNode As Decimal) As List(Of RndvSpIiPpsgRow) Implements ISpecificationDetailsProvider.GetParameterEntitiesOf
            ' Third lookup level: parameter rows for one card node and item node, ordered by
            ' ORDER_NUMBER. Cells under a given PR_SEQ are fetched separately with
            ' GetParameterCellEntitiesOf.
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpIiPpsgRow)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SP = Me.SpecificationId AndAlso
                        x.Entity.SP_VERSION = Me.SpecificationVersion AndAlso
                        x.Entity.ICNODE = aIcNode AndAlso
                        x.Entity.IINODE = aIiNode
                    ).OrderBy(Function(x) x.Entity.ORDER_NUMBER).Select(Function(x) x.Entity).ToList()
        End Function

        Public Function GetParameterCellEntitiesOf(ByVal aIcNode As Decimal, ByVal aIiNode As Decimal, ByVal aPrSeq As Decimal) As List(Of RndvSpIiPpsgCell) Implements ISpecificationDetailsProvider.GetParameterCellEntitiesOf
            ' All five keys must match. The cells come back sorted by LY_SEQ.
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpIiPpsgCell)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SP = Me.SpecificationId AndAlso
                        x.Entity.SP_VERSION = Me.SpecificationVersion AndAlso
                        x.Entity.ICNODE = aIcNode AndAlso
                        x.Entity.IINODE = aIiNode AndAlso
                        x.Entity.PR_SEQ = aPrSeq
                    Select x.Entity).OrderBy(Function(x) x.LY_SEQ).ToList()
        End Function

        Public Function SpreadsheetCellEntitiesOf(ByVal aIcnode As Decimal, ByVal aIinode As Decimal) As List(Of RndvSpIiSpreadSheetCell) Implements ISpecificationDetailsProvider.SpreadsheetCellEntitiesOf

            ' No ordering is applied here, so cells arrive in tracker order. Callers that need row
            ' or column order must sort the list themselves.
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpIiSpreadSheetCell)
                    Where x.State = EntityState.Added AndAlso
                     x.Entity.SP = Me.SpecificationId AndAlso
                     x.Entity.SP_VERSION = Me.SpecificationVersion AndAlso
                     x.Entity.ICNODE = aIcnode AndAlso
                     x.Entity.IINODE = aIinode
                    Select x.Entity()).ToList()


        End Function

        Public Function SpreadsheetEntityOf(ByVal aIcnode As Decimal, ByVal aIinode As Decimal) As RndvSpIiSpreadSheet Implements ISpecificationDetailsProvider.SpreadsheetEntityOf
            ' FirstOrDefault returns Nothing when no spreadsheet was added for this card and item
            ' node. If several match, it returns the first one the tracker enumerates.
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpIiSpreadSheet)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SP = Me.SpecificationId AndAlso
                        x.Entity.SP_VERSION = Me.SpecificationVersion AndAlso
                        x.Entity.ICNODE = aIcnode AndAlso
                        x.Entity.IINODE = aIinode
                    Select x.Entity).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Unlike the queries above, this filters only by SS_ID and not by SP or SP_VERSION. Any
        ''' added row carrying that spreadsheet id is returned, in tracker order.
        ''' </summary>
        Public Function SpreadsheetRowsOf(ByVal Id As Decimal) As List(Of RndvSpreadSheetOpRow) Implements ISpecificationDetailsProvider.SpreadsheetRowsOf
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpreadSheetOpRow)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SS_ID = Id
                    Select x.Entity).ToList()
        End Function

        ''' <summary>
        ''' Same filtering as SpreadsheetRowsOf: added columns matched on SS_ID alone, in tracker
        ''' order.
        ''' </summary>
        Public Function SpreadsheetColumnsOf(ByVal Id As Decimal) As List(Of RndvSpreadSheetOpColumn) Implements ISpecificationDetailsProvider.SpreadsheetColumnsOf
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvSpreadSheetOpColumn)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.SS_ID = Id
                    Select x.Entity).ToList()
        End Function

        Public Function GetMaterialAttributes() As List(Of RndvMaterialAu) Implements ISpecificationDetailsProvider.GetMaterialAttributes
            ' Like GetMaterialLocations, this queries the context's set by MaterialId rather than
            ' reading the change tracker.
            Return (From mAu In Session.Context.RndvMaterialAu
                    Where mAu.MA = mSpecificationDTO.MaterialId).ToList()
        End Function

        Public Function GetNewMaterial() As RndvMaterial Implements ISpecificationDetailsProvider.GetNewMaterial
            ' Finds the material only if it was added to this context and not yet saved. A
            ' material that already exists in the database yields Nothing.
            Return (From x In Session.Context.ChangeTracker.Entries(Of RndvMaterial)
                    Where x.State = EntityState.Added AndAlso
                        x.Entity.MA = mSpecificationDTO.MaterialId
                    Select x.Entity()).FirstOrDefault()
        End Function

    End Class
End Namespace
