' Fills the display descriptions of layout column details, working from each column's type and
' selector values. For every detail, the first Select sets ColumnTypeDescription, either by
' copying a selector or title or by looking up a record through Session.Context. Those lookups
' prefer an active row and otherwise fall back to any matching row. The second Select sets
' ColumnIDDescription for the MeTp column in the same way. Translations and localizable properties
' are then attached to each detail.
Imports System.Reflection
Imports AutoMapper
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Substitution
Imports Newtonsoft.Json
Imports RnD.Common.Aspects
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Layout

    Partial Public Class Layout
        Inherits Base.BusinessObject
        Implements ILayout

        ''' <summary>
        ''' Gets Additional Data DB calls
        ''' </summary>
        <TaskMonitor()>
        Friend Sub GetAdditionalData(ByRef aLayoutDetails As IEnumerable(Of LayoutDetailDTO))

            ' Each item is changed in place, so the caller sees the new descriptions without
            ' anything being returned.
            For Each layoutDetail As LayoutDetailDTO In aLayoutDetails
                Dim asStr As String
                Select Case layoutDetail.ComputedPropertyType
                    Case LayoutColumnType.StandardProperty, LayoutColumnType.ButtonProperties
                        layoutDetail.ColumnTypeDescription = layoutDetail.ComputedPropertySelector
                    Case LayoutColumnType.DropdownFromSubstitution, LayoutColumnType.DropdownFromFormulas,
                         LayoutColumnType.DropdownFromParameter
                        layoutDetail.ColumnTypeDescription = layoutDetail.ComputedPropertySelector
                    Case LayoutColumnType.DropdownListProperties
                        ' For an IESelector column, both selectors are joined. For example, an id
                        ' selector "A" and a property selector "B" give "A : B".
                        If layoutDetail.ComputedTypeId = LayoutColumnId.IESelector Then
                            layoutDetail.ColumnTypeDescription = layoutDetail.ComputedIdSelector & " : " & layoutDetail.ComputedPropertySelector
                        Else
                            layoutDetail.ColumnTypeDescription = layoutDetail.ComputedPropertySelector
                        End If
                    ' The property selector holds a numeric AU key. If it is not numeric,
                    ' ColumnTypeDescription is left as it was.
                    Case LayoutColumnType.Attribute  ''If is AU Dropdown
                        asStr = layoutDetail.ComputedPropertySelector
                        If IsNumeric(asStr) Then
                            Dim numVal = CType(asStr, Decimal)

                            ' First takes the highest VERSION among active rows. For example,
                            ' selector "12" picks the newest active AU 12.
                            Dim auItem As RndvAu = Session.Context.RndvAu.Where(Function(x) x.AU = numVal AndAlso x.ACTIVE = CInt(NullableBool.True)).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                            If auItem Is Nothing Then
                                ' If no active row exists, this falls back to the highest version
                                ' of any status. If that also finds nothing, the description
                                ' becomes Nothing through the ?. operator.
                                auItem = Session.Context.RndvAu.Where(Function(x) x.AU = numVal).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                            End If
                            layoutDetail.ColumnTypeDescription = auItem?.SHORT_DESC
                        End If
                    Case LayoutColumnType.Title ''If is Template Title domain
                        layoutDetail.ColumnTypeDescription = layoutDetail.DisplayTitle
                    Case LayoutColumnType.Location ''If is LOTYPE Dropdown
                        asStr = layoutDetail.ComputedPropertySelector
                        If IsNumeric(asStr) Then
                            Dim numVal = CType(asStr, Decimal)

                            ' The same active-then-any fallback is used here, but without version
                            ' ordering, so the row taken among several matches is left to the
                            ' query.
                            Dim loTypeItem As RndvLoType = Session.Context.RndvLoType.Where(Function(x) x.LO_TYPE = numVal AndAlso x.ACTIVE = CInt(NullableBool.True)).FirstOrDefault
                            If loTypeItem Is Nothing Then
                                loTypeItem = Session.Context.RndvLoType.Where(Function(x) x.LO_TYPE = numVal).FirstOrDefault
                            End If
                            layoutDetail.ColumnTypeDescription = loTypeItem?.DESCRIPTION
                        End If
                    Case LayoutColumnType.Plant ''If is OBJTYPE Dropdown
                        ''OBJT dropdown is removed and it is merged with the LOT
                        Dim numVal As Decimal = 1000000

                        ' The key here is fixed rather than read from the selector, so every Plant
                        ' column gets the same description.
                        Dim loTypeItem As RndvLoType = Session.Context.RndvLoType.Where(Function(x) x.LO_TYPE = numVal AndAlso x.ACTIVE = CInt(NullableBool.True)).FirstOrDefault
                        If loTypeItem Is Nothing Then
                            loTypeItem = Session.Context.RndvLoType.Where(Function(x) x.LO_TYPE = numVal).FirstOrDefault
                        End If
                        layoutDetail.ColumnTypeDescription = loTypeItem?.DESCRIPTION
                    Case LayoutColumnType.InfoField
                        asStr = layoutDetail.ComputedPropertySelector
                        If IsNumeric(asStr) Then
                            Dim numVal = CType(asStr, Decimal)

                            ' Info fields follow the AU pattern: newest active version first, then
                            ' newest of any status.
                            Dim rndIe As RndvIe = Session.Context.RndvIe.Where(Function(x) x.IE = numVal AndAlso x.ACTIVE = CInt(NullableBool.True)).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                            If rndIe Is Nothing Then
                                rndIe = Session.Context.RndvIe.Where(Function(x) x.IE = numVal).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                            End If
                            layoutDetail.ColumnTypeDescription = rndIe?.SHORT_DESC
                        End If
                    ' Only the Documents button gets a localized description from the "Resource"
                    ' resource set. Other buttons keep their existing ColumnTypeDescription.
                    Case LayoutColumnType.Button
                        Dim resources As Resources.ResourceManager = GetResource("Resource")
                        If layoutDetail.ComputedPropertySelector = LayoutButtonTypes.DocumentsButton.GetDescription() Then
                            layoutDetail.ColumnTypeDescription = resources.GetString("Documents")
                        End If

                End Select

                ' This Select is independent of the first one and runs for every detail. It only
                ' writes ColumnIDDescription, never ColumnTypeDescription.
                Select Case layoutDetail.ComputedTypeId
                    ''If is MT Dropdown
                    Case LayoutColumnId.MeTp
                        ' The MT lookup applies only when the column is a standard property. Here
                        ' the key is read from the id selector, not the property selector.
                        If layoutDetail.ComputedPropertyType = LayoutColumnType.StandardProperty Then
                            asStr = layoutDetail.ComputedIdSelector
                            If IsNumeric(asStr) Then
                                Dim numVal As Decimal = CType(asStr, Decimal)

                                Dim mtItem As RndvMt = Session.Context.RndvMt.Where(Function(x) x.MT = numVal AndAlso x.ACTIVE = CInt(NullableBool.True)).OrderByDescending(Function(x) x.VERSION).FirstOrDefault
                                If mtItem Is Nothing Then
                                    mtItem = Session.Context.RndvMt.Where(Function(x) x.MT = numVal).OrderByDescending(Function(x) x.VERSION).FirstOrDefault

                                End If
                                layoutDetail.ColumnIDDescription = mtItem?.SHORT_DESC

                            End If
                        End If
                End Select
                ' Translations and localizable properties are attached to every detail whatever
                ' its type, after both description steps have run.
                layoutDetail.Translations = MultiLanguage.GetTranslations(layoutDetail)
                layoutDetail.LocalizableProperties = MultiLanguage.GetProperties(layoutDetail)
            Next

        End Sub

    End Class
End Namespace
