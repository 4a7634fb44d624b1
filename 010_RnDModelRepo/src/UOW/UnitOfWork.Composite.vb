Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Model.Repo.Repositories

Namespace UOW

  ''' <summary>
  ''' Unit of work over one RnDConnection context, owned by one session. Every repository it hands
  ''' out is built on that same context. Entities added, changed or removed through any of them are
  ''' therefore tracked together and written by a single SaveChanges call. Each repository is
  ''' created the first time its property is read and is then reused until this instance is
  ''' disposed.
  ''' </summary>
  Public Class UnitOfWork
    Implements IUnitOfWork

#Region "Implementation variables"

    ''' <summary>
    ''' Taken from mSession in the constructor and passed to every repository below. Dispose
    ''' releases it.
    ''' </summary>
    Private mContext As RnDConnection
    ''' <summary>
    ''' Created by the constructor. TransactionId, SaveChanges, the event methods and
    ''' GetDatabaseConnectionName all go through it.
    ''' </summary>
    Private mSession As ISession(Of RnDConnection)
    ''' <summary>
    ''' Stays Nothing until EventFactory is first read.
    ''' </summary>
    Private mEventFactory As RnD.BusinessLayer.EF.Utilities.EventFactory

#End Region

    ''' <summary>
    ''' Name of the output parameter given to RndprGetSeqNextValue in GetSequence. It has to match
    ''' the parameter name used by that function import on RnDConnection.
    ''' </summary>
    Private Const ANSEQ_PARAMNAME As String = "anSeq"
    ''' <summary>
    ''' Not part of IUnitOfWork. It is built on first read with this unit of work's session and
    ''' reused afterwards, so InsertEvent and InsertEventInNewTransaction always share one factory.
    ''' </summary>
    Public ReadOnly Property EventFactory As RnD.BusinessLayer.EF.Utilities.EventFactory
      Get
        ' The factory is given Session, not the context, so it is bound to the same session the
        ' events are inserted through.
        If mEventFactory Is Nothing Then mEventFactory = New RnD.BusinessLayer.EF.Utilities.EventFactory(Session)
        ' Dispose does not clear this field, so a factory built before Dispose is still returned
        ' after it. That factory holds Session, not mContext, and Dispose has already released the
        ' context that Session handed to this class.
        Return mEventFactory
      End Get
    End Property
    ''' <summary>
    ''' Opens the session in DatabaseAccessMode.User with the given time zone. aSourceConnection and
    ''' aIsGsmSession are passed through unchanged; when omitted they are Nothing and False.
    ''' </summary>
    Public Sub New(aConnectionString As String, aTimeZone As TimeZone.TimeZoneId, Optional aSourceConnection As String = Nothing, Optional aIsGsmSession As Boolean = False)
      ' The session is built first because mContext is read from it on the next step. The access
      ' mode is fixed to DatabaseAccessMode.User; only the connection string, the time zone and
      ' the two optional values vary. aSourceConnection is passed under the name
      ' aSourceConnectionName. If the Session constructor throws, the exception leaves New, no
      ' instance exists and there is nothing to dispose. Each UnitOfWork built this way opens its
      ' own session, so two instances never share a context or a cached repository.
      mSession = New Session(aConnectionString, DatabaseAccessMode.User, aTimeZone, aSourceConnectionName:=aSourceConnection, aIsGsmSession:=aIsGsmSession)
      ' Read once here. Every repository below is built on this field, and nothing in this class
      ' assigns it again, so they all share the session's context.
      mContext = mSession.Context
    End Sub

#Region "RnD Entities Repositories"

#Region "AttributeDefinition"

    ''' <summary>
    ''' The fields in this and every following region keep one rule: a field stays Nothing until its
    ''' property is first read, and after that the same repository object is returned for the rest
    ''' of this unit of work. Nothing resets these fields, so a repository built before Dispose is
    ''' still returned after it.
    ''' </summary>
    Private mAttributeDefinitionRepository As IRepository(Of RndvAu)
    ''' <summary>
    ''' Backs AttributeHistoryRepository. Its type, RndvAuHs, is distinct from RndvAu, so this field
    ''' never holds the same object as mAttributeDefinitionRepository.
    ''' </summary>
    Private mAttributeHistoryRepository As IRepository(Of RndvAuHs)
    Private mAttributeDefinitionListTypeRepository As IRepository(Of RndvAuList)
    ''' <summary>
    ''' Backs AttributeDefinitionSqlTypeRepository. It pairs with
    ''' mAttributeDefinitionListTypeRepository on the line above, and each is filled only by its own
    ''' property.
    ''' </summary>
    Private mAttributeDefinitionSqlTypeRepository As IRepository(Of RndvAuSql)

    ''' <summary>
    ''' All repository getters in this class use this unsynchronized check-then-assign. One
    ''' repository per property holds only while the unit of work is used from one thread at a time.
    ''' Each getter passes mContext, so the repository shares the context of the session.
    ''' </summary>
    Public ReadOnly Property AttributeDefinitionRepository() As IRepository(Of RndvAu) Implements IUnitOfWork.AttributeDefinitionRepository
      Get
        ' Worked case: the first read finds the field Nothing and stores a new repository, call it
        ' A. The second and every later read skip this branch and return A. A unit of work that
        ' never reads this property never creates the object at all, so the constructor stays
        ' cheap however many properties the class has.
        If mAttributeDefinitionRepository Is Nothing Then
          ' mContext is the object the constructor read from mSession.Context, and no code in this
          ' class reassigns it. This repository therefore sits on the same context as every other
          ' property and as GetRepository.
          mAttributeDefinitionRepository = New Repositories.GenericRepository(Of RndvAu)(mContext)
        End If
        ' Callers receive the field typed as IRepository(Of RndvAu). Only the interface members
        ' are visible to them unless they cast to GenericRepository.
        Return mAttributeDefinitionRepository
      End Get
    End Property

    ''' <summary>
    ''' Built on the same context as AttributeDefinitionRepository. A definition and its history
    ''' rows added in one unit of work are saved by the same SaveChanges call.
    ''' </summary>
    Public ReadOnly Property AttributeHistoryRepository() As IRepository(Of RndvAuHs) Implements IUnitOfWork.AttributeHistoryRepository
      Get
        ' This property has its own field. Reading AttributeDefinitionRepository does not create
        ' the history repository, and reading this one does not create the definition repository.
        If mAttributeHistoryRepository Is Nothing Then
          mAttributeHistoryRepository = New Repositories.GenericRepository(Of RndvAuHs)(mContext)
        End If
        ' The history repository is returned by reference. A caller that keeps it past Dispose
        ' holds an object whose context has been released.
        Return mAttributeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Bound through Implements to IUnitOfWork.AttributeDefinitionListTypeRepository. Code that
    ''' holds only an IUnitOfWork reaches RndvAuList rows under that interface name, so renaming
    ''' this property must keep the Implements target valid or the class no longer compiles.
    ''' </summary>
    Public ReadOnly Property AttributeDefinitionListTypeRepository() As IRepository(Of RndvAuList) Implements IUnitOfWork.AttributeDefinitionListTypeRepository
      Get
        If mAttributeDefinitionListTypeRepository Is Nothing Then
          mAttributeDefinitionListTypeRepository = New Repositories.GenericRepository(Of RndvAuList)(mContext)
        End If
        Return mAttributeDefinitionListTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvAuSql. The list-type property above wraps RndvAuList; the two are separate types
    ''' with separate fields, and each is built on its own first read.
    ''' </summary>
    Public ReadOnly Property AttributeDefinitionSqlTypeRepository() As IRepository(Of RndvAuSql) Implements IUnitOfWork.AttributeDefinitionSqlTypeRepository
      Get
        If mAttributeDefinitionSqlTypeRepository Is Nothing Then
          mAttributeDefinitionSqlTypeRepository = New Repositories.GenericRepository(Of RndvAuSql)(mContext)
        End If
        Return mAttributeDefinitionSqlTypeRepository
      End Get
    End Property

#End Region

#Region "InfoProfile"

    ''' <summary>
    ''' Twelve repositories for info profiles and their parts. InfoProfileAccessRights follows the
    ''' same lazy pattern even though its name drops the Repository suffix.
    ''' </summary>
    Private mInfoProfileRepository As IRepository(Of RndvIp)
    Private mInfoProfileAttributesRepository As IRepository(Of RndvIpAu)
    Private mInfoProfileInfoFieldsRepository As IRepository(Of RndvIpIe)
    Private mInfoProfileInfoFieldsSpreadSheetRepository As IRepository(Of RndvIpIeSpreadSheet)
    Private mInfoProfileInfoFieldsFormulasRepository As IRepository(Of RndvIpIeFormula)
    Private mInfoProfileInfoFieldsPsRepository As IRepository(Of RndvIpIePs)
    Private mInfoProfileInfoFieldAttributesRepository As IRepository(Of RndvIpIeAu)
    Private mInfoProfileInfoFieldParameterAttributesRepository As IRepository(Of RndvIpIePsAu)
    Private mInfoProfileInfoFieldParameterDynamicAttributesRepository As IRepository(Of RndvIpIePsDa)
    Private mInfoProfileHistoryRepository As IRepository(Of RndvIpHs)
    Private mInfoProfileAccessRights As IRepository(Of RndvIpAc)
    Private mInfoProfileInfoFieldSpreadSheetCellRepository As IRepository(Of RndvIpIeSpreadSheetCell)

    ''' <summary>
    ''' Shares the context with all the InfoProfile child repositories below, so a profile and its
    ''' attributes, fields and spreadsheet rows are written together.
    ''' </summary>
    Public ReadOnly Property InfoProfileRepository() As IRepository(Of RndvIp) Implements IUnitOfWork.InfoProfileRepository
      Get
        ' Reading the profile repository creates only this one object. The other eleven
        ' InfoProfile repositories each wait for their own property to be read.
        If mInfoProfileRepository Is Nothing Then
          mInfoProfileRepository = New Repositories.GenericRepository(Of RndvIp)(mContext)
        End If
        Return mInfoProfileRepository
      End Get
    End Property

    ''' <summary>
    ''' RndvIpHs rows go through this repository, which is distinct from the RndvIp repository of
    ''' InfoProfileRepository. Both are constructed on mContext.
    ''' </summary>
    Public ReadOnly Property InfoProfileHistoryRepository() As IRepository(Of RndvIpHs) Implements IUnitOfWork.InfoProfileHistoryRepository
      Get
        If mInfoProfileHistoryRepository Is Nothing Then
          mInfoProfileHistoryRepository = New Repositories.GenericRepository(Of RndvIpHs)(mContext)
        End If
        Return mInfoProfileHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIpAu. AttributeDefinitionRepository wraps RndvAu, a different type, so the two
    ''' properties never return the same instance.
    ''' </summary>
    Public ReadOnly Property InfoProfileAttributesRepository() As IRepository(Of RndvIpAu) Implements IUnitOfWork.InfoProfileAttributesRepository
      Get
        If mInfoProfileAttributesRepository Is Nothing Then
          mInfoProfileAttributesRepository = New Repositories.GenericRepository(Of RndvIpAu)(mContext)
        End If
        Return mInfoProfileAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' RndvIpIeAu here, RndvIeAu in InfoFieldAttributesRepository and RndvIpAu in
    ''' InfoProfileAttributesRepository are three distinct types with three distinct backing fields.
    ''' Picking the wrong property gives a repository of the wrong entity type, which the compiler
    ''' catches through the generic argument.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldAttributesRepository() As IRepository(Of RndvIpIeAu) Implements IUnitOfWork.InfoProfileInfoFieldAttributesRepository
      Get
        If mInfoProfileInfoFieldAttributesRepository Is Nothing Then
          mInfoProfileInfoFieldAttributesRepository = New Repositories.GenericRepository(Of RndvIpIeAu)(mContext)
        End If
        Return mInfoProfileInfoFieldAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIpIePsAu. The RndvIpIePs rows themselves have their own repository in
    ''' InfoProfileInfoFieldsPsRepository.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldParameterAttributesRepository() As IRepository(Of RndvIpIePsAu) Implements IUnitOfWork.InfoProfileInfoFieldParameterAttributesRepository
      Get
        If mInfoProfileInfoFieldParameterAttributesRepository Is Nothing Then
          mInfoProfileInfoFieldParameterAttributesRepository = New Repositories.GenericRepository(Of RndvIpIePsAu)(mContext)
        End If
        Return mInfoProfileInfoFieldParameterAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' RndvIpIePsDa differs from the RndvIpIePsAu property just above only in its type. Each is
    ''' cached in its own field.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldParameterDynamicAttributesRepository() As IRepository(Of RndvIpIePsDa) Implements IUnitOfWork.InfoProfileInfoFieldParameterDynamicAttributesRepository
      Get
        If mInfoProfileInfoFieldParameterDynamicAttributesRepository Is Nothing Then
          mInfoProfileInfoFieldParameterDynamicAttributesRepository = New Repositories.GenericRepository(Of RndvIpIePsDa)(mContext)
        End If
        Return mInfoProfileInfoFieldParameterDynamicAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIpIe. InfoFieldDefinitionRepository wraps RndvIe, so although the names overlap,
    ''' the two properties return repositories of different entity types.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldsRepository() As IRepository(Of RndvIpIe) Implements IUnitOfWork.InfoProfileInfoFieldsRepository
      Get
        If mInfoProfileInfoFieldsRepository Is Nothing Then
          mInfoProfileInfoFieldsRepository = New Repositories.GenericRepository(Of RndvIpIe)(mContext)
        End If
        Return mInfoProfileInfoFieldsRepository
      End Get
    End Property

    ''' <summary>
    ''' The property spells Spreadsheet with a lower-case s, while its field spells SpreadSheet.
    ''' Visual Basic ignores case in identifiers, so a search for either spelling finds both.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldsSpreadsheetRepository() As IRepository(Of RndvIpIeSpreadSheet) Implements IUnitOfWork.InfoProfileInfoFieldsSpreadsheetRepository
      Get
        If mInfoProfileInfoFieldsSpreadSheetRepository Is Nothing Then
          mInfoProfileInfoFieldsSpreadSheetRepository = New Repositories.GenericRepository(Of RndvIpIeSpreadSheet)(mContext)
        End If
        Return mInfoProfileInfoFieldsSpreadSheetRepository
      End Get
    End Property

    ''' <summary>
    ''' By name, RndvIpIeFormula rows are reached only through this property. GetRepository(Of
    ''' RndvIpIeFormula) would give another object for the same type on the same context.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldsFormulasRepository() As IRepository(Of RndvIpIeFormula) Implements IUnitOfWork.InfoProfileInfoFieldsFormulasRepository
      Get
        If mInfoProfileInfoFieldsFormulasRepository Is Nothing Then
          mInfoProfileInfoFieldsFormulasRepository = New Repositories.GenericRepository(Of RndvIpIeFormula)(mContext)
        End If
        Return mInfoProfileInfoFieldsFormulasRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIpIePs. The types RndvIpIePsAu and RndvIpIePsDa extend this name and have
    ''' repositories of their own; all three are built independently.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldsPsRepository() As IRepository(Of RndvIpIePs) Implements IUnitOfWork.InfoProfileInfoFieldsPsRepository
      Get
        If mInfoProfileInfoFieldsPsRepository Is Nothing Then
          mInfoProfileInfoFieldsPsRepository = New Repositories.GenericRepository(Of RndvIpIePs)(mContext)
        End If
        Return mInfoProfileInfoFieldsPsRepository
      End Get
    End Property

    ''' <summary>
    ''' The Implements clause binds this property to IUnitOfWork.InfoProfileAccessRights. Callers
    ''' reach RndvIpAc through that interface name, not through a name ending in Repository.
    ''' </summary>
    Public ReadOnly Property InfoProfileAccessRights() As IRepository(Of RndvIpAc) Implements IUnitOfWork.InfoProfileAccessRights
      Get
        If mInfoProfileAccessRights Is Nothing Then
          mInfoProfileAccessRights = New Repositories.GenericRepository(Of RndvIpAc)(mContext)
        End If
        Return mInfoProfileAccessRights
      End Get
    End Property

    ''' <summary>
    ''' RndvIpIeSpreadSheetCell is a separate type from RndvIpIeSpreadSheet. Cells and their
    ''' spreadsheet rows use two repositories over the same context.
    ''' </summary>
    Public ReadOnly Property InfoProfileInfoFieldSpreadSheetCellRepository() As IRepository(Of RndvIpIeSpreadSheetCell) Implements IUnitOfWork.InfoProfileInfoFieldSpreadSheetCellRepository
      Get
        If mInfoProfileInfoFieldSpreadSheetCellRepository Is Nothing Then
          mInfoProfileInfoFieldSpreadSheetCellRepository = New Repositories.GenericRepository(Of RndvIpIeSpreadSheetCell)(mContext)
        End If
        Return mInfoProfileInfoFieldSpreadSheetCellRepository
      End Get
    End Property

#End Region

#Region "InfoFieldDefinition"
    ''' <summary>
    ''' Repositories for info field definitions and their list, SQL, spin, layout and parameter
    ''' profile variants. All are created lazily on the shared context.
    ''' </summary>
    Private mInfoFieldDefinitionRepository As IRepository(Of RndvIe)
    ''' <summary>
    ''' Backs InfoFieldDefinitionHistoryRepository, the RndvIeHs counterpart of
    ''' mInfoFieldDefinitionRepository.
    ''' </summary>
    Private mInfoFieldDefinitionHistoryRepository As IRepository(Of RndvIeHs)
    ''' <summary>
    ''' Backs InfoFieldAttributesRepository, whose name leaves out Definition although the field
    ''' sits in this region.
    ''' </summary>
    Private mInfoFieldAttributesRepository As IRepository(Of RndvIeAu)
    Private mInfoFieldDefinitionListTypeRepository As IRepository(Of RndvIeList)
    Private mInfoFieldDefinitionSqlTypeRepository As IRepository(Of RndvIeSql)
    Private mInfoFieldDefinitionSpinTypeRepository As IRepository(Of RndvIeSpin)
    ''' <summary>
    ''' Backs InfoFieldLayoutRepository.
    ''' </summary>
    Private mInfoFieldLayoutRepository As IRepository(Of RndvIeLy)
    ''' <summary>
    ''' Backs InfoFieldParameterProfileRepository.
    ''' </summary>
    Private mInfoFieldParameterProfileRepository As IRepository(Of RndvIePp)
    ''' <summary>
    ''' Backs InfoFieldDefinitionAccessRights. Like the other access-rights fields, its name has no
    ''' Repository suffix.
    ''' </summary>
    Private mInfoFieldDefinitionAccessRights As IRepository(Of RndvIeAc)

    ''' <summary>
    ''' Wraps RndvIeList. AttributeDefinitionListTypeRepository wraps RndvAuList, so list-type rows
    ''' for info fields and for attributes go through different repositories.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionListTypeRepository() As IRepository(Of RndvIeList) Implements IUnitOfWork.InfoFieldDefinitionListTypeRepository
      Get
        If mInfoFieldDefinitionListTypeRepository Is Nothing Then
          mInfoFieldDefinitionListTypeRepository = New Repositories.GenericRepository(Of RndvIeList)(mContext)
        End If
        Return mInfoFieldDefinitionListTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIeSpin. MethodDefinitionCellSpinRepository wraps RndvMtCellSpin, a different type
    ''' with its own field.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionSpinTypeRepository() As IRepository(Of RndvIeSpin) Implements IUnitOfWork.InfoFieldDefinitionSpinTypeRepository
      Get
        If mInfoFieldDefinitionSpinTypeRepository Is Nothing Then
          mInfoFieldDefinitionSpinTypeRepository = New Repositories.GenericRepository(Of RndvIeSpin)(mContext)
        End If
        Return mInfoFieldDefinitionSpinTypeRepository
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvIeLy. LayoutRepository in the Layout region wraps RndvLy, so reading one never
    ''' creates or returns the other.
    ''' </summary>
    Public ReadOnly Property InfoFieldLayoutRepository() As IRepository(Of RndvIeLy) Implements IUnitOfWork.InfoFieldLayoutRepository
      Get
        If mInfoFieldLayoutRepository Is Nothing Then
          mInfoFieldLayoutRepository = New Repositories.GenericRepository(Of RndvIeLy)(mContext)
        End If
        Return mInfoFieldLayoutRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIePp. ParameterProfileRepository wraps RndvPp and SampleTypeParameterProfiles
    ''' wraps RndvStPp; the three are separate types, fields and objects.
    ''' </summary>
    Public ReadOnly Property InfoFieldParameterProfileRepository() As IRepository(Of RndvIePp) Implements IUnitOfWork.InfoFieldParameterProfileRepository
      Get
        If mInfoFieldParameterProfileRepository Is Nothing Then
          mInfoFieldParameterProfileRepository = New Repositories.GenericRepository(Of RndvIePp)(mContext)
        End If
        Return mInfoFieldParameterProfileRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvIeSql. AttributeDefinitionSqlTypeRepository (RndvAuSql) and
    ''' MethodDefinitionCellSqlRepository (RndvMtCellSql) are its counterparts in other regions,
    ''' each with its own field.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionSqlTypeRepository() As IRepository(Of RndvIeSql) Implements IUnitOfWork.InfoFieldDefinitionSqlTypeRepository
      Get
        If mInfoFieldDefinitionSqlTypeRepository Is Nothing Then
          mInfoFieldDefinitionSqlTypeRepository = New Repositories.GenericRepository(Of RndvIeSql)(mContext)
        End If
        Return mInfoFieldDefinitionSqlTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIeHs and is kept apart from InfoFieldDefinitionRepository, which wraps RndvIe.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionHistoryRepository() As IRepository(Of RndvIeHs) Implements IUnitOfWork.InfoFieldDefinitionHistoryRepository
      Get
        If mInfoFieldDefinitionHistoryRepository Is Nothing Then
          mInfoFieldDefinitionHistoryRepository = New Repositories.GenericRepository(Of RndvIeHs)(mContext)
        End If
        Return mInfoFieldDefinitionHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Declared after its list, spin, layout, SQL and history siblings. Declaration order has no
    ''' effect, because each getter builds only its own repository on first read.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionRepository() As IRepository(Of RndvIe) Implements IUnitOfWork.InfoFieldDefinitionRepository
      Get
        If mInfoFieldDefinitionRepository Is Nothing Then
          mInfoFieldDefinitionRepository = New Repositories.GenericRepository(Of RndvIe)(mContext)
        End If
        Return mInfoFieldDefinitionRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvIeAu. InfoProfileInfoFieldAttributesRepository wraps RndvIpIeAu; the names are
    ''' close, but the types and fields differ.
    ''' </summary>
    Public ReadOnly Property InfoFieldAttributesRepository() As IRepository(Of RndvIeAu) Implements IUnitOfWork.InfoFieldAttributesRepository
      Get
        If mInfoFieldAttributesRepository Is Nothing Then
          mInfoFieldAttributesRepository = New Repositories.GenericRepository(Of RndvIeAu)(mContext)
        End If
        Return mInfoFieldAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Exposed under the IUnitOfWork name InfoFieldDefinitionAccessRights and backed by
    ''' mInfoFieldDefinitionAccessRights. Its type, RndvIeAc, is not shared with any other
    ''' access-rights property.
    ''' </summary>
    Public ReadOnly Property InfoFieldDefinitionAccessRights() As IRepository(Of RndvIeAc) Implements IUnitOfWork.InfoFieldDefinitionAccessRights
      Get
        If mInfoFieldDefinitionAccessRights Is Nothing Then
          mInfoFieldDefinitionAccessRights = New Repositories.GenericRepository(Of RndvIeAc)(mContext)
        End If
        Return mInfoFieldDefinitionAccessRights
      End Get
    End Property
#End Region

#Region "MethodDefinition"
    ''' <summary>
    ''' Repositories for method definitions and their cells, ranges, spreadsheets and equipment
    ''' types. mComponents also lives here and backs ComponentRepository.
    ''' </summary>
    Private mMethodDefinitionRepository As IRepository(Of RndvMt)
    Private mMethodDefinitionHistoryRepository As IRepository(Of RndvMtHs)
    Private mMethodDefinitionCellRepository As IRepository(Of RndvMtCell)
    Private mMethodDefinitionCellListRepository As IRepository(Of RndvMtCellList)
    Private mMethodDefinitionCellSpinRepository As IRepository(Of RndvMtCellSpin)
    Private mMethodDefinitionCellSqlRepository As IRepository(Of RndvMtCellSql)
    Private mMethodDefinitionAttributesRepository As IRepository(Of RndvMtAu)
    Private mMethodDefinitionAccessRights As IRepository(Of RndvMtAc)
    Private mMethodDefinitionMeasurementRangesRepository As IRepository(Of RndvMtMr)
    ''' <summary>
    ''' Backs MethodDefinitionCellSpreadSheet. The field carries the property's name with an m
    ''' prefix and, like the property, no Repository suffix.
    ''' </summary>
    Private mMethodDefinitionCellSpreadSheet As IRepository(Of RndvMtCellSpreadSheet)
    Private mMethodDefinitionCellSpreadSheetCell As IRepository(Of RndvMtCellSpreadSheetCell)
    Private mMethodDefinitionEquipmentTypes As IRepository(Of RndvMtEqTp)
    ''' <summary>
    ''' Backs MethodDefinitionCellEquipmentTypes. RndvMtCellEqTp differs from RndvMtEqTp on the line
    ''' above.
    ''' </summary>
    Private mMethodDefinitionCellEquipmentTypes As IRepository(Of RndvMtCellEqTp)
    ''' <summary>
    ''' Backs ComponentRepository, not SpecificationComponentRepository.
    ''' </summary>
    Private mComponents As IRepository(Of RndvCp)

    ''' <summary>
    ''' Wraps RndvMtAu. It sits alongside AttributeDefinitionRepository (RndvAu) and
    ''' InfoFieldAttributesRepository (RndvIeAu) as one more distinct attributes type.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionAttributesRepository() As IRepository(Of RndvMtAu) Implements IUnitOfWork.MethodDefinitionAttributesRepository
      Get
        If mMethodDefinitionAttributesRepository Is Nothing Then
          mMethodDefinitionAttributesRepository = New Repositories.GenericRepository(Of RndvMtAu)(mContext)
        End If
        Return mMethodDefinitionAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCp. SpecificationComponentRepository further down wraps RndvComp, a different
    ''' entity type, so the two are not interchangeable.
    ''' </summary>
    Public ReadOnly Property ComponentRepository As IRepository(Of RndvCp) Implements IUnitOfWork.ComponentRepository
      Get
        ' The test is on mComponents, not on a field named after the property. That field is
        ' declared in the MethodDefinition field list, although ComponentRepository is exposed
        ' separately on IUnitOfWork.
        If mComponents Is Nothing Then
          mComponents = New Repositories.GenericRepository(Of RndvCp)(mContext)
        End If
        ' The same RndvCp repository is returned on every read after the first. GetRepository(Of
        ' RndvCp) still yields a separate object.
        Return mComponents
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCellList. InfoFieldDefinitionListTypeRepository (RndvIeList) and
    ''' AttributeDefinitionListTypeRepository (RndvAuList) are separate types with their own fields.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellListRepository() As IRepository(Of RndvMtCellList) Implements IUnitOfWork.MethodDefinitionCellListRepository
      Get
        If mMethodDefinitionCellListRepository Is Nothing Then
          mMethodDefinitionCellListRepository = New Repositories.GenericRepository(Of RndvMtCellList)(mContext)
        End If
        Return mMethodDefinitionCellListRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCell. The nearby list, spin, SQL, spreadsheet, spreadsheet-cell and
    ''' equipment-type properties each wrap their own RndvMtCell-prefixed type and have their own
    ''' field.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellRepository() As IRepository(Of RndvMtCell) Implements IUnitOfWork.MethodDefinitionCellRepository
      Get
        If mMethodDefinitionCellRepository Is Nothing Then
          mMethodDefinitionCellRepository = New Repositories.GenericRepository(Of RndvMtCell)(mContext)
        End If
        Return mMethodDefinitionCellRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtMr. EquipmentMeasurementRanges wraps RndvEqMr, so measurement ranges reached
    ''' from the two regions use different repositories.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionMeasurementRangesRepository() As IRepository(Of RndvMtMr) Implements IUnitOfWork.MethodDefinitionMeasurementRangesRepository
      Get
        If mMethodDefinitionMeasurementRangesRepository Is Nothing Then
          mMethodDefinitionMeasurementRangesRepository = New Repositories.GenericRepository(Of RndvMtMr)(mContext)
        End If
        Return mMethodDefinitionMeasurementRangesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCellSpin. It is built only when this property is first read, independently of
    ''' MethodDefinitionCellRepository.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellSpinRepository() As IRepository(Of RndvMtCellSpin) Implements IUnitOfWork.MethodDefinitionCellSpinRepository
      Get
        If mMethodDefinitionCellSpinRepository Is Nothing Then
          mMethodDefinitionCellSpinRepository = New Repositories.GenericRepository(Of RndvMtCellSpin)(mContext)
        End If
        Return mMethodDefinitionCellSpinRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCellSql. It is cached in mMethodDefinitionCellSqlRepository and returned
    ''' unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellSqlRepository() As IRepository(Of RndvMtCellSql) Implements IUnitOfWork.MethodDefinitionCellSqlRepository
      Get
        If mMethodDefinitionCellSqlRepository Is Nothing Then
          mMethodDefinitionCellSqlRepository = New Repositories.GenericRepository(Of RndvMtCellSql)(mContext)
        End If
        Return mMethodDefinitionCellSqlRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtHs. Like the other history properties, it uses its own field, so the history
    ''' repository is never the definition repository.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionHistoryRepository() As IRepository(Of RndvMtHs) Implements IUnitOfWork.MethodDefinitionHistoryRepository
      Get
        If mMethodDefinitionHistoryRepository Is Nothing Then
          mMethodDefinitionHistoryRepository = New Repositories.GenericRepository(Of RndvMtHs)(mContext)
        End If
        Return mMethodDefinitionHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMt. The cached object is shared by all callers of this unit of work; a second
    ''' UnitOfWork would build its own session and its own RndvMt repository.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionRepository() As IRepository(Of RndvMt) Implements IUnitOfWork.MethodDefinitionRepository
      Get
        If mMethodDefinitionRepository Is Nothing Then
          mMethodDefinitionRepository = New Repositories.GenericRepository(Of RndvMt)(mContext)
        End If
        Return mMethodDefinitionRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtAc. Each access-rights property in this class wraps a different Ac-suffixed type
    ''' and keeps its own field.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionAccessRights() As IRepository(Of RndvMtAc) Implements IUnitOfWork.MethodDefinitionAccessRights
      Get
        If mMethodDefinitionAccessRights Is Nothing Then
          mMethodDefinitionAccessRights = New Repositories.GenericRepository(Of RndvMtAc)(mContext)
        End If
        Return mMethodDefinitionAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Like the other access rights and spreadsheet properties here, the name has no Repository
    ''' suffix, but it returns a repository created on the shared context.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellSpreadSheet() As IRepository(Of RndvMtCellSpreadSheet) Implements IUnitOfWork.MethodDefinitionCellSpreadSheet
      Get
        If mMethodDefinitionCellSpreadSheet Is Nothing Then
          mMethodDefinitionCellSpreadSheet = New Repositories.GenericRepository(Of RndvMtCellSpreadSheet)(mContext)
        End If
        Return mMethodDefinitionCellSpreadSheet
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCellSpreadSheetCell. It is separate from the spreadsheet property above and from
    ''' InfoProfileInfoFieldSpreadSheetCellRepository, which wraps RndvIpIeSpreadSheetCell.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellSpreadSheetCell() As IRepository(Of RndvMtCellSpreadSheetCell) Implements IUnitOfWork.MethodDefinitionCellSpreadSheetCell
      Get
        If mMethodDefinitionCellSpreadSheetCell Is Nothing Then
          mMethodDefinitionCellSpreadSheetCell = New Repositories.GenericRepository(Of RndvMtCellSpreadSheetCell)(mContext)
        End If
        Return mMethodDefinitionCellSpreadSheetCell
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtEqTp. EquipmentTypeRepository wraps RndvEqTp and EquipmentEquipmentTypes wraps
    ''' RndvEqEqTp; all three are independent repositories on one context.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionEquipmentTypes() As IRepository(Of RndvMtEqTp) Implements IUnitOfWork.MethodDefinitionEquipmentTypes
      Get
        If mMethodDefinitionEquipmentTypes Is Nothing Then
          mMethodDefinitionEquipmentTypes = New Repositories.GenericRepository(Of RndvMtEqTp)(mContext)
        End If
        Return mMethodDefinitionEquipmentTypes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvMtCellEqTp. It is distinct from MethodDefinitionEquipmentTypes just above, even
    ''' though both carry equipment types in their names.
    ''' </summary>
    Public ReadOnly Property MethodDefinitionCellEquipmentTypes() As IRepository(Of RndvMtCellEqTp) Implements IUnitOfWork.MethodDefinitionCellEquipmentTypes
      Get
        If mMethodDefinitionCellEquipmentTypes Is Nothing Then
          mMethodDefinitionCellEquipmentTypes = New Repositories.GenericRepository(Of RndvMtCellEqTp)(mContext)
        End If
        Return mMethodDefinitionCellEquipmentTypes
      End Get
    End Property
#End Region

#Region "ParameterDefinition"

    ''' <summary>
    ''' Repositories for parameter definitions, their attributes, methods, method attributes, chart
    ''' types and access rights.
    ''' </summary>
    Private mParameterDefinitionRepository As IRepository(Of RndvPr)
    ''' <summary>
    ''' Backs ParameterDefinitionHistoryRepository.
    ''' </summary>
    Private mParameterDefinitionHistoryRepository As IRepository(Of RndvPrHs)
    ''' <summary>
    ''' Backs ParameterDefinitionAttributes. The field and the property both leave out the
    ''' Repository suffix.
    ''' </summary>
    Private mParameterDefinitionAttributes As IRepository(Of RndvPrAu)
    ''' <summary>
    ''' Backs ParameterDefinitionMethods. Its rows are RndvPr-to-RndvMt links and are kept apart
    ''' from MethodDefinitionRepository.
    ''' </summary>
    Private mParameterDefinitionMethods As IRepository(Of RndvPrMt)
    ''' <summary>
    ''' Backs ParameterDefinitionMethodAttributes, type RndvPrMtAu. It is separate from
    ''' mParameterDefinitionMethods, type RndvPrMt.
    ''' </summary>
    Private mParameterDefinitionMethodAttributes As IRepository(Of RndvPrMtAu)
    ''' <summary>
    ''' Backs ParameterDefinitionChartTypes, type RndvPrCy. ChartTypeRepository uses RndvCy and has
    ''' its own field.
    ''' </summary>
    Private mParameterDefinitionChartTypes As IRepository(Of RndvPrCy)
    ''' <summary>
    ''' Backs ParameterDefinitionAccessRights, type RndvPrAc.
    ''' </summary>
    Private mParameterDefinitionAccessRights As IRepository(Of RndvPrAc)
    ''' <summary>
    ''' Gets the ParameterDefinitionAttributes.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionAttributes() As IRepository(Of RndvPrAu) Implements IUnitOfWork.ParameterDefinitionAttributes
      Get
        ' Wraps RndvPrAu. The test and the assignment both use mParameterDefinitionAttributes, so
        ' the first read creates it and later reads return that object.
        If mParameterDefinitionAttributes Is Nothing Then
          mParameterDefinitionAttributes = New Repositories.GenericRepository(Of RndvPrAu)(mContext)
        End If
        Return mParameterDefinitionAttributes
      End Get
    End Property


    ''' <summary>
    ''' Gets the ParameterDefinitionHistoryRepository.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionHistoryRepository() As IRepository(Of RndvPrHs) Implements IUnitOfWork.ParameterDefinitionHistoryRepository
      Get
        ' Wraps RndvPrHs. It shares mContext with ParameterDefinitionRepository, so history rows
        ' and definition rows sit in one context.
        If mParameterDefinitionHistoryRepository Is Nothing Then
          mParameterDefinitionHistoryRepository = New Repositories.GenericRepository(Of RndvPrHs)(mContext)
        End If
        Return mParameterDefinitionHistoryRepository
      End Get
    End Property


    ''' <summary>
    ''' Gets the ParameterDefinitionMethodAttributes.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionMethodAttributes() As IRepository(Of RndvPrMtAu) Implements IUnitOfWork.ParameterDefinitionMethodAttributes
      Get
        ' Wraps RndvPrMtAu. It is built independently of ParameterDefinitionMethods, which wraps
        ' RndvPrMt.
        If mParameterDefinitionMethodAttributes Is Nothing Then
          mParameterDefinitionMethodAttributes = New Repositories.GenericRepository(Of RndvPrMtAu)(mContext)
        End If
        Return mParameterDefinitionMethodAttributes
      End Get
    End Property

    ''' <summary>
    ''' Gets the ParameterDefinitionMethods.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionMethods() As IRepository(Of RndvPrMt) Implements IUnitOfWork.ParameterDefinitionMethods
      Get
        ' Wraps RndvPrMt. Reading this property creates nothing for MethodDefinitionRepository or
        ' ParameterDefinitionRepository.
        If mParameterDefinitionMethods Is Nothing Then
          mParameterDefinitionMethods = New Repositories.GenericRepository(Of RndvPrMt)(mContext)
        End If
        Return mParameterDefinitionMethods
      End Get
    End Property


    ''' <summary>
    ''' Gets the ParameterDefinitionChartTypes.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionChartTypes() As IRepository(Of RndvPrCy) Implements IUnitOfWork.ParameterDefinitionChartTypes
      Get
        ' Wraps RndvPrCy. ChartTypeRepository wraps RndvCy, so chart-type rows and
        ' parameter-to-chart-type rows are reached through different properties.
        If mParameterDefinitionChartTypes Is Nothing Then
          mParameterDefinitionChartTypes = New Repositories.GenericRepository(Of RndvPrCy)(mContext)
        End If
        Return mParameterDefinitionChartTypes
      End Get
    End Property

    ''' <summary>
    ''' Gets the ParameterDefinitionRepository.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionRepository() As IRepository(Of RndvPr) Implements IUnitOfWork.ParameterDefinitionRepository
      Get
        ' Wraps RndvPr. It is declared after its attribute, history and method siblings in this
        ' region, but declaration order does not affect when each is built.
        If mParameterDefinitionRepository Is Nothing Then
          mParameterDefinitionRepository = New Repositories.GenericRepository(Of RndvPr)(mContext)
        End If
        Return mParameterDefinitionRepository
      End Get
    End Property


    ''' <summary>
    ''' Gets the ParameterDefinitionAccessRights.
    ''' </summary>
    Public ReadOnly Property ParameterDefinitionAccessRights() As IRepository(Of RndvPrAc) Implements IUnitOfWork.ParameterDefinitionAccessRights
      Get
        ' Wraps RndvPrAc. It is bound by Implements to
        ' IUnitOfWork.ParameterDefinitionAccessRights.
        If mParameterDefinitionAccessRights Is Nothing Then
          mParameterDefinitionAccessRights = New Repositories.GenericRepository(Of RndvPrAc)(mContext)
        End If
        Return mParameterDefinitionAccessRights
      End Get
    End Property

#End Region

#Region "ParameterProfile"

    ''' <summary>
    ''' Repositories for parameter profiles. mParameterProfileContext and
    ''' mParameterProfileContextDetails back the properties named Context and ContextDetails.
    ''' </summary>
    Private mParameterProfileRepository As IRepository(Of RndvPp)
    Private mParameterProfileHistoryRepository As IRepository(Of RndvPpHs)
    ''' <summary>
    ''' Backs ParameterProfileAttributes, type RndvPpAu.
    ''' </summary>
    Private mParameterProfileAttributes As IRepository(Of RndvPpAu)
    ''' <summary>
    ''' Backs ParameterProfileParameters, type RndvPpPr. ParameterDefinitionRepository wraps RndvPr
    ''' and keeps its own field.
    ''' </summary>
    Private mParameterProfileParameters As IRepository(Of RndvPpPr)
    ''' <summary>
    ''' Backs ParameterProfileParameterAttributes, type RndvPpPrAu.
    ''' </summary>
    Private mParameterProfileParameterAttributes As IRepository(Of RndvPpPrAu)
    ''' <summary>
    ''' Backs the property Context. The field name keeps the region prefix, while the property name
    ''' does not.
    ''' </summary>
    Private mParameterProfileContext As IRepository(Of RndvContext)
    ''' <summary>
    ''' Backs ContextDetails, type RndvContextDetails.
    ''' </summary>
    Private mParameterProfileContextDetails As IRepository(Of RndvContextDetails)
    ''' <summary>
    ''' mParameterProfileSpa, Spb and Spc on this and the next two lines each back exactly one of
    ''' the Spa, Spb and Spc properties.
    ''' </summary>
    Private mParameterProfileSpa As IRepository(Of RndvPpSpa)
    Private mParameterProfileSpb As IRepository(Of RndvPpSpb)
    Private mParameterProfileSpc As IRepository(Of RndvPpSpc)
    ''' <summary>
    ''' Backs ParameterProfileAccessRights, type RndvPpAc.
    ''' </summary>
    Private mParameterProfileAccessRights As IRepository(Of RndvPpAc)

    ''' <summary>
    ''' Wraps RndvPpAc. It is built only on first read, like every access-rights property here.
    ''' </summary>
    Public ReadOnly Property ParameterProfileAccessRights() As IRepository(Of RndvPpAc) Implements IUnitOfWork.ParameterProfileAccessRights
      Get
        If mParameterProfileAccessRights Is Nothing Then
          mParameterProfileAccessRights = New Repositories.GenericRepository(Of RndvPpAc)(mContext)
        End If
        Return mParameterProfileAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPpAu. SampleTypeParameterProfileAttributes wraps RndvStPpAu, which is a different
    ''' type.
    ''' </summary>
    Public ReadOnly Property ParameterProfileAttributes() As IRepository(Of RndvPpAu) Implements IUnitOfWork.ParameterProfileAttributes
      Get
        If mParameterProfileAttributes Is Nothing Then
          mParameterProfileAttributes = New Repositories.GenericRepository(Of RndvPpAu)(mContext)
        End If
        Return mParameterProfileAttributes
      End Get
    End Property

    ''' <summary>
    ''' Returns a repository of RndvContext rows, not the database context. The Entity Framework
    ''' context is reached through Session.Context.
    ''' </summary>
    Public ReadOnly Property Context As IRepository(Of RndvContext) Implements IUnitOfWork.Context
      Get
        ' The field tested here is mParameterProfileContext, not mContext. The repository it
        ' caches is built on top of mContext, like all the others.
        If mParameterProfileContext Is Nothing Then
          mParameterProfileContext = New Repositories.GenericRepository(Of RndvContext)(mContext)
        End If
        Return mParameterProfileContext
      End Get
    End Property

    ''' <summary>
    ''' Repository of RndvContextDetails rows, created on the shared context like Context above.
    ''' </summary>
    Public ReadOnly Property ContextDetails As IRepository(Of RndvContextDetails) Implements IUnitOfWork.ContextDetails
      Get
        ' Wraps RndvContextDetails and uses mParameterProfileContextDetails. Reading
        ' ContextDetails does not build the Context repository, and reading Context does not build
        ' this one.
        If mParameterProfileContextDetails Is Nothing Then
          mParameterProfileContextDetails = New Repositories.GenericRepository(Of RndvContextDetails)(mContext)
        End If
        Return mParameterProfileContextDetails
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPpHs and is kept separate from ParameterProfileRepository.
    ''' </summary>
    Public ReadOnly Property ParameterProfileHistoryRepository() As IRepository(Of RndvPpHs) Implements IUnitOfWork.ParameterProfileHistoryRepository
      Get
        If mParameterProfileHistoryRepository Is Nothing Then
          mParameterProfileHistoryRepository = New Repositories.GenericRepository(Of RndvPpHs)(mContext)
        End If
        Return mParameterProfileHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPpPr. Its name speaks of parameters, but its type differs from RndvPr in
    ''' ParameterDefinitionRepository.
    ''' </summary>
    Public ReadOnly Property ParameterProfileParameters() As IRepository(Of RndvPpPr) Implements IUnitOfWork.ParameterProfileParameters
      Get
        If mParameterProfileParameters Is Nothing Then
          mParameterProfileParameters = New Repositories.GenericRepository(Of RndvPpPr)(mContext)
        End If
        Return mParameterProfileParameters
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPpPrAu. It is cached separately from ParameterProfileParameters.
    ''' </summary>
    Public ReadOnly Property ParameterProfileParameterAttributes() As IRepository(Of RndvPpPrAu) Implements IUnitOfWork.ParameterProfileParameterAttributes
      Get
        If mParameterProfileParameterAttributes Is Nothing Then
          mParameterProfileParameterAttributes = New Repositories.GenericRepository(Of RndvPpPrAu)(mContext)
        End If
        Return mParameterProfileParameterAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPp. It is distinct from InfoFieldParameterProfileRepository (RndvIePp) and
    ''' SampleTypeParameterProfiles (RndvStPp).
    ''' </summary>
    Public ReadOnly Property ParameterProfileRepository() As IRepository(Of RndvPp) Implements IUnitOfWork.ParameterProfileRepository
      Get
        If mParameterProfileRepository Is Nothing Then
          mParameterProfileRepository = New Repositories.GenericRepository(Of RndvPp)(mContext)
        End If
        Return mParameterProfileRepository
      End Get
    End Property
    ''' <summary>
    ''' ParameterProfileSpa, Spb and Spc each wrap their own entity type and have their own backing
    ''' field.
    ''' </summary>
    Public ReadOnly Property ParameterProfileSpa() As IRepository(Of RndvPpSpa) Implements IUnitOfWork.ParameterProfileSpa
      Get
        ' Wraps RndvPpSpa, cached in mParameterProfileSpa.
        If mParameterProfileSpa Is Nothing Then
          mParameterProfileSpa = New Repositories.GenericRepository(Of RndvPpSpa)(mContext)
        End If
        Return mParameterProfileSpa
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvPpSpb, cached in mParameterProfileSpb. It is not created as a side effect of
    ''' reading Spa or Spc.
    ''' </summary>
    Public ReadOnly Property ParameterProfileSpb() As IRepository(Of RndvPpSpb) Implements IUnitOfWork.ParameterProfileSpb
      Get
        If mParameterProfileSpb Is Nothing Then
          mParameterProfileSpb = New Repositories.GenericRepository(Of RndvPpSpb)(mContext)
        End If
        Return mParameterProfileSpb
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvPpSpc, cached in mParameterProfileSpc.
    ''' </summary>
    Public ReadOnly Property ParameterProfileSpc() As IRepository(Of RndvPpSpc) Implements IUnitOfWork.ParameterProfileSpc
      Get
        If mParameterProfileSpc Is Nothing Then
          mParameterProfileSpc = New Repositories.GenericRepository(Of RndvPpSpc)(mContext)
        End If
        Return mParameterProfileSpc
      End Get
    End Property
#End Region

#Region "SampleType"

    ''' <summary>
    ''' Repositories for sample types and their attributes, parameter profiles, info profiles,
    ''' nested sample types, access rights and locations.
    ''' </summary>
    Private mSampleTypeRepository As IRepository(Of RndvSt)
    ''' <summary>
    ''' Backs SampleTypeHistoryRepository.
    ''' </summary>
    Private mSampleTypeHistoryRepository As IRepository(Of RndvStHs)
    Private mSampleTypeAttributes As IRepository(Of RndvStAu)
    ''' <summary>
    ''' Backs SampleTypeParameterProfiles, type RndvStPp.
    ''' </summary>
    Private mSampleTypeParameterProfiles As IRepository(Of RndvStPp)
    Private mSampleTypeParameterProfileAttributes As IRepository(Of RndvStPpAu)
    ''' <summary>
    ''' Backs SampleTypeInfoProfiles, type RndvStIp.
    ''' </summary>
    Private mSampleTypeInfoProfiles As IRepository(Of RndvStIp)
    Private mSampleTypeInfoProfileAttributes As IRepository(Of RndvStIpAu)
    ''' <summary>
    ''' Backs SampleTypeSampleTypes, type RndvStSt.
    ''' </summary>
    Private mSampleTypeSampleTypes As IRepository(Of RndvStSt)
    Private mSampleTypeAccessRights As IRepository(Of RndvStAc)
    ''' <summary>
    ''' Backs SampleTypeLocations, type RndvStLo.
    ''' </summary>
    Private mSampleTypeLocations As IRepository(Of RndvStLo)
    ''' <summary>
    ''' Wraps RndvStAc. RequestTypeAccessRights, PlateTypeAccessRights and the other access-rights
    ''' properties each wrap their own Ac type in their own field.
    ''' </summary>
    Public ReadOnly Property SampleTypeAccessRights() As IRepository(Of RndvStAc) Implements IUnitOfWork.SampleTypeAccessRights
      Get
        If mSampleTypeAccessRights Is Nothing Then
          mSampleTypeAccessRights = New Repositories.GenericRepository(Of RndvStAc)(mContext)
        End If
        Return mSampleTypeAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStAu and is built on first read.
    ''' </summary>
    Public ReadOnly Property SampleTypeAttributes() As IRepository(Of RndvStAu) Implements IUnitOfWork.SampleTypeAttributes
      Get
        If mSampleTypeAttributes Is Nothing Then
          mSampleTypeAttributes = New Repositories.GenericRepository(Of RndvStAu)(mContext)
        End If
        Return mSampleTypeAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStHs. It shares mContext with SampleTypeRepository.
    ''' </summary>
    Public ReadOnly Property SampleTypeHistoryRepository() As IRepository(Of RndvStHs) Implements IUnitOfWork.SampleTypeHistoryRepository
      Get
        If mSampleTypeHistoryRepository Is Nothing Then
          mSampleTypeHistoryRepository = New Repositories.GenericRepository(Of RndvStHs)(mContext)
        End If
        Return mSampleTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStIpAu. RequestTypeInfoProfileAttributes, WorksheetTypeInfoProfileAttributes,
    ''' FrameInfoProfileAttributes and PlateTypeInfoProfileAttributes each wrap a different IpAu
    ''' type.
    ''' </summary>
    Public ReadOnly Property SampleTypeInfoProfileAttributes() As IRepository(Of RndvStIpAu) Implements IUnitOfWork.SampleTypeInfoProfileAttributes
      Get
        If mSampleTypeInfoProfileAttributes Is Nothing Then
          mSampleTypeInfoProfileAttributes = New Repositories.GenericRepository(Of RndvStIpAu)(mContext)
        End If
        Return mSampleTypeInfoProfileAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStSt, whose rows pair sample types with sample types. It is separate from
    ''' SampleTypeRepository.
    ''' </summary>
    Public ReadOnly Property SampleTypeSampleTypes() As IRepository(Of RndvStSt) Implements IUnitOfWork.SampleTypeSampleTypes
      Get
        If mSampleTypeSampleTypes Is Nothing Then
          mSampleTypeSampleTypes = New Repositories.GenericRepository(Of RndvStSt)(mContext)
        End If
        Return mSampleTypeSampleTypes
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvStIp. InfoProfileRepository wraps RndvIp, so the two return repositories of
    ''' different types.
    ''' </summary>
    Public ReadOnly Property SampleTypeInfoProfiles() As IRepository(Of RndvStIp) Implements IUnitOfWork.SampleTypeInfoProfiles
      Get
        If mSampleTypeInfoProfiles Is Nothing Then
          mSampleTypeInfoProfiles = New Repositories.GenericRepository(Of RndvStIp)(mContext)
        End If
        Return mSampleTypeInfoProfiles
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvStPpAu. It is separate from SampleTypeParameterProfiles, which wraps RndvStPp.
    ''' </summary>
    Public ReadOnly Property SampleTypeParameterProfileAttributes() As IRepository(Of RndvStPpAu) Implements IUnitOfWork.SampleTypeParameterProfileAttributes
      Get
        If mSampleTypeParameterProfileAttributes Is Nothing Then
          mSampleTypeParameterProfileAttributes = New Repositories.GenericRepository(Of RndvStPpAu)(mContext)
        End If
        Return mSampleTypeParameterProfileAttributes
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvStPp. ParameterProfileRepository wraps RndvPp and has its own field.
    ''' </summary>
    Public ReadOnly Property SampleTypeParameterProfiles() As IRepository(Of RndvStPp) Implements IUnitOfWork.SampleTypeParameterProfiles
      Get
        If mSampleTypeParameterProfiles Is Nothing Then
          mSampleTypeParameterProfiles = New Repositories.GenericRepository(Of RndvStPp)(mContext)
        End If
        Return mSampleTypeParameterProfiles
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSt. RequestTypeSampleTypes wraps RndvRtSt, which is a separate type and field.
    ''' </summary>
    Public ReadOnly Property SampleTypeRepository() As IRepository(Of RndvSt) Implements IUnitOfWork.SampleTypeRepository
      Get
        If mSampleTypeRepository Is Nothing Then
          mSampleTypeRepository = New Repositories.GenericRepository(Of RndvSt)(mContext)
        End If
        Return mSampleTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStLo. LocationRepository wraps RndvLo, so the two never share an object.
    ''' </summary>
    Public ReadOnly Property SampleTypeLocations() As IRepository(Of RndvStLo) Implements IUnitOfWork.SampleTypeLocations
      Get
        If mSampleTypeLocations Is Nothing Then
          mSampleTypeLocations = New Repositories.GenericRepository(Of RndvStLo)(mContext)
        End If
        Return mSampleTypeLocations
      End Get
    End Property


#End Region

#Region "RequestType"

    ''' <summary>
    ''' Repositories for request types and their links to sample types, info profiles, other request
    ''' types, classes, access rights and locations.
    ''' </summary>
    Private mRequestTypeRepository As IRepository(Of RndvRt)
    ''' <summary>
    ''' Backs RequestTypeHistoryRepository.
    ''' </summary>
    Private mRequestTypeHistoryRepository As IRepository(Of RndvRtHs)
    Private mRequestTypeAttributes As IRepository(Of RndvRtAu)
    ''' <summary>
    ''' Backs RequestTypeSampleTypes, type RndvRtSt.
    ''' </summary>
    Private mRequestTypeSampleTypes As IRepository(Of RndvRtSt)
    Private mRequestTypeSampleTypeAttributes As IRepository(Of RndvRtStAu)
    ''' <summary>
    ''' Backs RequestTypeInfoProfiles, type RndvRtIp.
    ''' </summary>
    Private mRequestTypeInfoProfiles As IRepository(Of RndvRtIp)

    Private mRequestTypeInfoProfileAttributes As IRepository(Of RndvRtIpAu)
    ''' <summary>
    ''' Backs RequestTypeRequests, type RndvRtRt.
    ''' </summary>
    Private mRequestTypeRequests As IRepository(Of RndvRtRt)
    Private mRequestTypeRequestAttributes As IRepository(Of RndvRtRtAu)
    ''' <summary>
    ''' Backs RequestTypeClass, type RndvRtCl.
    ''' </summary>
    Private mRequestTypeClass As IRepository(Of RndvRtCl)

    Private mRequestTypeAccessRights As IRepository(Of RndvRtAc)
    ''' <summary>
    ''' Backs RequestTypeLocations, type RndvRtLo.
    ''' </summary>
    Private mRequestTypeLocations As IRepository(Of RndvRtLo)

    ''' <summary>
    ''' Wraps RndvRtAc and is created on the first read of this property only.
    ''' </summary>
    Public ReadOnly Property RequestTypeAccessRights() As IRepository(Of RndvRtAc) Implements IUnitOfWork.RequestTypeAccessRights
      Get
        If mRequestTypeAccessRights Is Nothing Then
          mRequestTypeAccessRights = New Repositories.GenericRepository(Of RndvRtAc)(mContext)
        End If
        Return mRequestTypeAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtAu. Its history and definition siblings in this region each hold their own
    ''' repository.
    ''' </summary>
    Public ReadOnly Property RequestTypeAttributes() As IRepository(Of RndvRtAu) Implements IUnitOfWork.RequestTypeAttributes
      Get
        If mRequestTypeAttributes Is Nothing Then
          mRequestTypeAttributes = New Repositories.GenericRepository(Of RndvRtAu)(mContext)
        End If
        Return mRequestTypeAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtHs. It shares mContext with RequestTypeRepository.
    ''' </summary>
    Public ReadOnly Property RequestTypeHistoryRepository() As IRepository(Of RndvRtHs) Implements IUnitOfWork.RequestTypeHistoryRepository
      Get
        If mRequestTypeHistoryRepository Is Nothing Then
          mRequestTypeHistoryRepository = New Repositories.GenericRepository(Of RndvRtHs)(mContext)
        End If
        Return mRequestTypeHistoryRepository
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvRtIpAu. It is separate from RequestTypeInfoProfiles, which wraps RndvRtIp.
    ''' </summary>
    Public ReadOnly Property RequestTypeInfoProfileAttributes() As IRepository(Of RndvRtIpAu) Implements IUnitOfWork.RequestTypeInfoProfileAttributes
      Get
        If mRequestTypeInfoProfileAttributes Is Nothing Then
          mRequestTypeInfoProfileAttributes = New Repositories.GenericRepository(Of RndvRtIpAu)(mContext)
        End If
        Return mRequestTypeInfoProfileAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtIp. InfoProfileRepository (RndvIp) and SampleTypeInfoProfiles (RndvStIp) are
    ''' separate types and fields.
    ''' </summary>
    Public ReadOnly Property RequestTypeInfoProfiles() As IRepository(Of RndvRtIp) Implements IUnitOfWork.RequestTypeInfoProfiles
      Get
        If mRequestTypeInfoProfiles Is Nothing Then
          mRequestTypeInfoProfiles = New Repositories.GenericRepository(Of RndvRtIp)(mContext)
        End If
        Return mRequestTypeInfoProfiles
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRt. It is not built when any of the other RequestType properties is read.
    ''' </summary>
    Public ReadOnly Property RequestTypeRepository() As IRepository(Of RndvRt) Implements IUnitOfWork.RequestTypeRepository
      Get
        If mRequestTypeRepository Is Nothing Then
          mRequestTypeRepository = New Repositories.GenericRepository(Of RndvRt)(mContext)
        End If
        Return mRequestTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtRt, whose rows pair request types with request types. It is separate from
    ''' RequestTypeRepository.
    ''' </summary>
    Public ReadOnly Property RequestTypeRequests() As IRepository(Of RndvRtRt) Implements IUnitOfWork.RequestTypeRequests
      Get
        If mRequestTypeRequests Is Nothing Then
          mRequestTypeRequests = New Repositories.GenericRepository(Of RndvRtRt)(mContext)
        End If
        Return mRequestTypeRequests
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvRtStAu. It is separate from RequestTypeSampleTypes (RndvRtSt) and from
    ''' SampleTypeAttributes (RndvStAu).
    ''' </summary>
    Public ReadOnly Property RequestTypeSampleTypeAttributes() As IRepository(Of RndvRtStAu) Implements IUnitOfWork.RequestTypeSampleTypeAttributes
      Get
        If mRequestTypeSampleTypeAttributes Is Nothing Then
          mRequestTypeSampleTypeAttributes = New Repositories.GenericRepository(Of RndvRtStAu)(mContext)
        End If
        Return mRequestTypeSampleTypeAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtSt. SampleTypeRepository wraps RndvSt, so this is not the sample type
    ''' repository.
    ''' </summary>
    Public ReadOnly Property RequestTypeSampleTypes() As IRepository(Of RndvRtSt) Implements IUnitOfWork.RequestTypeSampleTypes
      Get
        If mRequestTypeSampleTypes Is Nothing Then
          mRequestTypeSampleTypes = New Repositories.GenericRepository(Of RndvRtSt)(mContext)
        End If
        Return mRequestTypeSampleTypes
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvRtCl. The property name has no Repository suffix, and its field is
    ''' mRequestTypeClass.
    ''' </summary>
    Public ReadOnly Property RequestTypeClass() As IRepository(Of RndvRtCl) Implements IUnitOfWork.RequestTypeClass
      Get
        If mRequestTypeClass Is Nothing Then
          mRequestTypeClass = New Repositories.GenericRepository(Of RndvRtCl)(mContext)
        End If
        Return mRequestTypeClass
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvRtRtAu. It is cached apart from RequestTypeRequests, which wraps RndvRtRt.
    ''' </summary>
    Public ReadOnly Property RequestTypeRequestAttributes() As IRepository(Of RndvRtRtAu) Implements IUnitOfWork.RequestTypeRequestAttributes
      Get
        If mRequestTypeRequestAttributes Is Nothing Then
          mRequestTypeRequestAttributes = New Repositories.GenericRepository(Of RndvRtRtAu)(mContext)
        End If
        Return mRequestTypeRequestAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRtLo. SampleTypeLocations (RndvStLo) and LocationRepository (RndvLo) are separate
    ''' types.
    ''' </summary>
    Public ReadOnly Property RequestTypeLocations() As IRepository(Of RndvRtLo) Implements IUnitOfWork.RequestTypeLocations
      Get
        If mRequestTypeLocations Is Nothing Then
          mRequestTypeLocations = New Repositories.GenericRepository(Of RndvRtLo)(mContext)
        End If
        Return mRequestTypeLocations
      End Get
    End Property

#End Region

#Region "Layout"
    ''' <summary>
    ''' Repositories for layouts, their details, BOM header details, history and preferences.
    ''' </summary>
    Private mLayoutRepository As IRepository(Of RndvLy)
    ''' <summary>
    ''' Backs LayoutDetailsRepository.
    ''' </summary>
    Private mLayoutDetailsRepository As IRepository(Of RndvLyDetails)
    ''' <summary>
    ''' Backs LayoutBomHeaderDetailsRepository.
    ''' </summary>
    Private mLayoutBomHeaderDetailsRepository As IRepository(Of RndvLyBomHeaderDetails)
    Private mLayoutHistoryRepository As IRepository(Of RndvLyHs)
    ''' <summary>
    ''' Backs LayoutPreferencesRepository, type RndvLyPref.
    ''' </summary>
    Private mLayoutPreferencesRepository As IRepository(Of RndvLyPref)


    ''' <summary>
    ''' Wraps RndvLyDetails. It is built without building LayoutRepository first; each layout
    ''' property stands alone.
    ''' </summary>
    Public ReadOnly Property LayoutDetailsRepository() As IRepository(Of RndvLyDetails) Implements IUnitOfWork.LayoutDetailsRepository
      Get
        If mLayoutDetailsRepository Is Nothing Then
          mLayoutDetailsRepository = New Repositories.GenericRepository(Of RndvLyDetails)(mContext)
        End If
        Return mLayoutDetailsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLyBomHeaderDetails. It is separate from LayoutDetailsRepository, which wraps
    ''' RndvLyDetails.
    ''' </summary>
    Public ReadOnly Property LayoutBomHeaderDetailsRepository() As IRepository(Of RndvLyBomHeaderDetails) Implements IUnitOfWork.LayoutBomHeaderDetailsRepository
      Get
        If mLayoutBomHeaderDetailsRepository Is Nothing Then
          mLayoutBomHeaderDetailsRepository = New Repositories.GenericRepository(Of RndvLyBomHeaderDetails)(mContext)
        End If
        Return mLayoutBomHeaderDetailsRepository
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvLy. InfoFieldLayoutRepository wraps RndvIeLy, which is a different type and field.
    ''' </summary>
    Public ReadOnly Property LayoutRepository() As IRepository(Of RndvLy) Implements IUnitOfWork.LayoutRepository
      Get
        If mLayoutRepository Is Nothing Then
          mLayoutRepository = New Repositories.GenericRepository(Of RndvLy)(mContext)
        End If
        Return mLayoutRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLyHs. It sits on mContext with the other layout repositories.
    ''' </summary>
    Public ReadOnly Property LayoutHistoryRepository() As IRepository(Of RndvLyHs) Implements IUnitOfWork.LayoutHistoryRepository
      Get
        If mLayoutHistoryRepository Is Nothing Then
          mLayoutHistoryRepository = New Repositories.GenericRepository(Of RndvLyHs)(mContext)
        End If
        Return mLayoutHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLyPref. PreferencesRepository wraps RndvPref and TaskPreferences wraps RndvTkPref,
    ''' so there are three separate preference repositories.
    ''' </summary>
    Public ReadOnly Property LayoutPreferencesRepository() As IRepository(Of RndvLyPref) Implements IUnitOfWork.LayoutPreferencesRepository
      Get
        If mLayoutPreferencesRepository Is Nothing Then
          mLayoutPreferencesRepository = New Repositories.GenericRepository(Of RndvLyPref)(mContext)
        End If
        Return mLayoutPreferencesRepository
      End Get
    End Property

#End Region

#Region "WorksheetType"

    ''' <summary>
    ''' Repositories for worksheet types, their attributes, info profiles, rows and access rights.
    ''' </summary>
    Private mWorksheetTypeRepository As IRepository(Of RndvWt)
    ''' <summary>
    ''' Backs WorksheetTypeHistoryRepository.
    ''' </summary>
    Private mWorksheetTypeHistoryRepository As IRepository(Of RndvWtHs)
    Private mWorksheetTypeAttributes As IRepository(Of RndvWtAu)
    ''' <summary>
    ''' Backs WorksheetTypeInfoProfiles, type RndvWtIp.
    ''' </summary>
    Private mWorksheetTypeInfoProfiles As IRepository(Of RndvWtIp)
    Private mWorksheetTypeInfoProfileAttributes As IRepository(Of RndvWtIpAu)
    ''' <summary>
    ''' Backs WorksheetTypeRows, type RndvWtRows.
    ''' </summary>
    Private mWorksheetTypeRows As IRepository(Of RndvWtRows)
    Private mWorksheetTypeAccessRights As IRepository(Of RndvWtAc)

    ''' <summary>
    ''' Wraps RndvWtAu and is built on first read.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeAttributes() As IRepository(Of RndvWtAu) Implements IUnitOfWork.WorksheetTypeAttributes
      Get
        If mWorksheetTypeAttributes Is Nothing Then
          mWorksheetTypeAttributes = New Repositories.GenericRepository(Of RndvWtAu)(mContext)
        End If
        Return mWorksheetTypeAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWtHs. It shares mContext with WorksheetTypeRepository.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeHistoryRepository() As IRepository(Of RndvWtHs) Implements IUnitOfWork.WorksheetTypeHistoryRepository
      Get
        If mWorksheetTypeHistoryRepository Is Nothing Then
          mWorksheetTypeHistoryRepository = New Repositories.GenericRepository(Of RndvWtHs)(mContext)
        End If
        Return mWorksheetTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWtIpAu. It is cached apart from WorksheetTypeInfoProfiles, which wraps RndvWtIp.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeInfoProfileAttributes() As IRepository(Of RndvWtIpAu) Implements IUnitOfWork.WorksheetTypeInfoProfileAttributes
      Get
        If mWorksheetTypeInfoProfileAttributes Is Nothing Then
          mWorksheetTypeInfoProfileAttributes = New Repositories.GenericRepository(Of RndvWtIpAu)(mContext)
        End If
        Return mWorksheetTypeInfoProfileAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWtIp. It is a separate type from RndvIp in InfoProfileRepository.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeInfoProfiles() As IRepository(Of RndvWtIp) Implements IUnitOfWork.WorksheetTypeInfoProfiles
      Get
        If mWorksheetTypeInfoProfiles Is Nothing Then
          mWorksheetTypeInfoProfiles = New Repositories.GenericRepository(Of RndvWtIp)(mContext)
        End If
        Return mWorksheetTypeInfoProfiles
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWt. It is not built when a sibling WorksheetType property is read.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeRepository() As IRepository(Of RndvWt) Implements IUnitOfWork.WorksheetTypeRepository
      Get
        If mWorksheetTypeRepository Is Nothing Then
          mWorksheetTypeRepository = New Repositories.GenericRepository(Of RndvWt)(mContext)
        End If
        Return mWorksheetTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWtRows. SpreadSheetCoRowRepository wraps RndvSpreadSheetCoRow, which is a
    ''' different type.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeRows() As IRepository(Of RndvWtRows) Implements IUnitOfWork.WorksheetTypeRows
      Get
        If mWorksheetTypeRows Is Nothing Then
          mWorksheetTypeRows = New Repositories.GenericRepository(Of RndvWtRows)(mContext)
        End If
        Return mWorksheetTypeRows
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvWtAc, under the IUnitOfWork name WorksheetTypeAccessRights.
    ''' </summary>
    Public ReadOnly Property WorksheetTypeAccessRights() As IRepository(Of RndvWtAc) Implements IUnitOfWork.WorksheetTypeAccessRights
      Get
        If mWorksheetTypeAccessRights Is Nothing Then
          mWorksheetTypeAccessRights = New Repositories.GenericRepository(Of RndvWtAc)(mContext)
        End If
        Return mWorksheetTypeAccessRights
      End Get
    End Property

#End Region

#Region "Frame"
    ''' <summary>
    ''' Repositories for frames, their history, access rights, attributes and info profiles.
    ''' </summary>
    Private mFrameRepository As IRepository(Of RndvFr)
    ''' <summary>
    ''' Backs FrameHistoryRepository.
    ''' </summary>
    Private mFrameHistoryRepository As IRepository(Of RndvFrHs)
    Private mFrameAccessRights As IRepository(Of RndvFrAc)
    Private mFrameAttributes As IRepository(Of RndvFrAu)
    ''' <summary>
    ''' Backs FrameInfoProfiles, type RndvFrIp.
    ''' </summary>
    Private mFrameInfoProfiles As IRepository(Of RndvFrIp)
    Private mFrameInfoProfileAttributes As IRepository(Of RndvFrIpAu)

    ''' <summary>
    ''' Wraps RndvFr. The history, access-rights, attributes and info-profile properties below each
    ''' have their own field.
    ''' </summary>
    Public ReadOnly Property FrameRepository() As IRepository(Of RndvFr) Implements IUnitOfWork.FrameRepository
      Get
        If mFrameRepository Is Nothing Then
          mFrameRepository = New Repositories.GenericRepository(Of RndvFr)(mContext)
        End If
        Return mFrameRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFrHs and shares mContext with FrameRepository.
    ''' </summary>
    Public ReadOnly Property FrameHistoryRepository() As IRepository(Of RndvFrHs) Implements IUnitOfWork.FrameHistoryRepository
      Get
        If mFrameHistoryRepository Is Nothing Then
          mFrameHistoryRepository = New Repositories.GenericRepository(Of RndvFrHs)(mContext)
        End If
        Return mFrameHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFrAc and is created on the first read of this property.
    ''' </summary>
    Public ReadOnly Property FrameAccessRights() As IRepository(Of RndvFrAc) Implements IUnitOfWork.FrameAccessRights
      Get
        If mFrameAccessRights Is Nothing Then
          mFrameAccessRights = New Repositories.GenericRepository(Of RndvFrAc)(mContext)
        End If
        Return mFrameAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFrAu. The property name has no Repository suffix, and it is backed by
    ''' mFrameAttributes.
    ''' </summary>
    Public ReadOnly Property FrameAttributes() As IRepository(Of RndvFrAu) Implements IUnitOfWork.FrameAttributes
      Get
        If mFrameAttributes Is Nothing Then
          mFrameAttributes = New Repositories.GenericRepository(Of RndvFrAu)(mContext)
        End If
        Return mFrameAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFrIp. It is cached apart from FrameInfoProfileAttributes.
    ''' </summary>
    Public ReadOnly Property FrameInfoProfiles() As IRepository(Of RndvFrIp) Implements IUnitOfWork.FrameInfoProfiles
      Get
        If mFrameInfoProfiles Is Nothing Then
          mFrameInfoProfiles = New Repositories.GenericRepository(Of RndvFrIp)(mContext)
        End If
        Return mFrameInfoProfiles
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFrIpAu. It is built independently of FrameInfoProfiles.
    ''' </summary>
    Public ReadOnly Property FrameInfoProfileAttributes() As IRepository(Of RndvFrIpAu) Implements IUnitOfWork.FrameInfoProfileAttributes
      Get
        If mFrameInfoProfileAttributes Is Nothing Then
          mFrameInfoProfileAttributes = New Repositories.GenericRepository(Of RndvFrIpAu)(mContext)
        End If
        Return mFrameInfoProfileAttributes
      End Get
    End Property

#End Region

#Region "PlateType"

    ''' <summary>
    ''' Repositories for plate types, their attributes, info profiles, wells and access rights.
    ''' </summary>
    Private mPlateTypeRepository As IRepository(Of RndvPlt)
    ''' <summary>
    ''' Backs PlateTypeHistoryRepository.
    ''' </summary>
    Private mPlateTypeHistoryRepository As IRepository(Of RndvPltHs)
    Private mPlateTypeAttributes As IRepository(Of RndvPltAu)
    Private mPlateTypeInfoProfiles As IRepository(Of RndvPltIp)
    Private mPlateTypeInfoProfileAttributes As IRepository(Of RndvPltIpAu)
    ''' <summary>
    ''' Backs PlateTypeWells, type RndvPltWell.
    ''' </summary>
    Private mPlateTypeWells As IRepository(Of RndvPltWell)
    Private mPlateTypeAccessRights As IRepository(Of RndvPltAc)

    ''' <summary>
    ''' Wraps RndvPltAu and is built on first read.
    ''' </summary>
    Public ReadOnly Property PlateTypeAttributes() As IRepository(Of RndvPltAu) Implements IUnitOfWork.PlateTypeAttributes
      Get
        If mPlateTypeAttributes Is Nothing Then
          mPlateTypeAttributes = New Repositories.GenericRepository(Of RndvPltAu)(mContext)
        End If
        Return mPlateTypeAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPltHs and shares mContext with PlateTypeRepository.
    ''' </summary>
    Public ReadOnly Property PlateTypeHistoryRepository() As IRepository(Of RndvPltHs) Implements IUnitOfWork.PlateTypeHistoryRepository
      Get
        If mPlateTypeHistoryRepository Is Nothing Then
          mPlateTypeHistoryRepository = New Repositories.GenericRepository(Of RndvPltHs)(mContext)
        End If
        Return mPlateTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPltIpAu. It is cached apart from PlateTypeInfoProfiles.
    ''' </summary>
    Public ReadOnly Property PlateTypeInfoProfileAttributes() As IRepository(Of RndvPltIpAu) Implements IUnitOfWork.PlateTypeInfoProfileAttributes
      Get
        If mPlateTypeInfoProfileAttributes Is Nothing Then
          mPlateTypeInfoProfileAttributes = New Repositories.GenericRepository(Of RndvPltIpAu)(mContext)
        End If
        Return mPlateTypeInfoProfileAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPltIp. It is a separate type from RndvIp in InfoProfileRepository.
    ''' </summary>
    Public ReadOnly Property PlateTypeInfoProfiles() As IRepository(Of RndvPltIp) Implements IUnitOfWork.PlateTypeInfoProfiles
      Get
        If mPlateTypeInfoProfiles Is Nothing Then
          mPlateTypeInfoProfiles = New Repositories.GenericRepository(Of RndvPltIp)(mContext)
        End If
        Return mPlateTypeInfoProfiles
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvPlt. It is not built when PlateTypeWells or another sibling is read.
    ''' </summary>
    Public ReadOnly Property PlateTypeRepository() As IRepository(Of RndvPlt) Implements IUnitOfWork.PlateTypeRepository
      Get
        If mPlateTypeRepository Is Nothing Then
          mPlateTypeRepository = New Repositories.GenericRepository(Of RndvPlt)(mContext)
        End If
        Return mPlateTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPltWell. It is created only when this property is first read.
    ''' </summary>
    Public ReadOnly Property PlateTypeWells() As IRepository(Of RndvPltWell) Implements IUnitOfWork.PlateTypeWells
      Get
        If mPlateTypeWells Is Nothing Then
          mPlateTypeWells = New Repositories.GenericRepository(Of RndvPltWell)(mContext)
        End If
        Return mPlateTypeWells
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPltAc and is bound to IUnitOfWork.PlateTypeAccessRights.
    ''' </summary>
    Public ReadOnly Property PlateTypeAccessRights() As IRepository(Of RndvPltAc) Implements IUnitOfWork.PlateTypeAccessRights
      Get
        If mPlateTypeAccessRights Is Nothing Then
          mPlateTypeAccessRights = New Repositories.GenericRepository(Of RndvPltAc)(mContext)
        End If
        Return mPlateTypeAccessRights
      End Get
    End Property

#End Region

#Region "Tasks"
    ''' <summary>
    ''' Task repositories. The field names differ from the property names: mTaskDetails backs
    ''' TaskDetailsRepository.
    ''' </summary>
    Private mTaskRepository As IRepository(Of RndvTk)
    ''' <summary>
    ''' Backs TaskHistoryRepository.
    ''' </summary>
    Private mTaskHistoryRepository As IRepository(Of RndvTkHs)
    Private mTaskDetails As IRepository(Of RndvTkDetails)
    ''' <summary>
    ''' Backs TaskDetailsSqlRepository, though its name drops Repository.
    ''' </summary>
    Private mTaskDetailsSql As IRepository(Of RndvTkDetailsSql)
    ''' <summary>
    ''' Backs TaskPreferences, type RndvTkPref.
    ''' </summary>
    Private mTaskPreferences As IRepository(Of RndvTkPref)

    ''' <summary>
    ''' The test is on mTaskDetails, whose name is shorter than the property's. Searching for
    ''' mTaskDetailsRepository finds nothing.
    ''' </summary>
    Public ReadOnly Property TaskDetailsRepository() As IRepository(Of RndvTkDetails) Implements IUnitOfWork.TaskDetailsRepository
      Get
        If mTaskDetails Is Nothing Then
          mTaskDetails = New Repositories.GenericRepository(Of RndvTkDetails)(mContext)
        End If
        Return mTaskDetails
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvTkHs and shares mContext with TaskRepository.
    ''' </summary>
    Public ReadOnly Property TaskHistoryRepository() As IRepository(Of RndvTkHs) Implements IUnitOfWork.TaskHistoryRepository
      Get
        If mTaskHistoryRepository Is Nothing Then
          mTaskHistoryRepository = New Repositories.GenericRepository(Of RndvTkHs)(mContext)
        End If
        Return mTaskHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvTkDetailsSql and is cached in mTaskDetailsSql. It is separate from
    ''' TaskDetailsRepository, which wraps RndvTkDetails.
    ''' </summary>
    Public ReadOnly Property TaskDetailsSqlRepository() As IRepository(Of RndvTkDetailsSql) Implements IUnitOfWork.TaskDetailsSqlRepository
      Get
        If mTaskDetailsSql Is Nothing Then
          mTaskDetailsSql = New Repositories.GenericRepository(Of RndvTkDetailsSql)(mContext)
        End If
        Return mTaskDetailsSql
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvTkPref. LayoutPreferencesRepository and PreferencesRepository wrap their own
    ''' preference types.
    ''' </summary>
    Public ReadOnly Property TaskPreferences() As IRepository(Of RndvTkPref) Implements IUnitOfWork.TaskPreferences
      Get
        If mTaskPreferences Is Nothing Then
          mTaskPreferences = New Repositories.GenericRepository(Of RndvTkPref)(mContext)
        End If
        Return mTaskPreferences
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvTk. It is declared last in this region but built whenever it is first read.
    ''' </summary>
    Public ReadOnly Property TaskRepository() As IRepository(Of RndvTk) Implements IUnitOfWork.TaskRepository
      Get
        If mTaskRepository Is Nothing Then
          mTaskRepository = New Repositories.GenericRepository(Of RndvTk)(mContext)
        End If
        Return mTaskRepository
      End Get
    End Property

#End Region

#Region "LifeCycle"

    ''' <summary>
    ''' Repositories for life cycles, their types, history, transitions, statuses and the RndvLcAf,
    ''' RndvLcFa, RndvLcFaUp and RndvLcFaUs entities reached through the transition properties.
    ''' </summary>
    Private mLifeCycleTypeRepository As IRepository(Of RndvLcType)
    ''' <summary>
    ''' Backs LifeCycleRepository, type RndvLc.
    ''' </summary>
    Private mLifeCycleRepository As IRepository(Of RndvLc)
    Private mLifeCycleHistoryRepository As IRepository(Of RndvLcHs)
    ''' <summary>
    ''' Backs LifeCycleTransitionsRepository, type RndvLcTr.
    ''' </summary>
    Private mLifeCycleTransitionsRepository As IRepository(Of RndvLcTr)

    ''' <summary>
    ''' Backs LifeCycleTransitionActionFunctionsRepository, type RndvLcAf.
    ''' </summary>
    Private mLifeCycleTransitionActionFunctionsRepository As IRepository(Of RndvLcAf)
    Private mLifeCycleTransitionFAsRepository As IRepository(Of RndvLcFa)
    Private mLifeCycleTransitionFAUPsRepository As IRepository(Of RndvLcFaUp)
    Private mLifeCycleTransitionFAUSsRepository As IRepository(Of RndvLcFaUs)
    ''' <summary>
    ''' Backs LifeCycleStatusesRepository, type RndvLcSs. StatusRepository and StatusesRepository
    ''' wrap RndvSs instead.
    ''' </summary>
    Private mLifeCycleStatusesRepository As IRepository(Of RndvLcSs)
    ''' <summary>
    ''' Backs LifeCycleLifeCycleTypesRepository, type RndvLcLcType.
    ''' </summary>
    Private mLifeCycleLifeCycleTypesRepository As IRepository(Of RndvLcLcType)

    Public ReadOnly Property LifeCycleTypeRepository() As IRepository(Of RndvLcType) Implements IUnitOfWork.LifeCycleTypeRepository
      Get
        ' The parentheses around the test change nothing in Visual Basic. This getter behaves
        ' exactly like the ones written without them.
        If (mLifeCycleTypeRepository Is Nothing) Then
          mLifeCycleTypeRepository = New Repositories.GenericRepository(Of RndvLcType)(mContext)
        End If
        Return mLifeCycleTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLc. It is separate from LifeCycleTypeRepository, which wraps RndvLcType.
    ''' </summary>
    Public ReadOnly Property LifeCycleRepository() As IRepository(Of RndvLc) Implements IUnitOfWork.LifeCycleRepository
      Get
        If (mLifeCycleRepository Is Nothing) Then
          mLifeCycleRepository = New Repositories.GenericRepository(Of RndvLc)(mContext)
        End If
        Return mLifeCycleRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcHs and shares mContext with LifeCycleRepository.
    ''' </summary>
    Public ReadOnly Property LifeCycleHistoryRepository() As IRepository(Of RndvLcHs) Implements IUnitOfWork.LifeCycleHistoryRepository
      Get
        If (mLifeCycleHistoryRepository Is Nothing) Then
          mLifeCycleHistoryRepository = New Repositories.GenericRepository(Of RndvLcHs)(mContext)
        End If
        Return mLifeCycleHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcTr. The RndvLcAf, RndvLcFa, RndvLcFaUp and RndvLcFaUs properties below each keep
    ''' their own field.
    ''' </summary>
    Public ReadOnly Property LifeCycleTransitionsRepository() As IRepository(Of RndvLcTr) Implements IUnitOfWork.LifeCycleTransitionsRepository
      Get
        If mLifeCycleTransitionsRepository Is Nothing Then
          mLifeCycleTransitionsRepository = New Repositories.GenericRepository(Of RndvLcTr)(mContext)
        End If
        Return mLifeCycleTransitionsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcAf and is built on the first read of this property only.
    ''' </summary>
    Public ReadOnly Property LifeCycleTransitionActionFunctionsRepository() As IRepository(Of RndvLcAf) Implements IUnitOfWork.LifeCycleTransitionActionFunctionsRepository
      Get
        If mLifeCycleTransitionActionFunctionsRepository Is Nothing Then
          mLifeCycleTransitionActionFunctionsRepository = New Repositories.GenericRepository(Of RndvLcAf)(mContext)
        End If
        Return mLifeCycleTransitionActionFunctionsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcFa. It is cached apart from the RndvLcFaUp and RndvLcFaUs repositories.
    ''' </summary>
    Public ReadOnly Property LifeCycleTransitionFAsRepository() As IRepository(Of RndvLcFa) Implements IUnitOfWork.LifeCycleTransitionFAsRepository
      Get
        If mLifeCycleTransitionFAsRepository Is Nothing Then
          mLifeCycleTransitionFAsRepository = New Repositories.GenericRepository(Of RndvLcFa)(mContext)
        End If
        Return mLifeCycleTransitionFAsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcFaUp, cached in mLifeCycleTransitionFAUPsRepository.
    ''' </summary>
    Public ReadOnly Property LifeCycleTransitionFAUPsRepository() As IRepository(Of RndvLcFaUp) Implements IUnitOfWork.LifeCycleTransitionFAUPsRepository
      Get
        If mLifeCycleTransitionFAUPsRepository Is Nothing Then
          mLifeCycleTransitionFAUPsRepository = New Repositories.GenericRepository(Of RndvLcFaUp)(mContext)
        End If
        Return mLifeCycleTransitionFAUPsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcFaUs, cached in mLifeCycleTransitionFAUSsRepository.
    ''' </summary>
    Public ReadOnly Property LifeCycleTransitionFAUSsRepository() As IRepository(Of RndvLcFaUs) Implements IUnitOfWork.LifeCycleTransitionFAUSsRepository
      Get
        If mLifeCycleTransitionFAUSsRepository Is Nothing Then
          mLifeCycleTransitionFAUSsRepository = New Repositories.GenericRepository(Of RndvLcFaUs)(mContext)
        End If
        Return mLifeCycleTransitionFAUSsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcSs. It is not the same type as RndvSs in StatusesRepository and
    ''' StatusRepository.
    ''' </summary>
    Public ReadOnly Property LifeCycleStatusesRepository() As IRepository(Of RndvLcSs) Implements IUnitOfWork.LifeCycleStatusesRepository
      Get
        If mLifeCycleStatusesRepository Is Nothing Then
          mLifeCycleStatusesRepository = New Repositories.GenericRepository(Of RndvLcSs)(mContext)
        End If
        Return mLifeCycleStatusesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLcLcType. It is separate from LifeCycleTypeRepository, which wraps RndvLcType.
    ''' </summary>
    Public ReadOnly Property LifeCycleLifeCycleTypesRepository() As IRepository(Of RndvLcLcType) Implements IUnitOfWork.LifeCycleLifeCycleTypesRepository
      Get
        If mLifeCycleLifeCycleTypesRepository Is Nothing Then
          mLifeCycleLifeCycleTypesRepository = New Repositories.GenericRepository(Of RndvLcLcType)(mContext)
        End If
        Return mLifeCycleLifeCycleTypesRepository
      End Get
    End Property

#End Region

#Region "Statuses"

    ''' <summary>
    ''' Backs StatusesRepository. StatusRepository in the Competence region wraps the same entity
    ''' type, RndvSs, through its own field. The two properties return different repository objects
    ''' over the same context, so changes through either are saved together.
    ''' </summary>
    Private mStatusesRepository As IRepository(Of RndvSs)

    Public ReadOnly Property StatusesRepository() As IRepository(Of RndvSs) Implements IUnitOfWork.StatusesRepository
      Get
        ' Worked case with two threads: both read StatusesRepository at once, both see Nothing and
        ' both build a repository, and the later assignment is the one kept. The first caller
        ' holds an object that is no longer stored here, though both objects wrap mContext.
        If (mStatusesRepository Is Nothing) Then
          mStatusesRepository = New Repositories.GenericRepository(Of RndvSs)(mContext)
        End If
        ' Returns mStatusesRepository, never mStatusRepository, so comparing this result with
        ' StatusRepository by reference gives False once both are built.
        Return mStatusesRepository
      End Get
    End Property

#End Region

#Region "Users"
    ''' <summary>
    ''' Repositories for users, user profiles, the links between them, and preferences.
    ''' </summary>
    Private mUserRepository As IRepository(Of RndvUs)

    ''' <summary>
    ''' Backs UserProfileRepository, type RndvUp.
    ''' </summary>
    Private mUserProfileRepository As IRepository(Of RndvUp)

    ''' <summary>
    ''' Backs UserProfileUsersRepository, type RndvUpUs.
    ''' </summary>
    Private mUserProfileUsersRepository As IRepository(Of RndvUpUs)
    ''' <summary>
    ''' Backs PreferencesRepository, type RndvPref.
    ''' </summary>
    Private mPreferences As IRepository(Of RndvPref)

    ''' <summary>
    ''' Wraps RndvUs. It is built without touching the profile repositories.
    ''' </summary>
    Public ReadOnly Property UserRepository() As IRepository(Of RndvUs) Implements IUnitOfWork.UserRepository
      Get
        If mUserRepository Is Nothing Then
          mUserRepository = New Repositories.GenericRepository(Of RndvUs)(mContext)
        End If
        Return mUserRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvUp. It is separate from UserProfileUsersRepository, which wraps RndvUpUs.
    ''' </summary>
    Public ReadOnly Property UserProfileRepository() As IRepository(Of RndvUp) Implements IUnitOfWork.UserProfileRepository
      Get
        If mUserProfileRepository Is Nothing Then
          mUserProfileRepository = New Repositories.GenericRepository(Of RndvUp)(mContext)
        End If
        Return mUserProfileRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvUpUs. It is cached apart from both UserRepository and UserProfileRepository.
    ''' </summary>
    Public ReadOnly Property UserProfileUsersRepository() As IRepository(Of RndvUpUs) Implements IUnitOfWork.UserProfileUsersRepository
      Get
        If mUserProfileUsersRepository Is Nothing Then
          mUserProfileUsersRepository = New Repositories.GenericRepository(Of RndvUpUs)(mContext)
        End If
        Return mUserProfileUsersRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvPref. It is separate from LayoutPreferencesRepository and TaskPreferences, which
    ''' wrap their own entity types.
    ''' </summary>
    Public ReadOnly Property PreferencesRepository() As IRepository(Of RndvPref) Implements IUnitOfWork.PreferencesRepository
      Get
        If (mPreferences Is Nothing) Then
          mPreferences = New Repositories.GenericRepository(Of RndvPref)(mContext)
        End If
        Return mPreferences
      End Get
    End Property

#End Region

#Region "ChartType"
    ''' <summary>
    ''' Chart type repositories. mChartTypeAccessRightsRepository backs the property
    ''' ChartTypeAccessRights.
    ''' </summary>
    Private mChartTypeRepository As IRepository(Of RndvCy)
    ''' <summary>
    ''' Backs ChartTypeStyleRepository, type RndvCyStyle.
    ''' </summary>
    Private mChartTypeStyleRepository As IRepository(Of RndvCyStyle)
    Private mChartTypeAttributesRepository As IRepository(Of RndvCyAu)
    ''' <summary>
    ''' Backs ChartTypeHistoryRepository.
    ''' </summary>
    Private mChartTypeHistoryRepository As IRepository(Of RndvCyHs)
    ''' <summary>
    ''' Backs ChartTypeAccessRights, even though the field name ends in Repository and the property
    ''' name does not.
    ''' </summary>
    Private mChartTypeAccessRightsRepository As IRepository(Of RndvCyAc)

    ''' <summary>
    ''' Gets the ChartTypeRepository.
    ''' </summary>
    Public ReadOnly Property ChartTypeRepository() As IRepository(Of RndvCy) Implements IUnitOfWork.ChartTypeRepository
      Get
        ' Wraps RndvCy. ParameterDefinitionChartTypes wraps RndvPrCy and is not returned here.
        If mChartTypeRepository Is Nothing Then
          mChartTypeRepository = New Repositories.GenericRepository(Of RndvCy)(mContext)
        End If
        Return mChartTypeRepository
      End Get
    End Property


    ''' <summary>
    ''' Gets the ChartTypeStyleRepository.
    ''' </summary>
    Public ReadOnly Property ChartTypeStyleRepository() As IRepository(Of RndvCyStyle) Implements IUnitOfWork.ChartTypeStyleRepository
      Get
        ' Wraps RndvCyStyle. It is built independently of ChartTypeRepository.
        If mChartTypeStyleRepository Is Nothing Then
          mChartTypeStyleRepository = New Repositories.GenericRepository(Of RndvCyStyle)(mContext)
        End If
        Return mChartTypeStyleRepository
      End Get
    End Property


    ''' <summary>
    ''' Gets the ChartTypeAttributesRepository.
    ''' </summary>
    Public ReadOnly Property ChartTypeAttributesRepository() As IRepository(Of RndvCyAu) Implements IUnitOfWork.ChartTypeAttributesRepository
      Get
        ' Wraps RndvCyAu and is created only on its first read.
        If mChartTypeAttributesRepository Is Nothing Then
          mChartTypeAttributesRepository = New Repositories.GenericRepository(Of RndvCyAu)(mContext)
        End If
        Return mChartTypeAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Gets the ChartTypeHistoryRepository.
    ''' </summary>
    Public ReadOnly Property ChartTypeHistoryRepository() As IRepository(Of RndvCyHs) Implements IUnitOfWork.ChartTypeHistoryRepository
      Get
        ' Wraps RndvCyHs and shares mContext with ChartTypeRepository.
        If mChartTypeHistoryRepository Is Nothing Then
          mChartTypeHistoryRepository = New Repositories.GenericRepository(Of RndvCyHs)(mContext)
        End If
        Return mChartTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Gets the ChartTypeAccessRights.
    ''' </summary>
    Public ReadOnly Property ChartTypeAccessRights() As IRepository(Of RndvCyAc) Implements IUnitOfWork.ChartTypeAccessRights
      Get
        ' The field tested is mChartTypeAccessRightsRepository. Its name carries a Repository
        ' suffix that the property name lacks.
        If mChartTypeAccessRightsRepository Is Nothing Then
          mChartTypeAccessRightsRepository = New Repositories.GenericRepository(Of RndvCyAc)(mContext)
        End If
        Return mChartTypeAccessRightsRepository
      End Get
    End Property

#End Region

#Region "EventTemplate"

    ''' <summary>
    ''' Event template repositories. mEventTemplateAccessRightsRepository backs
    ''' EventTemplateAccessRights.
    ''' </summary>
    Private mEventTemplateRepository As IRepository(Of RndvEt)
    ''' <summary>
    ''' Backs EventTemplateAttributesRepository.
    ''' </summary>
    Private mEventTemplateAttributesRepository As IRepository(Of RndvEtAu)
    Private mEventTemplateHistoryRepository As IRepository(Of RndvEtHs)
    ''' <summary>
    ''' Backs EventTemplateAccessRights, despite the Repository suffix on the field name.
    ''' </summary>
    Private mEventTemplateAccessRightsRepository As IRepository(Of RndvEtAc)

    ''' <summary>
    ''' Wraps RndvEt. SchedulerTemplateEventTemplates wraps RndvSchtEt, which is a different type
    ''' with its own field.
    ''' </summary>
    Public ReadOnly Property EventTemplateRepository() As IRepository(Of RndvEt) Implements IUnitOfWork.EventTemplateRepository
      Get
        If mEventTemplateRepository Is Nothing Then
          mEventTemplateRepository = New Repositories.GenericRepository(Of RndvEt)(mContext)
        End If
        Return mEventTemplateRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEtAu and is built on first read.
    ''' </summary>
    Public ReadOnly Property EventTemplateAttributesRepository() As IRepository(Of RndvEtAu) Implements IUnitOfWork.EventTemplateAttributesRepository
      Get
        If mEventTemplateAttributesRepository Is Nothing Then
          mEventTemplateAttributesRepository = New Repositories.GenericRepository(Of RndvEtAu)(mContext)
        End If
        Return mEventTemplateAttributesRepository
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvEtHs and shares mContext with EventTemplateRepository.
    ''' </summary>
    Public ReadOnly Property EventTemplateHistoryRepository() As IRepository(Of RndvEtHs) Implements IUnitOfWork.EventTemplateHistoryRepository
      Get
        If mEventTemplateHistoryRepository Is Nothing Then
          mEventTemplateHistoryRepository = New Repositories.GenericRepository(Of RndvEtHs)(mContext)
        End If
        Return mEventTemplateHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' The test is on mEventTemplateAccessRightsRepository, whose name differs from the property's.
    ''' </summary>
    Public ReadOnly Property EventTemplateAccessRights() As IRepository(Of RndvEtAc) Implements IUnitOfWork.EventTemplateAccessRights
      Get
        If mEventTemplateAccessRightsRepository Is Nothing Then
          mEventTemplateAccessRightsRepository = New Repositories.GenericRepository(Of RndvEtAc)(mContext)
        End If
        Return mEventTemplateAccessRightsRepository
      End Get
    End Property

#End Region

#Region "SchedulerTemplate"
    ''' <summary>
    ''' Scheduler template repositories, including the links from a scheduler template to event
    ''' templates.
    ''' </summary>
    Private mSchedulerTemplateRepository As IRepository(Of RndvScht)
    ''' <summary>
    ''' Backs SchedulerTemplateHistoryRepository.
    ''' </summary>
    Private mSchedulerTemplateHistoryRepository As IRepository(Of RndvSchtHs)
    Private mSchedulerTemplateAccessRights As IRepository(Of RndvSchtAc)
    Private mSchedulerTemplateAttributes As IRepository(Of RndvSchtAu)
    ''' <summary>
    ''' Backs SchedulerTemplateEventTemplates, type RndvSchtEt.
    ''' </summary>
    Private mSchedulerTemplateEventTemplates As IRepository(Of RndvSchtEt)

    ''' <summary>
    ''' Wraps RndvScht. It is not built when another SchedulerTemplate property is read.
    ''' </summary>
    Public ReadOnly Property SchedulerTemplateRepository() As IRepository(Of RndvScht) Implements IUnitOfWork.SchedulerTemplateRepository
      Get
        If mSchedulerTemplateRepository Is Nothing Then
          mSchedulerTemplateRepository = New Repositories.GenericRepository(Of RndvScht)(mContext)
        End If
        Return mSchedulerTemplateRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSchtHs and shares mContext with SchedulerTemplateRepository.
    ''' </summary>
    Public ReadOnly Property SchedulerTemplateHistoryRepository() As IRepository(Of RndvSchtHs) Implements IUnitOfWork.SchedulerTemplateHistoryRepository
      Get
        If mSchedulerTemplateHistoryRepository Is Nothing Then
          mSchedulerTemplateHistoryRepository = New Repositories.GenericRepository(Of RndvSchtHs)(mContext)
        End If
        Return mSchedulerTemplateHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSchtAc and is bound to IUnitOfWork.SchedulerTemplateAccessRights.
    ''' </summary>
    Public ReadOnly Property SchedulerTemplateAccessRights() As IRepository(Of RndvSchtAc) Implements IUnitOfWork.SchedulerTemplateAccessRights
      Get
        If mSchedulerTemplateAccessRights Is Nothing Then
          mSchedulerTemplateAccessRights = New Repositories.GenericRepository(Of RndvSchtAc)(mContext)
        End If
        Return mSchedulerTemplateAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSchtAu, cached in mSchedulerTemplateAttributes.
    ''' </summary>
    Public ReadOnly Property SchedulerTemplateAttributes() As IRepository(Of RndvSchtAu) Implements IUnitOfWork.SchedulerTemplateAttributes
      Get
        If mSchedulerTemplateAttributes Is Nothing Then
          mSchedulerTemplateAttributes = New Repositories.GenericRepository(Of RndvSchtAu)(mContext)
        End If
        Return mSchedulerTemplateAttributes
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSchtEt. EventTemplateRepository wraps RndvEt, so reading this does not create the
    ''' event template repository.
    ''' </summary>
    Public ReadOnly Property SchedulerTemplateEventTemplates() As IRepository(Of RndvSchtEt) Implements IUnitOfWork.SchedulerTemplateEventTemplates
      Get
        If mSchedulerTemplateEventTemplates Is Nothing Then
          mSchedulerTemplateEventTemplates = New Repositories.GenericRepository(Of RndvSchtEt)(mContext)
        End If
        Return mSchedulerTemplateEventTemplates
      End Get
    End Property
#End Region

#Region "Languages"

    ''' <summary>
    ''' Backs LanguagesRepository.
    ''' </summary>
    Private mLanguages As IRepository(Of RndvLang)

    ''' <summary>
    ''' Wraps RndvLang. The test is on mLanguages, which has no Repository suffix, though the
    ''' property name has one.
    ''' </summary>
    Public ReadOnly Property LanguagesRepository() As IRepository(Of RndvLang) Implements IUnitOfWork.LanguagesRepository
      Get
        If (mLanguages Is Nothing) Then
          mLanguages = New Repositories.GenericRepository(Of RndvLang)(mContext)
        End If
        Return mLanguages
      End Get
    End Property

#End Region

#Region "Locations"

    ''' <summary>
    ''' Repositories for location types, locations, their history and location allergens.
    ''' </summary>
    Private mLocationTypeRepository As IRepository(Of RndvLoType)
    ''' <summary>
    ''' Backs LocationTypeHistoryRepository, type RndvLoTypeHs.
    ''' </summary>
    Private mLocationTypeHistoryRepository As IRepository(Of RndvLoTypeHs)

    Private mLocationRepository As IRepository(Of RndvLo)
    ''' <summary>
    ''' Backs LocationHistoryRepository, type RndvLoHs. It is separate from the location-type
    ''' history field above.
    ''' </summary>
    Private mLocationHistoryRepository As IRepository(Of RndvLoHs)

    ''' <summary>
    ''' Backs LocationAllergensRepository, type RndvLoAl.
    ''' </summary>
    Private mLocationAllergensRepository As IRepository(Of RndvLoAl)

    ''' <summary>
    ''' Wraps RndvLoType. It is separate from LocationRepository, which wraps RndvLo.
    ''' </summary>
    Public ReadOnly Property LocationTypeRepository() As IRepository(Of RndvLoType) Implements IUnitOfWork.LocationTypeRepository
      Get
        If (mLocationTypeRepository Is Nothing) Then
          mLocationTypeRepository = New Repositories.GenericRepository(Of RndvLoType)(mContext)
        End If
        Return mLocationTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLoTypeHs. LocationHistoryRepository wraps RndvLoHs, so the two history properties
    ''' return different repositories.
    ''' </summary>
    Public ReadOnly Property LocationTypeHistoryRepository() As IRepository(Of RndvLoTypeHs) Implements IUnitOfWork.LocationTypeHistoryRepository
      Get
        If (mLocationTypeHistoryRepository Is Nothing) Then
          mLocationTypeHistoryRepository = New Repositories.GenericRepository(Of RndvLoTypeHs)(mContext)
        End If
        Return mLocationTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLo. SampleTypeLocations (RndvStLo) and RequestTypeLocations (RndvRtLo) are
    ''' separate types with their own fields.
    ''' </summary>
    Public ReadOnly Property LocationRepository() As IRepository(Of RndvLo) Implements IUnitOfWork.LocationRepository
      Get
        If (mLocationRepository Is Nothing) Then
          mLocationRepository = New Repositories.GenericRepository(Of RndvLo)(mContext)
        End If
        Return mLocationRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLoHs and shares mContext with LocationRepository.
    ''' </summary>
    Public ReadOnly Property LocationHistoryRepository() As IRepository(Of RndvLoHs) Implements IUnitOfWork.LocationHistoryRepository
      Get
        If (mLocationHistoryRepository Is Nothing) Then
          mLocationHistoryRepository = New Repositories.GenericRepository(Of RndvLoHs)(mContext)
        End If
        Return mLocationHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvLoAl. AllergenRepository (RndvAl) and SpecificationComponentAllergensRepository
    ''' (RndvCompAl) are separate types and objects.
    ''' </summary>
    Public ReadOnly Property LocationAllergensRepository() As IRepository(Of RndvLoAl) Implements IUnitOfWork.LocationAllergensRepository
      Get
        If (mLocationAllergensRepository Is Nothing) Then
          mLocationAllergensRepository = New Repositories.GenericRepository(Of RndvLoAl)(mContext)
        End If
        Return mLocationAllergensRepository
      End Get
    End Property

#End Region

#Region "Competence"
    ''' <summary>
    ''' Backing fields for every subregion below: status, allergen, function, group, regulation,
    ''' synonym, specification type, competence and specification component. They are declared
    ''' together here, and their properties follow in the nested regions.
    ''' </summary>
    Private mStatusRepository As IRepository(Of RndvSs)
    ''' <summary>
    ''' Backs StatusHistoryRepository, type RndvSsHs.
    ''' </summary>
    Private mStatusHistoryRepository As IRepository(Of RndvSsHs)

    Private mAllergenRepository As IRepository(Of RndvAl)
    ''' <summary>
    ''' Backs AllergenHistoryRepository.
    ''' </summary>
    Private mAllergenHistoryRepository As IRepository(Of RndvAlHs)

    Private mComponentFunctionRepository As IRepository(Of RndvFn)
    ''' <summary>
    ''' Backs ComponentFunctionHistoryRepository.
    ''' </summary>
    Private mComponentFunctionHistoryRepository As IRepository(Of RndvFnHs)

    Private mComponentGroupRepository As IRepository(Of RndvGr)
    ''' <summary>
    ''' Backs ComponentGroupHistoryRepository.
    ''' </summary>
    Private mComponentGroupHistoryRepository As IRepository(Of RndvGrHs)

    Private mRegulationRepository As IRepository(Of RndvReg)
    ''' <summary>
    ''' Backs RegulationHistoryRepository.
    ''' </summary>
    Private mRegulationHistoryRepository As IRepository(Of RndvRegHs)

    Private mSynonymRepository As IRepository(Of RndvSyn)
    ''' <summary>
    ''' Backs SynonymHistoryRepository.
    ''' </summary>
    Private mSynonymHistoryRepository As IRepository(Of RndvSynHs)

    Private mSpecificationTypeRepository As IRepository(Of RndvStype)
    Private mSpecificationTypeHistoryRepository As IRepository(Of RndvStypeHs)
    ''' <summary>
    ''' Backs SpecificationTypeApprovalsRepository, type RndvStypeApproval.
    ''' </summary>
    Private mSpecificationTypeApprovalsRepository As IRepository(Of RndvStypeApproval)

    Private mCompetenceRepository As IRepository(Of RndvCm)
    Private mCompetenceHistoryRepository As IRepository(Of RndvCmHs)
    ''' <summary>
    ''' Backs CompetenceDocumentRepository, type RndvCmDc.
    ''' </summary>
    Private mCompetenceDocumentRepository As IRepository(Of RndvCmDc)
    ''' <summary>
    ''' Backs CompetenceTrainingsRepository, type RndvCmRt. RndvRt in RequestTypeRepository is a
    ''' different type.
    ''' </summary>
    Private mCompetenceTrainingsRepository As IRepository(Of RndvCmRt)
    ''' <summary>
    ''' Backs DocumentsRepository, type RndvDc.
    ''' </summary>
    Private mDocumentsRepository As IRepository(Of RndvDc)

    ''' <summary>
    ''' Backs SpecificationComponentRepository, type RndvComp. ComponentRepository uses mComponents
    ''' and RndvCp instead.
    ''' </summary>
    Private mSpecificationComponentRepository As IRepository(Of RndvComp)
    Private mSpecificationComponentHistoryRepository As IRepository(Of RndvCompHs)
    Private mSpecificationComponentAttributesRepository As IRepository(Of RndvCompAu)
    ''' <summary>
    ''' Backs SpecificationComponentAllergensRepository, type RndvCompAl.
    ''' </summary>
    Private mSpecificationComponentAllergensRepository As IRepository(Of RndvCompAl)
    Private mSpecificationComponentSynonymsRepository As IRepository(Of RndvCompSyn)
    Private mSpecificationComponentGroupsRepository As IRepository(Of RndvCompGr)
    ''' <summary>
    ''' Backs SpecificationComponentFunctionsRepository, type RndvCompFn.
    ''' ComponentFunctionRepository wraps RndvFn.
    ''' </summary>
    Private mSpecificationComponentFunctionsRepository As IRepository(Of RndvCompFn)
    ''' <summary>
    ''' Backs SynonymRegulations, which is declared in the SpecificationComponent subregion.
    ''' </summary>
    Private mSynonymRegulations As IRepository(Of RndvRegSyn)


#Region "Status"

    ''' <summary>
    ''' Returns a different object from StatusesRepository, although both wrap RndvSs on the same
    ''' context.
    ''' </summary>
    Public ReadOnly Property StatusRepository() As IRepository(Of RndvSs) Implements IUnitOfWork.StatusRepository
      Get
        ' The test is on mStatusRepository, which is declared in the Competence field list, not in
        ' the Statuses region.
        If mStatusRepository Is Nothing Then
          mStatusRepository = New Repositories.GenericRepository(Of RndvSs)(mContext)
        End If
        Return mStatusRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSsHs. Neither StatusRepository nor StatusesRepository creates it.
    ''' </summary>
    Public ReadOnly Property StatusHistoryRepository() As IRepository(Of RndvSsHs) Implements IUnitOfWork.StatusHistoryRepository
      Get
        If mStatusHistoryRepository Is Nothing Then
          mStatusHistoryRepository = New Repositories.GenericRepository(Of RndvSsHs)(mContext)
        End If
        Return mStatusHistoryRepository
      End Get
    End Property

#End Region

#Region "Allergen"

    ''' <summary>
    ''' Wraps RndvAl. LocationAllergensRepository (RndvLoAl) and
    ''' SpecificationComponentAllergensRepository (RndvCompAl) are different types.
    ''' </summary>
    Public ReadOnly Property AllergenRepository() As IRepository(Of RndvAl) Implements IUnitOfWork.AllergenRepository
      Get
        If mAllergenRepository Is Nothing Then
          mAllergenRepository = New Repositories.GenericRepository(Of RndvAl)(mContext)
        End If
        Return mAllergenRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvAlHs and shares mContext with AllergenRepository.
    ''' </summary>
    Public ReadOnly Property AllergenHistoryRepository() As IRepository(Of RndvAlHs) Implements IUnitOfWork.AllergenHistoryRepository
      Get
        If mAllergenHistoryRepository Is Nothing Then
          mAllergenHistoryRepository = New Repositories.GenericRepository(Of RndvAlHs)(mContext)
        End If
        Return mAllergenHistoryRepository
      End Get
    End Property

#End Region

#Region "Function"

    ''' <summary>
    ''' Wraps RndvFn. SpecificationComponentFunctionsRepository wraps RndvCompFn and keeps its own
    ''' field.
    ''' </summary>
    Public ReadOnly Property ComponentFunctionRepository() As IRepository(Of RndvFn) Implements IUnitOfWork.ComponentFunctionRepository
      Get
        If mComponentFunctionRepository Is Nothing Then
          mComponentFunctionRepository = New Repositories.GenericRepository(Of RndvFn)(mContext)
        End If
        Return mComponentFunctionRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvFnHs and is built on its own first read.
    ''' </summary>
    Public ReadOnly Property ComponentFunctionHistoryRepository() As IRepository(Of RndvFnHs) Implements IUnitOfWork.ComponentFunctionHistoryRepository
      Get
        If mComponentFunctionHistoryRepository Is Nothing Then
          mComponentFunctionHistoryRepository = New Repositories.GenericRepository(Of RndvFnHs)(mContext)
        End If
        Return mComponentFunctionHistoryRepository
      End Get
    End Property

#End Region

#Region "Group"

    ''' <summary>
    ''' Wraps RndvGr. SpecificationComponentGroupsRepository wraps RndvCompGr, which is a separate
    ''' type.
    ''' </summary>
    Public ReadOnly Property ComponentGroupRepository() As IRepository(Of RndvGr) Implements IUnitOfWork.ComponentGroupRepository
      Get
        If mComponentGroupRepository Is Nothing Then
          mComponentGroupRepository = New Repositories.GenericRepository(Of RndvGr)(mContext)
        End If
        Return mComponentGroupRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvGrHs and shares mContext with ComponentGroupRepository.
    ''' </summary>
    Public ReadOnly Property ComponentGroupHistoryRepository() As IRepository(Of RndvGrHs) Implements IUnitOfWork.ComponentGroupHistoryRepository
      Get
        If mComponentGroupHistoryRepository Is Nothing Then
          mComponentGroupHistoryRepository = New Repositories.GenericRepository(Of RndvGrHs)(mContext)
        End If
        Return mComponentGroupHistoryRepository
      End Get
    End Property

#End Region

#Region "Regulation"

    ''' <summary>
    ''' Wraps RndvReg. SynonymRegulations wraps RndvRegSyn and is not returned here.
    ''' </summary>
    Public ReadOnly Property RegulationRepository() As IRepository(Of RndvReg) Implements IUnitOfWork.RegulationRepository
      Get
        If mRegulationRepository Is Nothing Then
          mRegulationRepository = New Repositories.GenericRepository(Of RndvReg)(mContext)
        End If
        Return mRegulationRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRegHs, cached in mRegulationHistoryRepository.
    ''' </summary>
    Public ReadOnly Property RegulationHistoryRepository() As IRepository(Of RndvRegHs) Implements IUnitOfWork.RegulationHistoryRepository
      Get
        If mRegulationHistoryRepository Is Nothing Then
          mRegulationHistoryRepository = New Repositories.GenericRepository(Of RndvRegHs)(mContext)
        End If
        Return mRegulationHistoryRepository
      End Get
    End Property

#End Region
#Region "Synonym"

    ''' <summary>
    ''' Wraps RndvSyn. SpecificationComponentSynonymsRepository (RndvCompSyn) and SynonymRegulations
    ''' (RndvRegSyn) are separate types.
    ''' </summary>
    Public ReadOnly Property SynonymRepository() As IRepository(Of RndvSyn) Implements IUnitOfWork.SynonymRepository
      Get
        If mSynonymRepository Is Nothing Then
          mSynonymRepository = New Repositories.GenericRepository(Of RndvSyn)(mContext)
        End If
        Return mSynonymRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvSynHs and is built on its own first read.
    ''' </summary>
    Public ReadOnly Property SynonymHistoryRepository() As IRepository(Of RndvSynHs) Implements IUnitOfWork.SynonymHistoryRepository
      Get
        If mSynonymHistoryRepository Is Nothing Then
          mSynonymHistoryRepository = New Repositories.GenericRepository(Of RndvSynHs)(mContext)
        End If
        Return mSynonymHistoryRepository
      End Get
    End Property

#End Region

#Region "SpecificationType"

    ''' <summary>
    ''' Wraps RndvStype. SampleTypeRepository wraps RndvSt; the names are close, but the types and
    ''' fields differ.
    ''' </summary>
    Public ReadOnly Property SpecificationTypeRepository() As IRepository(Of RndvStype) Implements IUnitOfWork.SpecificationTypeRepository
      Get
        If mSpecificationTypeRepository Is Nothing Then
          mSpecificationTypeRepository = New Repositories.GenericRepository(Of RndvStype)(mContext)
        End If
        Return mSpecificationTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStypeHs and shares mContext with SpecificationTypeRepository.
    ''' </summary>
    Public ReadOnly Property SpecificationTypeHistoryRepository() As IRepository(Of RndvStypeHs) Implements IUnitOfWork.SpecificationTypeHistoryRepository
      Get
        If mSpecificationTypeHistoryRepository Is Nothing Then
          mSpecificationTypeHistoryRepository = New Repositories.GenericRepository(Of RndvStypeHs)(mContext)
        End If
        Return mSpecificationTypeHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvStypeApproval, cached in mSpecificationTypeApprovalsRepository.
    ''' </summary>
    Public ReadOnly Property SpecificationTypeApprovalsRepository() As IRepository(Of RndvStypeApproval) Implements IUnitOfWork.SpecificationTypeApprovalsRepository
      Get
        If mSpecificationTypeApprovalsRepository Is Nothing Then
          mSpecificationTypeApprovalsRepository = New Repositories.GenericRepository(Of RndvStypeApproval)(mContext)
        End If
        Return mSpecificationTypeApprovalsRepository
      End Get
    End Property

#End Region

#Region "Competence"

    ''' <summary>
    ''' Wraps RndvCm. The document and training link properties below each hold their own
    ''' repository.
    ''' </summary>
    Public ReadOnly Property CompetenceRepository() As IRepository(Of RndvCm) Implements IUnitOfWork.CompetenceRepository
      Get
        If mCompetenceRepository Is Nothing Then
          mCompetenceRepository = New Repositories.GenericRepository(Of RndvCm)(mContext)
        End If
        Return mCompetenceRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCmHs and shares mContext with CompetenceRepository.
    ''' </summary>
    Public ReadOnly Property CompetenceHistoryRepository() As IRepository(Of RndvCmHs) Implements IUnitOfWork.CompetenceHistoryRepository
      Get
        If mCompetenceHistoryRepository Is Nothing Then
          mCompetenceHistoryRepository = New Repositories.GenericRepository(Of RndvCmHs)(mContext)
        End If
        Return mCompetenceHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCmDc. It is built independently of DocumentsRepository.
    ''' </summary>
    Public ReadOnly Property CompetenceDocumentRepository() As IRepository(Of RndvCmDc) Implements IUnitOfWork.CompetenceDocumentRepository
      Get
        If mCompetenceDocumentRepository Is Nothing Then
          mCompetenceDocumentRepository = New Repositories.GenericRepository(Of RndvCmDc)(mContext)
        End If
        Return mCompetenceDocumentRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCmRt. It is separate from RequestTypeRepository, whose type is RndvRt.
    ''' </summary>
    Public ReadOnly Property CompetenceTrainingsRepository() As IRepository(Of RndvCmRt) Implements IUnitOfWork.CompetenceTrainingsRepository
      Get
        If mCompetenceTrainingsRepository Is Nothing Then
          mCompetenceTrainingsRepository = New Repositories.GenericRepository(Of RndvCmRt)(mContext)
        End If
        Return mCompetenceTrainingsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvDc. It is separate from CompetenceDocumentRepository, which wraps the RndvCmDc
    ''' link rows.
    ''' </summary>
    Public ReadOnly Property DocumentsRepository() As IRepository(Of RndvDc) Implements IUnitOfWork.DocumentsRepository
      Get
        If mDocumentsRepository Is Nothing Then
          mDocumentsRepository = New Repositories.GenericRepository(Of RndvDc)(mContext)
        End If
        Return mDocumentsRepository
      End Get
    End Property

#End Region

#Region "SpecificationComponent"

    ''' <summary>
    ''' Wraps RndvComp. The history, attributes, allergens, synonyms, groups and functions
    ''' properties below each keep their own RndvComp-prefixed type and field.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentRepository() As IRepository(Of RndvComp) Implements IUnitOfWork.SpecificationComponentRepository
      Get
        If mSpecificationComponentRepository Is Nothing Then
          mSpecificationComponentRepository = New Repositories.GenericRepository(Of RndvComp)(mContext)
        End If
        Return mSpecificationComponentRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompHs and shares mContext with SpecificationComponentRepository.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentHistoryRepository() As IRepository(Of RndvCompHs) Implements IUnitOfWork.SpecificationComponentHistoryRepository
      Get
        If mSpecificationComponentHistoryRepository Is Nothing Then
          mSpecificationComponentHistoryRepository = New Repositories.GenericRepository(Of RndvCompHs)(mContext)
        End If
        Return mSpecificationComponentHistoryRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompAu and is built on first read.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentAttributesRepository() As IRepository(Of RndvCompAu) Implements IUnitOfWork.SpecificationComponentAttributesRepository
      Get
        If mSpecificationComponentAttributesRepository Is Nothing Then
          mSpecificationComponentAttributesRepository = New Repositories.GenericRepository(Of RndvCompAu)(mContext)
        End If
        Return mSpecificationComponentAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompAl. It is separate from AllergenRepository, which wraps RndvAl.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentAllergensRepository() As IRepository(Of RndvCompAl) Implements IUnitOfWork.SpecificationComponentAllergensRepository
      Get
        If mSpecificationComponentAllergensRepository Is Nothing Then
          mSpecificationComponentAllergensRepository = New Repositories.GenericRepository(Of RndvCompAl)(mContext)
        End If
        Return mSpecificationComponentAllergensRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompSyn. It is separate from SynonymRepository, which wraps RndvSyn.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentSynonymsRepository() As IRepository(Of RndvCompSyn) Implements IUnitOfWork.SpecificationComponentSynonymsRepository
      Get
        If mSpecificationComponentSynonymsRepository Is Nothing Then
          mSpecificationComponentSynonymsRepository = New Repositories.GenericRepository(Of RndvCompSyn)(mContext)
        End If
        Return mSpecificationComponentSynonymsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompGr. It is separate from ComponentGroupRepository, which wraps RndvGr.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentGroupsRepository() As IRepository(Of RndvCompGr) Implements IUnitOfWork.SpecificationComponentGroupsRepository
      Get
        If mSpecificationComponentGroupsRepository Is Nothing Then
          mSpecificationComponentGroupsRepository = New Repositories.GenericRepository(Of RndvCompGr)(mContext)
        End If
        Return mSpecificationComponentGroupsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvCompFn. It is separate from ComponentFunctionRepository, which wraps RndvFn.
    ''' </summary>
    Public ReadOnly Property SpecificationComponentFunctionsRepository() As IRepository(Of RndvCompFn) Implements IUnitOfWork.SpecificationComponentFunctionsRepository
      Get
        If mSpecificationComponentFunctionsRepository Is Nothing Then
          mSpecificationComponentFunctionsRepository = New Repositories.GenericRepository(Of RndvCompFn)(mContext)
        End If
        Return mSpecificationComponentFunctionsRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvRegSyn and follows the same lazy pattern as the other properties in this region.
    ''' </summary>
    Public ReadOnly Property SynonymRegulations As IRepository(Of RndvRegSyn) Implements IUnitOfWork.SynonymRegulations
      Get
        ' The test is on mSynonymRegulations, which is declared at the end of the Competence field
        ' list.
        If mSynonymRegulations Is Nothing Then
          mSynonymRegulations = New Repositories.GenericRepository(Of RndvRegSyn)(mContext)
        End If
        Return mSynonymRegulations
      End Get
    End Property

#End Region

#End Region

#Region "SpreadSheetCo"

    ''' <summary>
    ''' Repositories for the RndvSpreadSheetCo entities and their cell validations, columns, names,
    ''' rows and worksheets.
    ''' </summary>
    Private mSpreadSheetCoRepository As IRepository(Of RndvSpreadSheetCo)
    ''' <summary>
    ''' Backs SpreadSheetCoCellValidationRepository.
    ''' </summary>
    Private mSpreadSheetCoCellValidationRepository As IRepository(Of RndvSpreadSheetCoCellValidation)
    Private mSpreadSheetCoColumnRepository As IRepository(Of RndvSpreadSheetCoColumn)
    Private mSpreadSheetCoNameRepository As IRepository(Of RndvSpreadSheetCoName)
    Private mSpreadSheetCoRowRepository As IRepository(Of RndvSpreadSheetCoRow)
    ''' <summary>
    ''' Backs SpreadSheetCoWsRepository, type RndvSpreadSheetCoWs.
    ''' </summary>
    Private mSpreadSheetCoWsRepository As IRepository(Of RndvSpreadSheetCoWs)

    ''' <summary>
    ''' Wraps RndvSpreadSheetCo. It is unrelated by type to the InfoProfile and MethodDefinition
    ''' spreadsheet properties, which wrap RndvIpIeSpreadSheet and RndvMtCellSpreadSheet.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoRepository() As IRepository(Of RndvSpreadSheetCo) Implements IUnitOfWork.SpreadSheetCoRepository
      Get
        If mSpreadSheetCoRepository Is Nothing Then
          mSpreadSheetCoRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCo)(mContext)
        End If
        Return mSpreadSheetCoRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSpreadSheetCoCellValidation and is built on first read.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoCellValidationRepository() As IRepository(Of RndvSpreadSheetCoCellValidation) Implements IUnitOfWork.SpreadSheetCoCellValidationRepository
      Get
        If mSpreadSheetCoCellValidationRepository Is Nothing Then
          mSpreadSheetCoCellValidationRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCoCellValidation)(mContext)
        End If
        Return mSpreadSheetCoCellValidationRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSpreadSheetCoColumn, cached in mSpreadSheetCoColumnRepository.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoColumnRepository() As IRepository(Of RndvSpreadSheetCoColumn) Implements IUnitOfWork.SpreadSheetCoColumnRepository
      Get
        If mSpreadSheetCoColumnRepository Is Nothing Then
          mSpreadSheetCoColumnRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCoColumn)(mContext)
        End If
        Return mSpreadSheetCoColumnRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSpreadSheetCoName. It is not created when another SpreadSheetCo property is read.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoNameRepository() As IRepository(Of RndvSpreadSheetCoName) Implements IUnitOfWork.SpreadSheetCoNameRepository
      Get
        If mSpreadSheetCoNameRepository Is Nothing Then
          mSpreadSheetCoNameRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCoName)(mContext)
        End If
        Return mSpreadSheetCoNameRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSpreadSheetCoRow. WorksheetTypeRows wraps RndvWtRows, which is a different type.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoRowRepository() As IRepository(Of RndvSpreadSheetCoRow) Implements IUnitOfWork.SpreadSheetCoRowRepository
      Get
        If mSpreadSheetCoRowRepository Is Nothing Then
          mSpreadSheetCoRowRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCoRow)(mContext)
        End If
        Return mSpreadSheetCoRowRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvSpreadSheetCoWs and shares mContext with the other SpreadSheetCo repositories.
    ''' </summary>
    Public ReadOnly Property SpreadSheetCoWsRepository() As IRepository(Of RndvSpreadSheetCoWs) Implements IUnitOfWork.SpreadSheetCoWsRepository
      Get
        If mSpreadSheetCoWsRepository Is Nothing Then
          mSpreadSheetCoWsRepository = New Repositories.GenericRepository(Of RndvSpreadSheetCoWs)(mContext)
        End If
        Return mSpreadSheetCoWsRepository
      End Get
    End Property

#End Region

#Region "System"
    ''' <summary>
    ''' Backs SystemRepository.
    ''' </summary>
    Private mSystemRepository As IRepository(Of RndvSystem)
    ''' <summary>
    ''' Wraps RndvSystem. Like every getter here, it hands back the object created on its first
    ''' read.
    ''' </summary>
    Public ReadOnly Property SystemRepository() As IRepository(Of RndvSystem) Implements IUnitOfWork.SystemRepository
      Get
        If (mSystemRepository Is Nothing) Then
          mSystemRepository = New Repositories.GenericRepository(Of RndvSystem)(mContext)
        End If
        Return mSystemRepository
      End Get
    End Property
#End Region

#Region "Equipment"
    ''' <summary>
    ''' Equipment repositories. Types, equipment, history, access rights, attributes, measurement
    ''' ranges, constants, categories, nested equipment, equipment-type links and interventions each
    ''' have their own field.
    ''' </summary>
    Private mEquipmentTypeRepository As IRepository(Of RndvEqTp)
    ''' <summary>
    ''' Backs EquipmentRepository, type RndvEq.
    ''' </summary>
    Private mEquipmentRepository As IRepository(Of RndvEq)
    Private mEquipmentHistoryRepository As IRepository(Of RndvEqHs)
    ''' <summary>
    ''' Backs EquipmentAccessRights, type RndvEqAc.
    ''' </summary>
    Private mEquipmentAccessRights As IRepository(Of RndvEqAc)
    Private mEquipmentAttributesRepository As IRepository(Of RndvEqAu)
    ''' <summary>
    ''' Backs EquipmentMeasurementRanges, type RndvEqMr.
    ''' </summary>
    Private mEquipmentMeasurementRanges As IRepository(Of RndvEqMr)
    Private mEquipmentConstants As IRepository(Of RndvEqCt)
    Private mEquipmentCategories As IRepository(Of RndvEqCat)
    ''' <summary>
    ''' Backs EquipmentEquipmentsRepository, type RndvEqEq.
    ''' </summary>
    Private mEquipmentEquipmentsRepository As IRepository(Of RndvEqEq)
    Private mEquipmentEquipmentTypes As IRepository(Of RndvEqEqTp)
    ''' <summary>
    ''' Backs EquipmentInterventions, type RndvEqInt.
    ''' </summary>
    Private mEquipmentInterventions As IRepository(Of RndvEqInt)
    ''' <summary>
    ''' Wraps RndvEqTp. MethodDefinitionEquipmentTypes (RndvMtEqTp) and EquipmentEquipmentTypes
    ''' (RndvEqEqTp) are separate types with their own fields.
    ''' </summary>
    Public ReadOnly Property EquipmentTypeRepository() As IRepository(Of RndvEqTp) Implements IUnitOfWork.EquipmentTypeRepository
      Get
        If (mEquipmentTypeRepository Is Nothing) Then
          mEquipmentTypeRepository = New Repositories.GenericRepository(Of RndvEqTp)(mContext)
        End If
        Return mEquipmentTypeRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEq. It is built without building EquipmentTypeRepository.
    ''' </summary>
    Public ReadOnly Property EquipmentRepository() As IRepository(Of RndvEq) Implements IUnitOfWork.EquipmentRepository
      Get
        If (mEquipmentRepository Is Nothing) Then
          mEquipmentRepository = New Repositories.GenericRepository(Of RndvEq)(mContext)
        End If
        Return mEquipmentRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvEqHs and shares mContext with EquipmentRepository.
    ''' </summary>
    Public ReadOnly Property EquipmentHistoryRepository() As IRepository(Of RndvEqHs) Implements IUnitOfWork.EquipmentHistoryRepository
      Get
        If (mEquipmentHistoryRepository Is Nothing) Then
          mEquipmentHistoryRepository = New Repositories.GenericRepository(Of RndvEqHs)(mContext)
        End If
        Return mEquipmentHistoryRepository
      End Get
    End Property


    ''' <summary>
    ''' Wraps RndvEqAc and is bound to IUnitOfWork.EquipmentAccessRights.
    ''' </summary>
    Public ReadOnly Property EquipmentAccessRights() As IRepository(Of RndvEqAc) Implements IUnitOfWork.EquipmentAccessRights
      Get
        If (mEquipmentAccessRights Is Nothing) Then
          mEquipmentAccessRights = New Repositories.GenericRepository(Of RndvEqAc)(mContext)
        End If
        Return mEquipmentAccessRights
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEqAu, cached in mEquipmentAttributesRepository.
    ''' </summary>
    Public ReadOnly Property EquipmentAttributesRepository() As IRepository(Of RndvEqAu) Implements IUnitOfWork.EquipmentAttributesRepository
      Get
        If (mEquipmentAttributesRepository Is Nothing) Then
          mEquipmentAttributesRepository = New Repositories.GenericRepository(Of RndvEqAu)(mContext)
        End If
        Return mEquipmentAttributesRepository
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEqMr. MethodDefinitionMeasurementRangesRepository wraps RndvMtMr and is not
    ''' returned here.
    ''' </summary>
    Public ReadOnly Property EquipmentMeasurementRanges() As IRepository(Of RndvEqMr) Implements IUnitOfWork.EquipmentMeasurementRanges
      Get
        If (mEquipmentMeasurementRanges Is Nothing) Then
          mEquipmentMeasurementRanges = New Repositories.GenericRepository(Of RndvEqMr)(mContext)
        End If
        Return mEquipmentMeasurementRanges
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEqCt and is built only on its first read.
    ''' </summary>
    Public ReadOnly Property EquipmentConstants() As IRepository(Of RndvEqCt) Implements IUnitOfWork.EquipmentConstants
      Get
        If (mEquipmentConstants Is Nothing) Then
          mEquipmentConstants = New Repositories.GenericRepository(Of RndvEqCt)(mContext)
        End If
        Return mEquipmentConstants
      End Get
    End Property

    ''' <summary>
    ''' Wraps RndvEqCat, cached in mEquipmentCategories.
    ''' </summary>
    Public ReadOnly Property EquipmentCategories() As IRepository(Of RndvEqCat) Implements IUnitOfWork.EquipmentCategories
      Get
        If (mEquipmentCategories Is Nothing) Then
          mEquipmentCategories = New Repositories.GenericRepository(Of RndvEqCat)(mContext)
        End If
        Return mEquipmentCategories
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvEqEq. It is separate from EquipmentRepository, which wraps RndvEq.
    ''' </summary>
    Public ReadOnly Property EquipmentEquipmentsRepository() As IRepository(Of RndvEqEq) Implements IUnitOfWork.EquipmentEquipmentsRepository
      Get
        If (mEquipmentEquipmentsRepository Is Nothing) Then
          mEquipmentEquipmentsRepository = New Repositories.GenericRepository(Of RndvEqEq)(mContext)
        End If
        Return mEquipmentEquipmentsRepository
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvEqEqTp. It is separate from EquipmentTypeRepository, which wraps RndvEqTp.
    ''' </summary>
    Public ReadOnly Property EquipmentEquipmentTypes() As IRepository(Of RndvEqEqTp) Implements IUnitOfWork.EquipmentEquipmentTypes
      Get
        If (mEquipmentEquipmentTypes Is Nothing) Then
          mEquipmentEquipmentTypes = New Repositories.GenericRepository(Of RndvEqEqTp)(mContext)
        End If
        Return mEquipmentEquipmentTypes
      End Get
    End Property
    ''' <summary>
    ''' Wraps RndvEqInt, cached in mEquipmentInterventions.
    ''' </summary>
    Public ReadOnly Property EquipmentInterventions() As IRepository(Of RndvEqInt) Implements IUnitOfWork.EquipmentInterventions
      Get
        If (mEquipmentInterventions Is Nothing) Then
          mEquipmentInterventions = New Repositories.GenericRepository(Of RndvEqInt)(mContext)
        End If
        Return mEquipmentInterventions
      End Get
    End Property

#End Region

#End Region

#Region "UTILITIES"

#Region "VARIABLES"
    ''' <summary>
    ''' The session's transaction id.
    ''' </summary>
    Public ReadOnly Property TransactionId As Long Implements IUnitOfWork.TransactionId
      Get
        ' Read from the session on every access and never cached here, so the value matches
        ' mSession at the time of the call. It is a Long, unlike the Decimal that GetSequence
        ' returns.
        Return mSession.TransactionId
      End Get
    End Property

    ''' <summary>
    ''' Exposes the session itself. Work done directly on its context is tracked alongside the
    ''' repositories and written by the same SaveChanges.
    ''' </summary>
    Public ReadOnly Property Session As ISession(Of RnDConnection) Implements IUnitOfWork.Session
      Get
        ' Returns the object the constructor created. EventFactory, InsertEvent and
        ' InsertEventInNewTransaction all pass this same reference on, so they all work with one
        ' session.
        Return mSession
      End Get
    End Property
#End Region

#Region "METHODS"

    ''' <summary>
    ''' Builds a new repository on every call and stores none of them, so two calls with the same T
    ''' return two different objects. The constraint requires T to be a class implementing IEntity,
    ''' which the compiler checks.
    ''' </summary>
    Public Function GetRepository(Of T As {Class, IEntity})() As IRepository(Of T) Implements IUnitOfWork.GetRepository
      ' Unlike the named properties, this path consults no backing field. GetRepository(Of RndvAu)
      ' and AttributeDefinitionRepository therefore return different objects, though both wrap
      ' mContext.
      Return New Repositories.GenericRepository(Of T)(mContext)
    End Function

    ''' <summary>
    ''' Returns the next value of the sequence keyed by the entity type T. The database call is made
    ''' at once, not deferred to SaveChanges.
    ''' </summary>
    Public Function GetSequence(Of T As IHasSequence)() As Decimal Implements IUnitOfWork.GetSequence

      ' Declared as Decimal so the function import can fill it as an output parameter. Its name
      ' comes from ANSEQ_PARAMNAME.
      Dim lSequence As New System.Data.Entity.Core.Objects.ObjectParameter(ANSEQ_PARAMNAME, GetType(Decimal))
      ' The sequence key is GetType(T).Name, the simple class name without namespace. Renaming the
      ' entity class changes which sequence is read. Two IHasSequence types with the same simple
      ' name in different namespaces draw from one sequence.
      mContext.RndprGetSeqNextValue(GetType(T).Name, lSequence)

      ' Value comes back as Object. ToString and Decimal.Parse both use the current culture, so
      ' the decimal separator round-trips; for example, an output of 42 gives 42D. If Value is
      ' Nothing, ToString throws NullReferenceException. If Value is DBNull, ToString gives an
      ' empty string and Decimal.Parse throws FormatException.
      Return Decimal.Parse(lSequence.Value.ToString)
    End Function
    ''' <summary>
    ''' Hands aReason to the session together with the save. Everything tracked by the shared
    ''' context is written in this one call, whether it came through a repository, AddToDbSet,
    ''' RemoveFromDbSet or Session.Context directly.
    ''' </summary>
    Public Sub SaveChanges(aReason As String) Implements IUnitOfWork.SaveChanges
      ' The call passes straight to the session. This class does no work before or after it, so
      ' aReason is forwarded as given, and any exception from the session reaches the caller.
      ' Cached repositories and EventFactory stay in place afterwards, so the same unit of work
      ' can record more changes and save again.
      mSession.SaveChanges(aReason)
    End Sub

    ''' <summary>
    ''' The event is built by
    ''' EventFactory with an empty string as the third argument. With no details passed, the
    ''' ParamArray gives an empty array.
    ''' </summary>
    Public Sub InsertEvent(aEntityWithLifecycle As IEntityWithLifecycle, aEventType As EventType, ParamArray aEventDetails As CustomKeyValuePair(Of String, Object)()) Implements IUnitOfWork.InsertEvent
      ' Session and mSession refer to the same object here. Reading EventFactory creates the
      ' factory if this is its first use.
      mSession.EventTree.Insert(Session, EventFactory.Create(aEntityWithLifecycle, aEventType, String.Empty, aEventDetails))
    End Sub
    ''' <summary>
    ''' It builds the same event as InsertEvent; only the EventTree method
    ''' that receives it differs.
    ''' </summary>
    Public Sub InsertEventInNewTransaction(aEntityWithLifecycle As IEntityWithLifecycle, aEventType As EventType, ParamArray aEventDetails As CustomKeyValuePair(Of String, Object)()) Implements IUnitOfWork.InsertEventInNewTransaction
      ' EventFactory is read here too, so whichever of the two insert methods runs first creates
      ' the factory and the other reuses it. The event goes to
      ' EventTree.InsertEventInNewTransaction rather than EventTree.Insert; how the transaction is
      ' handled is decided there, not in this class.
      mSession.EventTree.InsertEventInNewTransaction(Session, EventFactory.Create(aEntityWithLifecycle, aEventType, String.Empty, aEventDetails))
    End Sub

    ''' <summary>
    ''' Adds by runtime type, for callers that do not know the entity type at compile time.
    ''' aEntityType must be an entity type of the RnDConnection model, and aEntityToAdd must be an
    ''' instance of it. Nothing is written until SaveChanges.
    ''' </summary>
    Public Sub AddToDbSet(aEntityType As Type, aEntityToAdd As IEntity) Implements IUnitOfWork.AddToDbSet
      ' Set(Type) is Entity Framework's non-generic set lookup. It lets the caller choose the set
      ' at run time, with aEntityToAdd typed only as IEntity. The context is read through
      ' Session.Context here, not through mContext.
      Dim lSet = Session.Context.Set(aEntityType)
      ' In Entity Framework, Add puts the entity in the Added state. The insert happens only when
      ' the context is saved.
      lSet.Add(aEntityToAdd)
    End Sub

    ''' <summary>
    ''' Marks the entity for deletion in the context. It takes effect only on SaveChanges. In Entity
    ''' Framework the entity must be tracked by this context, or Remove throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub RemoveFromDbSet(aEntityType As Type, aEntityToAdd As IEntity) Implements IUnitOfWork.RemoveFromDbSet
      ' The set is resolved the same way as in AddToDbSet, from aEntityType at run time.
      Dim lSet = Session.Context.Set(aEntityType)
      ' aEntityToAdd is the entity being removed here. In Entity Framework, Remove on an entity
      ' that is still in the Added state detaches it, so it is simply never inserted; a tracked,
      ' unchanged entity is marked Deleted instead.
      lSet.Remove(aEntityToAdd)
    End Sub


    ''' <summary>
    ''' The name comes from the session, not from the constructor arguments.
    ''' </summary>
    Public Function GetDatabaseConnectionName() As String Implements IUnitOfWork.GetDatabaseConnectionName
      ' Read from the session on each call and never cached in this class.
      Return mSession.ConnectionName
    End Function

#End Region

#End Region

    ' IDisposable
    Private mDisposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' The flag makes repeated Dispose calls harmless, so the context is disposed at most once.
      If Not Me.mDisposedValue Then
        ' Only the managed context is released. Called with False, nothing is freed, but the flag
        ' is still set, so a later call with True releases nothing either.
        If disposing Then
          ' The session itself is not disposed here. Repositories already handed out still hold
          ' this context, and the lazy properties keep returning them, so none of them may be used
          ' after this call.
          mContext.Dispose()
        End If
      End If
      ' mDisposedValue is consulted only in this method. The repository properties, EventFactory,
      ' GetSequence and the other utility methods never check it, so this class does not stop
      ' calls to them after Dispose.
      Me.mDisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Releases the context through the shared Dispose(Boolean) path.
      Dispose(True)
      ' This class declares no finalizer. The call only matters if a subclass adds one, and it
      ' keeps that finalizer from running after an explicit Dispose.
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class

End Namespace
