' Enriches BOM header layout column records with a display description and translation data, and
' builds a layout preference configuration for a layout type. The configuration comes from a
' factory fed by providers over the session context. It also creates the session-bound helper
' objects for layout details, BOM header details, preferences and dynamic attributes on first use,
' then reuses them.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Layout.Providers
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout

Partial Public Class Layout
    Inherits BusinessObject
    Implements ILayout

    Private Const BOMHEADERRIGHTMARGIN As Decimal = 10D

    ''' <summary>
    ''' Changes each record in place. Only standard-property columns get their selector copied into
    ''' the description, and other column types keep whatever description they already had.
    ''' Translations and localizable properties are set on every record whatever its column type. An
    ''' empty sequence leaves nothing to do.
    ''' </summary>
    Friend Sub GetAdditionalData(ByRef aBomHeaderLayoutDetails As IEnumerable(Of BomHeaderLayoutDetailDTO))
        For Each bomHeaderLayoutDetail As BomHeaderLayoutDetailDTO In aBomHeaderLayoutDetails
            Select Case bomHeaderLayoutDetail.ComputedPropertyType
                Case LayoutColumnType.StandardProperty
                    bomHeaderLayoutDetail.ColumnTypeDescription = bomHeaderLayoutDetail.ComputedPropertySelector
            End Select
            bomHeaderLayoutDetail.Translations = MultiLanguage.GetTranslations(bomHeaderLayoutDetail)
            bomHeaderLayoutDetail.LocalizableProperties = MultiLanguage.GetProperties(bomHeaderLayoutDetail)
        Next
    End Sub

    ''' <summary>
    ''' The factory picks the configuration class from the layout type string, and both providers
    ''' read from the session context. The result of LoadConfiguration is returned as is.
    ''' </summary>
    Public Function GetLayoutPreferenceConfiguration(aLayoutType As String) As LayoutPreferenceConfigurationDTO Implements ILayout.GetLayoutPreferenceConfiguration
        ' Each call builds fresh providers, so none are shared between calls.
        Dim layoutProvider = New LayoutProvider(Session.Context.RndvLy)
        Dim preferenceProvider = New PreferenceProvider(Session.Context.RndvPref)
        Return LayoutPreferenceConfigurationFactory.GetLayoutConfiguration(aLayoutType, layoutProvider, preferenceProvider).LoadConfiguration()
    End Function

    Private mLayoutDetails As Global.RnD.BusinessLayer.EF.Layout.LayoutDetails
    ''' <summary>
    ''' Created on first access with the current Session and kept for the life of this Layout
    ''' instance. The same pattern is used by the three properties below.
    ''' </summary>
    Private ReadOnly Property LayoutDetails() As Global.RnD.BusinessLayer.EF.Layout.LayoutDetails
        Get
            If (mLayoutDetails Is Nothing) Then
                mLayoutDetails = New Global.RnD.BusinessLayer.EF.Layout.LayoutDetails(Session)
            End If
            Return mLayoutDetails
        End Get
    End Property

    Private mBomHeaderLayoutDetails As Global.RnD.BusinessLayer.EF.Layout.BomHeaderLayoutDetails
    Private ReadOnly Property BomHeaderLayoutDetails() As Global.RnD.BusinessLayer.EF.Layout.BomHeaderLayoutDetails
        Get
            If (mBomHeaderLayoutDetails Is Nothing) Then
                mBomHeaderLayoutDetails = New Global.RnD.BusinessLayer.EF.Layout.BomHeaderLayoutDetails(Session)
            End If
            Return mBomHeaderLayoutDetails
        End Get
    End Property

    Private mLayoutPreferences As Global.RnD.BusinessLayer.EF.Layout.LayoutPreferences
    Private ReadOnly Property LayoutPreferences() As Global.RnD.BusinessLayer.EF.Layout.LayoutPreferences
        Get
            If (mLayoutPreferences Is Nothing) Then
                mLayoutPreferences = New Global.RnD.BusinessLayer.EF.Layout.LayoutPreferences(Session)
            End If
            Return mLayoutPreferences
        End Get
    End Property

    Private mDynamicAttributes As Global.RnD.BusinessLayer.EF.Layout.DynamicAttributes
    Private ReadOnly Property DynamicAttributes() As Global.RnD.BusinessLayer.EF.Layout.DynamicAttributes
        Get
            If (mDynamicAttributes Is Nothing) Then
                mDynamicAttributes = New Global.RnD.BusinessLayer.EF.Layout.DynamicAttributes(Session)
            End If
            Return mDynamicAttributes
        End Get
    End Property

End Class

End Namespace
