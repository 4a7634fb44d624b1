' Inserts and updates versioned layout rows in RndvLy. UpdateLayout is the entry point. It gives a
' brand-new layout a sequence ID, or refuses a stored version that cannot be modified. When the
' new and old DTOs differ, it calls UpdateOrAddLayoutRecord, which edits the matching row in place
' or calls InsertLayout. Related properties and translations are processed on every call.
' GetEditableVersion separately returns a header only for an active, modifiable layout.
Imports PostSharp.Patterns.Threading
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Layout
    Partial Public Class Layout
        Inherits BusinessObject
        Implements BusinessLayer.Interfaces.Layout.ILayout

        ''' <summary>
        ''' Gets editable version of layout or nothing if it is not active or cannot be modified
        ''' </summary>
        Public Function GetEditableVersion(aId As Decimal?) As BusinessLayer.Interfaces.Model.LayoutHeaderDTO Implements BusinessLayer.Interfaces.Layout.ILayout.GetEditableVersion
            Dim ret As BusinessLayer.Interfaces.Model.LayoutHeaderDTO = Nothing
            ' aId must have a value. SingleOrDefault gives Nothing when no row is both modifiable
            ' and active, but throws if several rows match.
            Dim lLayout = Session.Context.RndvLy.SingleOrDefault(Function(x) x.LY = aId.Value AndAlso x.ALLOW_MODIFY = AllowModify.Yes AndAlso x.ACTIVE = NullableBool.Yes)
            If lLayout IsNot Nothing Then
                ret = New BusinessLayer.Interfaces.Model.LayoutHeaderDTO()
                Common.CustomMapper.Map(lLayout, ret)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Inserts or updates layout
        ''' </summary>
        Public Sub UpdateLayout(aNewLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO, aOldLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO) Implements BusinessLayer.Interfaces.Layout.ILayout.UpdateLayout
            Dim lDbOldLayout = aOldLayout
            Dim lIsNewRecord = False
            Dim layoutCompareObject As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(BusinessLayer.Interfaces.Model.LayoutFullDTO))

            ' A layout is new only at version 1 with ID 0. It then takes the next RndvLy sequence
            ' value before any later step uses its ID.
            If aNewLayout.ObjectVersion = 1 AndAlso aNewLayout.ID.Value = 0 Then
                aNewLayout.ID = SequenceGenerator.GetSequence(Of RndvLy)()
                lIsNewRecord = True
            Else
                ' If no row matches the old ID and version, the update proceeds. If the row exists
                ' but is not modifiable, ReadOnlyItem stops everything before any write.
                Dim ExistingLayout = Session.Context.RndvLy.Where(Function(lLy) lLy.LY = lDbOldLayout.ID AndAlso lLy.VERSION = lDbOldLayout.ObjectVersion).SingleOrDefault()
                If (Not ExistingLayout Is Nothing) AndAlso Not ExistingLayout.ALLOW_MODIFY = AllowModify.Yes Then
                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If

            ' Only the layout row depends on the comparison; related properties and translations
            ' below run either way.
            Dim lObjectComparisonResult = layoutCompareObject.Compare(aNewLayout, lDbOldLayout)
            If lObjectComparisonResult.Differences.Any Then
                UpdateOrAddLayoutRecord(aNewLayout, lDbOldLayout, lObjectComparisonResult)
            End If

            UpdateRelatedProperties(aNewLayout, lDbOldLayout, lIsNewRecord)

            If lIsNewRecord Then
                ' For a new record, grid and BOM header translations are copied from the old
                ' layout's ID and version to the new ones.
                AddTranslationsToGridLayoutHeaders(lDbOldLayout.ID, lDbOldLayout.ObjectVersion, aNewLayout.ID, aNewLayout.ObjectVersion)
                AddTranslationsToBomHeaderLayoutHeaders(lDbOldLayout.ID, lDbOldLayout.ObjectVersion, aNewLayout.ID, aNewLayout.ObjectVersion)
            End If

            MultiLanguage.UpdateTranslations(aNewLayout)
        End Sub

        Private Sub UpdateOrAddLayoutRecord(aNewLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO, aOldLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO, aComparisonResult As ComparisonResult)
            Dim lDbLayout = Session.Context.RndvLy.FindFast(Session.Context, aNewLayout.ID, aNewLayout.ObjectVersion)
            If lDbLayout Is Nothing Then
                ' These are Boolean? comparisons. A Nothing ID or version yields Nothing, which If
                ' treats as false, so the insert takes the update-audited path. Example: old ID 0
                ' with version 1 gives a plain insert, while old ID 5 with version 2 gives an
                ' insert audited as an update.
                Dim lIsLayoutNew As Boolean? = aOldLayout.ID = 0
                Dim lIsLayoutsFirstVersion As Boolean? = aOldLayout.ObjectVersion = 1
                Dim lVersionMustBeCreated As Boolean? = lIsLayoutNew AndAlso lIsLayoutsFirstVersion

                If lVersionMustBeCreated Then
                    InsertLayout(aNewLayout)
                Else
                    InsertLayout(aNewLayout, , aOldLayout)
                End If
            Else
                ' The existing row is mapped into a header DTO and passed with the comparison
                ' result to SetObjectDifferenceOnly. The DTO is then mapped back onto the tracked
                ' entity, so the change is written in place rather than as a new row.
                Dim lDboldLayout As New BusinessLayer.Interfaces.Model.LayoutFullDTO()

                Common.CustomMapper.Map(lDbLayout, CType(lDboldLayout, BusinessLayer.Interfaces.Model.LayoutHeaderDTO))
                aComparisonResult.SetObjectDifferenceOnly(lDboldLayout)
                Common.CustomMapper.Map(lDboldLayout, lDbLayout)
            End If
        End Sub

        Private Sub InsertLayout(aNewLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldLayout As BusinessLayer.Interfaces.Model.LayoutFullDTO = Nothing)
            Dim lDboldLayout As New RndvLy
            Dim lNewLayout As New RndvLy

            Common.CustomMapper.Map(aNewLayout, lNewLayout)

            ' Single throws unless exactly one state row has this id. Its ALLOW_MODIFY and ACTIVE
            ' values become the new row's starting values.
            Dim layoutStateDefaultState = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003D).[Select](Function(lSs) lSs).Single()
            Dim lObject = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.Layout).Select(Function(lDef) lDef).FirstOrDefault

            lNewLayout.LOG_HS = lObject.LOG_HS

            ' Without an old layout the audit records an insert, described as insert-by-copy only
            ' when a base version is given. Otherwise it records an update against the old layout.
            If aOldLayout Is Nothing Then
                lNewLayout.WHAT = What.Insert.ToString
                If aBaseEntityVersion.HasValue Then
                    Dim dictionary As New Dictionary(Of String, Object) From {{WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion}}
                    lNewLayout.SetAuditWhatDescription(What.InsertByCopy.GetDescription, Session, Nothing, dictionary)
                End If
            Else
                lNewLayout.WHAT = What.Update.ToString
                Common.CustomMapper.Map(aOldLayout, lDboldLayout)
                lNewLayout.SetAuditWhatDescription(lNewLayout.WHAT, Session, lDboldLayout, Nothing)
            End If

            lNewLayout.ALLOW_MODIFY = layoutStateDefaultState.ALLOW_MODIFY
            lNewLayout.ACTIVE = layoutStateDefaultState.ACTIVE

            lNewLayout.TRANSFERRED = NullableBool.False

            ' A missing LC defaults to 1000002, and LC_VERSION follows that LC's active version.
            lNewLayout.LC = If(lNewLayout.LC, 1000002D)
            Dim lLcVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lNewLayout.LC, -1D)
            lNewLayout.LC_VERSION = lLcVersion

            lNewLayout.SS = 1000003D

            ' Short descriptions must be unique, ignoring case, among layouts of the same LY_TP.
            ' Rows with the same LY are excluded, so a new version of this layout may keep its
            ' name. A clash throws before AddFast.
            If Session.Context.RndvLy.Where(Function(lLy) lLy.SHORT_DESC.ToLower = lNewLayout.SHORT_DESC.ToLower _
                                                AndAlso lLy.LY <> lNewLayout.LY _
                                                AndAlso lLy.LY_TP = lNewLayout.LY_TP).Select(Function(lLy) lLy).ToList.Any Then
                Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
            Else
                Session.Context.RndvLy.AddFast(Session.Context, lNewLayout)
            End If
        End Sub

    End Class

End Namespace
