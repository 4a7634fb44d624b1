' Builds per-language translation rows for a specification info item and detects edited
' spreadsheet cells, within a partial class whose helper objects are created lazily from the
' shared Session. The lazy properties each create their helper on first read and keep it for the
' life of the instance. DetermineInfoFieldTranslations walks every language in RndvLang. For each
' one it merges the RndvIe definition translation and the RndvIpIe profile translation into the
' item's RndvSpIiLang rows. It calls WasDisplayTitleTranslationModifiedOnOperationalSide so that
' titles which match neither source are kept. All lookups go through Session.Context, so results
' depend on that context's tracked and stored state.
Imports System.Data.Entity
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF

Namespace Specification

    Partial Public Class SpecificationInfoField
        Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
        Implements ISpecificationInfoField, IComparable

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SpecificationInfoField))

        Private _mBillOfMaterialAssembler As BillOfMaterialAssembler
        Private _mParameterSpecSetAssembler As ParameterSpecSetAssembler = Nothing

        Private _mSpecificationInfoFieldAssembler As SpecificationInfoFieldAssembler
        Private _mBillOfMaterial As BillOfMaterial
        Private _mSpecificationParameterSpecSet As SpecificationParameterSpecSet = Nothing

        Private _mSpecificationSpreadSheetInfoField As SpecificationSpreadSheetInfoField = Nothing

        Private _mInfoFieldComponentList As ComponentList.InfoFieldComponentList

        Private _mSpecificationInfoCards As SpecificationInfoCards = Nothing
        Private _mInfoFieldFormulas As SpecificationInfoFieldFormulas = Nothing
        Private _mLayout As Layout = Nothing
        Private _mSpecificationPPSG As SpecificationPPSG = Nothing
        Private _mDocument As Document = Nothing
        Private _mAssignedDocument As AssignedDocument(Of RndvSpIiDc, SpecificationInfoItemRecord) = Nothing
        Private Const INVALIDPLANT As Integer = -1

        ''' <summary>
        ''' Stores the session in the base class; every lazily created helper below is built from
        ''' this same Session, so they share one context.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "properties"
        ''' <summary>
        ''' Lazy accessor: created on the first read, then the cached instance is returned every
        ''' time after, so all callers in this instance share one component list and its state.
        ''' </summary>
        Private ReadOnly Property InfoFieldComponentList As ComponentList.InfoFieldComponentList
            Get
                If _mInfoFieldComponentList Is Nothing Then
                    _mInfoFieldComponentList = New ComponentList.InfoFieldComponentList(Session)
                End If
                Return _mInfoFieldComponentList
            End Get
        End Property

        Private ReadOnly Property SpecificationInfoCard As SpecificationInfoCards
            Get
                If _mSpecificationInfoCards Is Nothing Then
                    _mSpecificationInfoCards = New SpecificationInfoCards(Session)
                End If
                Return _mSpecificationInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Unlike most helpers here, the assembler is built without the session.
        ''' </summary>
        Private ReadOnly Property BomAssembler As BillOfMaterialAssembler
            Get
                If _mBillOfMaterialAssembler Is Nothing Then
                    _mBillOfMaterialAssembler = New BillOfMaterialAssembler
                End If

                Return _mBillOfMaterialAssembler
            End Get
        End Property

        Private ReadOnly Property SpecificationInfoFieldAssambler As SpecificationInfoFieldAssembler
            Get
                If _mSpecificationInfoFieldAssembler Is Nothing Then
                    _mSpecificationInfoFieldAssembler = New SpecificationInfoFieldAssembler
                End If

                Return _mSpecificationInfoFieldAssembler
            End Get
        End Property

        Public ReadOnly Property SpecificationParameterSpecSet As SpecificationParameterSpecSet
            Get
                If _mSpecificationParameterSpecSet Is Nothing Then
                    _mSpecificationParameterSpecSet = New SpecificationParameterSpecSet(Session)
                End If
                Return _mSpecificationParameterSpecSet
            End Get
        End Property

        Public ReadOnly Property InfoFieldFormulas As SpecificationInfoFieldFormulas
            Get
                If _mInfoFieldFormulas Is Nothing Then
                    _mInfoFieldFormulas = New SpecificationInfoFieldFormulas(Session)
                End If
                Return _mInfoFieldFormulas
            End Get
        End Property

        Public ReadOnly Property SpreadSheetInfoField As SpecificationSpreadSheetInfoField
            Get
                If _mSpecificationSpreadSheetInfoField Is Nothing Then
                    _mSpecificationSpreadSheetInfoField = New SpecificationSpreadSheetInfoField(Session)
                End If
                Return _mSpecificationSpreadSheetInfoField
            End Get
        End Property

        Private ReadOnly Property BoM As BillOfMaterial
            Get
                If _mBillOfMaterial Is Nothing Then
                    _mBillOfMaterial = New BillOfMaterial(Session)
                End If
                Return _mBillOfMaterial
            End Get
        End Property

        ''' <summary>
        ''' Created without a session, like the other assemblers.
        ''' </summary>
        Private ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
            Get
                If _mParameterSpecSetAssembler Is Nothing Then
                    _mParameterSpecSetAssembler = New ParameterSpecSetAssembler
                End If

                Return _mParameterSpecSetAssembler
            End Get
        End Property

        Private ReadOnly Property Layout As Layout
            Get
                If _mLayout Is Nothing Then
                    _mLayout = New Layout(Session)
                End If
                Return _mLayout
            End Get
        End Property

        Public ReadOnly Property SpecificationPPSG As SpecificationPPSG
            Get
                If _mSpecificationPPSG Is Nothing Then
                    _mSpecificationPPSG = New SpecificationPPSG(Session)
                End If
                Return _mSpecificationPPSG
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                If _mDocument Is Nothing Then
                    _mDocument = New Document(Session)
                End If

                Return _mDocument
            End Get
        End Property

        Public ReadOnly Property AssignedDocument As AssignedDocument(Of RndvSpIiDc, SpecificationInfoItemRecord)
            Get
                If _mAssignedDocument Is Nothing Then
                    _mAssignedDocument = New AssignedDocument(Of RndvSpIiDc, SpecificationInfoItemRecord)(Session)
                End If

                Return _mAssignedDocument
            End Get
        End Property
#End Region

#Region "InfoFieldChildEntity translations"

        ''' <summary>
        ''' Parses the spreadsheet cells with modification state. If the state is "Modified" the spreadsheet was updated.
        ''' </summary>
        ''' <param name="aParent">The object to check</param>
        Private Function CheckIfSpreadsheetWasUpdated(aParent As InfoFieldDTO) As Boolean

            ' Looks only at cells the context already tracks, with state Modified, whose SP equals
            ' the parent id. Cells that are Added, Deleted or Unchanged do not count, and neither
            ' do cells of other specifications. For example, one modified cell with SP 12 gives
            ' True for ParentId 12 and False for ParentId 13.
            Return Session.Context.ChangeTracker.Entries(Of RndvSpIiSpreadSheetCell).Where(
                Function(x) x.Entity IsNot Nothing AndAlso x.State = EntityState.Modified AndAlso
                                Not (x.Entity.SP <> aParent.ParentId)).Any
        End Function

        ''' <summary>
        ''' Runs once per language known to the context; a language with no source translation is
        ''' skipped and leaves any existing row of the item untouched.
        ''' </summary>
        Private Sub DetermineInfoFieldTranslations(aInfoField As SpecificationInfoItemRecord,
                                                   aInfoFieldDefinition As RndvIe,
                                                   aInfoPofileInfoField As RndvIpIe)

            For Each item In Session.Context.RndvLang.Select(Function(x) x.LANGUAGE)
                Dim lIEPlantTranslation = aInfoFieldDefinition.RndvIeLang.FirstOrDefault(Function(x) x.LANG_ID = item)
                Dim lIPPlantTranslation = aInfoPofileInfoField.RndvIpIeLang.FirstOrDefault(Function(x) x.LANG_ID = item)

                'create empty translation if either IE or IP information found.
                If lIEPlantTranslation IsNot Nothing OrElse lIPPlantTranslation IsNot Nothing Then
                    ' Reuses the item's existing row for this language so repeated runs update it
                    ' rather than add duplicates.
                    Dim lSPIITranslation = aInfoField.RndvSpIiLang.FirstOrDefault(Function(x) x.LANG_ID = item)
                    If (lSPIITranslation Is Nothing) Then
                        ' A new row copies the item's full key (SP, SP_VERSION, IC, ICNODE,
                        ' IINODE) plus the language, so it belongs to exactly this item node.
                        lSPIITranslation = New RndvSpIiLang With {.SP = aInfoField.SP, .SP_VERSION = aInfoField.SP_VERSION, .IC = aInfoField.IC,
                                                                  .ICNODE = aInfoField.ICNODE, .IINODE = aInfoField.IINODE, .LANG_ID = item}
                        aInfoField.RndvSpIiLang.Add(lSPIITranslation)
                    End If

                    ' The short description comes only from the definition translation; when that
                    ' is missing, the current value stays, whatever the profile holds.
                    If (lIEPlantTranslation IsNot Nothing) Then
                        lSPIITranslation.II_SHORT_DESC = lIEPlantTranslation.SHORT_DESC
                    End If

                    ' A title that matches no source text is treated as hand-edited and kept. A
                    ' fresh row has an empty title, so it always counts as not modified and gets
                    ' filled.
                    Dim lDisplayTitleModified = WasDisplayTitleTranslationModifiedOnOperationalSide(lSPIITranslation.DSP_TITLE, aInfoPofileInfoField.IP,
                                                                                                    aInfoFieldDefinition.IE, aInfoPofileInfoField.SEQ)

                    If Not lDisplayTitleModified Then
                        Dim lDefaultTranslation As String = lIEPlantTranslation?.DSP_TITLE

                        ' Profile title wins when non-empty, otherwise the definition title. With
                        ' profile "A" and definition "B" the result is "A". With an empty profile
                        ' title it is "B", and it becomes Nothing if the definition translation is
                        ' also missing.
                        lSPIITranslation.DSP_TITLE = If(lIPPlantTranslation Is Nothing OrElse
                                                        String.IsNullOrEmpty(lIPPlantTranslation.DSP_TITLE),
                                                        lDefaultTranslation,
                                                        lIPPlantTranslation.DSP_TITLE)
                    End If


                    'active language empty text := standard language 
                    If (String.IsNullOrEmpty(lSPIITranslation.IIVALUE)) Then
                        Dim possibleStdTxt As String = lIEPlantTranslation?.IEVALUE
                        lSPIITranslation.IIVALUE = If(lIPPlantTranslation Is Nothing OrElse
                                                        String.IsNullOrEmpty(lIPPlantTranslation.IEVALUE),
                                                        possibleStdTxt, lIPPlantTranslation.IEVALUE)
                    End If


                End If
            Next

        End Sub

        ''' <summary>
        ''' Answers False for an empty title, or when the title equals a stored profile title for
        ''' the same IP, IE and SEQ, or any stored definition title for the IE. Only a title found
        ''' in neither table gives True. Each FirstOrDefault on a context set is a query against the
        ''' store.
        ''' </summary>
        Private Function WasDisplayTitleModifiedOnOperationalSide(aDisplayTitle As String, aIP As Decimal, aIE As Decimal, aSeq As Decimal) As Boolean
            If (String.IsNullOrEmpty(aDisplayTitle)) Then
                Return False
            End If

            ' Matches on profile, element, sequence and the exact title text; a differing SEQ
            ' means the profile entry does not vouch for the title.
            Dim lIpIe As RndvIpIe = Session.Context.RndvIpIe.FirstOrDefault(Function(x) x.IP = aIP AndAlso x.IE = aIE AndAlso
                                                                   x.SEQ = aSeq AndAlso x.DSP_TITLE = aDisplayTitle)
            If (lIpIe IsNot Nothing) Then
                Return False
            End If

            ' The definition check ignores IP and SEQ, so a title equal to the element's own
            ' default always counts as unmodified.
            Dim lIe As RndvIe = Session.Context.RndvIe.FirstOrDefault(Function(x) x.IE = aIE AndAlso x.DSP_TITLE = aDisplayTitle)
            If (lIe IsNot Nothing) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Same three-step test as the non-translated version, run against the language tables.
        ''' Neither query filters on LANG_ID, so a title that equals the source text in any language
        ''' counts as unmodified. For example, a title equal to another language's definition title
        ''' returns False and is then replaced in DetermineInfoFieldTranslations.
        ''' </summary>
        Private Function WasDisplayTitleTranslationModifiedOnOperationalSide(aDisplayTitle As String, aIP As Decimal, aIE As Decimal, aSeq As Decimal) As Boolean
            If (String.IsNullOrEmpty(aDisplayTitle)) Then
                Return False
            End If

            ' The first match on IP, IE, SEQ and title in any language is enough to keep the
            ' caller from preserving the current title.
            Dim lIpIe As RndvIpIeLang = Session.Context.RndvIpIeLang.FirstOrDefault(Function(x) x.IP = aIP AndAlso x.IE = aIE AndAlso
                                                                   x.SEQ = aSeq AndAlso x.DSP_TITLE = aDisplayTitle)
            If (lIpIe IsNot Nothing) Then
                Return False
            End If

            ' Only IE and the title are compared here, so any language row of the definition with
            ' the same text qualifies.
            Dim lIe As RndvIeLang = Session.Context.RndvIeLang.FirstOrDefault(Function(x) x.IE = aIE AndAlso x.DSP_TITLE = aDisplayTitle)
            If (lIe IsNot Nothing) Then
                Return False
            End If

            Return True
        End Function

#End Region
    End Class
End Namespace
