' Copies the component-list data of one specification info field into a target info field, as part
' of the partial SpecificationInfoCards class. It reads the source component rows from the session
' context and gives each distinct unique id a fresh sequence id. Parent links are rewired through
' the same old-to-new map, so the component tree keeps its shape. Each copy is pinned to its
' component's active version, and its language, alternative and author child rows are recreated
' under the new id. Rows are only added to the context and never saved here, so they persist only
' when the caller saves the context.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Session
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports System.Data.Entity

Namespace Specification
    Partial Public Class SpecificationInfoCards
        Inherits InfoCardBase
        Implements ISpecificationInfoCards

#Region "Methods"

#Region "Protected"

        Private Sub MergeComponentListInfoFieldData(aSourceSpecId As Decimal, aSourceSpecVersion As Decimal, aSourceInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoFieldDto As BusinessLayer.Interfaces.Model.InfoFieldDTO)
            ' Loads every component row of the source spec version that belongs to the source
            ' field's ICNODE/IINODE pair.
            Dim componentEntities = Me.Session.Context.RndvSpIiComp.Where(Function(x) x.SP = aSourceSpecId AndAlso x.SP_VERSION = aSourceSpecVersion AndAlso x.ICNODE = aSourceInfoFieldEntity.ICNODE AndAlso x.IINODE = aSourceInfoFieldEntity.IINODE).ToList()

            Dim uniqueIdOldNewPairs As New Dictionary(Of Decimal, Decimal)

            ' One new sequence id is requested per distinct source UNIQUE_ID, not per row, so rows
            ' that share an id also share its replacement.
            Dim newUniqueIds = SequenceGenerator.GetSequenceList(Of RndvSpIiComp)(componentEntities.Select(Function(x) x.UNIQUE_ID).Distinct.ToList.Count())

            ' The distinct list is rebuilt on each pass, in the same order each time, so index i
            ' pairs the i-th old id with newUniqueIds(i). For example, source ids 7, 7 and 9 give
            ' the distinct list 7, 9, which maps 7 to newUniqueIds(0) and 9 to newUniqueIds(1).
            For i = 0 To componentEntities.Select(Function(x) x.UNIQUE_ID).Distinct.ToList.Count() - 1
                uniqueIdOldNewPairs.Add(componentEntities.Select(Function(x) x.UNIQUE_ID).Distinct.ToList.Item(i), newUniqueIds(i))
            Next

            For Each item In componentEntities
                Dim lComponentEntity = New RndvSpIiComp
                ComponentAssembler.Map(item, lComponentEntity)

                lComponentEntity.UNIQUE_ID = uniqueIdOldNewPairs(item.UNIQUE_ID)
                ' A parent id is looked up in the same map, so each parent must be one of the
                ' copied rows; a null parent stays null.
                lComponentEntity.PARENT_IDENTIFIER = If(item.PARENT_IDENTIFIER Is Nothing, CType(Nothing, Decimal?),
                        uniqueIdOldNewPairs(item.PARENT_IDENTIFIER.Value))
                lComponentEntity.SP = aTargetInfoFieldEntity.SP
                lComponentEntity.SP_VERSION = aTargetInfoFieldEntity.SP_VERSION
                lComponentEntity.IINODE = aTargetInfoFieldEntity.IINODE
                lComponentEntity.ICNODE = aTargetInfoFieldEntity.ICNODE
                ' The copy points to the currently active version of its component (CP), not to
                ' the source row's version. Later lookups of alternatives and authors use this
                ' version.
                lComponentEntity.CP_VERSION = MyBase.VersionValidator.GetActiveVersion(Of RndvComp)(lComponentEntity.CP, -1D)
                Session.Context.RndvSpIiComp.Add(lComponentEntity)

                'handle component langs entity
                Dim compLangEntities = Me.Session.Context.RndvSpIiCompLang.Where(Function(x) x.UNIQUE_ID = item.UNIQUE_ID).ToList()
                If compLangEntities.Any Then
                    ' Language rows are cloned field by field and given the new UNIQUE_ID, so the
                    ' source rows stay untouched.
                    Dim compLangEntitiesToMerge As List(Of RndvSpIiCompLang) = compLangEntities.Select(Function(x) New RndvSpIiCompLang() With {.SHORT_DESC = x.SHORT_DESC, .DESCRIPTION = x.DESCRIPTION, .LANG_ID = x.LANG_ID, .UNIQUE_ID = lComponentEntity.UNIQUE_ID}).ToList

                    Session.Context.RndvSpIiCompLang.AddRange(compLangEntitiesToMerge)
                End If

                'handle alternative components
                Dim lCompAlEntities = Me.Session.Context.RndvSpIiCompAl.Where(Function(x) x.UNIQUE_ID = item.UNIQUE_ID).ToList()
                If lCompAlEntities.Any Then
                    Dim lCompAlEntitiesToMerge As New List(Of RndvSpIiCompAl)
                    Dim targetCompAlEntities = Me.Session.Context.RndvCompAl.Where(Function(x) x.CP = lComponentEntity.CP AndAlso x.VERSION = lComponentEntity.CP_VERSION).ToList()
                    lCompAlEntities.ForEach(Sub(aCompAlEntity)
                                                Dim lNewCompAlEntity As New RndvSpIiCompAl() With {.UNIQUE_ID = lComponentEntity.UNIQUE_ID}
                                                ' The AL value is taken from the matching
                                                ' alternative of the component's active version,
                                                ' which ties the copy to that version's
                                                ' alternatives.
                                                lNewCompAlEntity.AL = targetCompAlEntities.FirstOrDefault(Function(x) x.AL = aCompAlEntity.AL).AL
                                                lNewCompAlEntity.IS_DIRECT = aCompAlEntity.IS_DIRECT
                                                lCompAlEntitiesToMerge.Add(lNewCompAlEntity)
                                            End Sub)
                    Session.Context.RndvSpIiCompAl.AddRange(lCompAlEntitiesToMerge)
                End If

                'handle standard/new authors
                Dim compAuEntities = Me.Session.Context.RndvSpIiCompAu.Where(Function(x) x.UNIQUE_ID = item.UNIQUE_ID).OrderBy(Function(x) x.AUSEQ).ToList()
                If compAuEntities.Any Then
                    Dim compAuEntitiesToMerge As New List(Of RndvSpIiCompAu)
                    ' The active component version's own authors, sorted by AUSEQ, form the base
                    ' author list for the copy.
                    Dim selected As Collections.Generic.List(Of RndvCompAu) = Me.Session.Context.RndvCompAu.Where(Function(x) x.CP = lComponentEntity.CP AndAlso x.VERSION = lComponentEntity.CP_VERSION).OrderBy(Function(x) x.AUSEQ).ToList()
                    ' New sequence numbers for extra authors start from GetMaxAUSEQ for the new
                    ' UNIQUE_ID. This call comes before any author rows for that id are added in
                    ' this method.
                    Dim targetAuNewSeqId = Me.GetMaxAUSEQ(lComponentEntity.UNIQUE_ID)
                    compAuEntities.ForEach(Sub(x)
                                               Dim targetCompAu = selected.Where(Function(a) a.AU = x.AU).FirstOrDefault
                                               ' Only source authors missing from the component
                                               ' version are kept. If the version has authors A and
                                               ' B and the source has B and C, only C is added,
                                               ' with the starting sequence number. Any further
                                               ' extra author gets the next number.
                                               If targetCompAu Is Nothing Then
                                                   Dim lNewCompAuEntity As New RndvSpIiCompAu() With {.UNIQUE_ID = lComponentEntity.UNIQUE_ID, .AU = x.AU, .AU_VERSION = x.AU_VERSION, .VALUE = x.VALUE, .AUSEQ = targetAuNewSeqId}
                                                   compAuEntitiesToMerge.Add(lNewCompAuEntity)
                                                   targetAuNewSeqId = targetAuNewSeqId + 1
                                               End If
                                           End Sub)
                    If selected.Any Then
                        ' Every author of the component version is copied with its own AUSEQ, so
                        ' standard authors keep their order and the extra authors follow them.
                        selected.ForEach(Sub(x) Session.Context.RndvSpIiCompAu.Add(New RndvSpIiCompAu() With {.UNIQUE_ID = lComponentEntity.UNIQUE_ID, .AU = x.AU, .AU_VERSION = x.AU_VERSION, .VALUE = x.VALUE, .AUSEQ = x.AUSEQ}))
                    End If
                    MyBase.Session.Context.RndvSpIiCompAu.AddRange(compAuEntitiesToMerge)

                    ' Author language rows are copied only when the source component has author
                    ' rows. They keep the source AU, LANG_ID, VALUE and AUSEQ values.
                    Dim compAuLangEntities = Me.Session.Context.RndvSpIiCompAuLang.Where(Function(x) x.UNIQUE_ID = item.UNIQUE_ID).ToList()
                    If compAuLangEntities.Any Then
                        Dim compAuLangEntitiesToMerge As List(Of RndvSpIiCompAuLang) = compAuLangEntities.Select(Function(x) New RndvSpIiCompAuLang() With {.AU = x.AU, .LANG_ID = x.LANG_ID, .VALUE = x.VALUE, .AUSEQ = x.AUSEQ}).ToList

                        MyBase.Session.Context.RndvSpIiCompAuLang.AddRange(compAuLangEntitiesToMerge)
                    End If
                End If
            Next

        End Sub

#End Region

#End Region
    End Class
End Namespace
