' Extends the frame header with the collections that travel with a complete frame: its attributes,
' its info profiles, its access rights, and the translation lists required by
' IConfigurationalDTOWithTranslations. The class holds no logic of its own. Every member stores
' and returns what callers assign, and each collection stays Nothing until it is set.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports Newtonsoft.Json
Imports RnD.Common.Utilities
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ComponentModel.DataAnnotations

Namespace Belmebex.Model

  Public Class FrameFullDTO
    Inherits FrameHeaderDTO
    Implements IHasAttributes, IConfigurationalDTOWithTranslations

#Region "Attributes"

    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

#End Region

#Region "InfoProfiles"

    ''' <summary>
    ''' Backing field for InfoProfiles. The property stores and returns this same reference without
    ''' copying or filtering it.
    ''' </summary>
    Private _InfoProfiles As IEnumerable(Of FrameInfoProfileFullDTO)

    Public Property InfoProfiles As IEnumerable(Of FrameInfoProfileFullDTO)
      Get
        Return _InfoProfiles
      End Get
      Set(value As IEnumerable(Of FrameInfoProfileFullDTO))
        _InfoProfiles = value
      End Set
    End Property

#End Region

#Region "AccessRights"

    ''' <summary>
    ''' Carries the PreventCustomExport marker, like LogHistory and Active in the header.
    ''' </summary>
    <PreventCustomExport>
    Public Property AccessRights As List(Of AccessRightDTO)

#End Region

#Region "Translations / LocalizableProperties"

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

#End Region

  End Class

End Namespace
