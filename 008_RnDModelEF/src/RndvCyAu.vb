Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents attribute minimum as independent attribute entity.
''' </summary>
<HistoryTable(GetType(RndvCyHs))>
<HistoryDetails(GetType(RndvCyAuHsDetails))>
Partial Public Class RndvCyAu
  Inherits BaseEntity
  Implements IHasAttributeEntity(Of RndvAu)
  Implements Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IAttributeEntity, IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IEntityWithFormat

  ''' <summary>
  ''' temp value of VALUE_COMPUTED, for replacement of localized values if exist.
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

  ''' <exclude />
  Public Sub New()
    ' Every new instance starts with history on. Set EnableHistory to False after construction
    ' to opt out. The class attributes name RndvCyHs as the history table and RndvCyAuHsDetails
    ' for details.
    EnableHistory = True
    ' Created here so language access works on a new entity before anything is loaded.
    RndvCyAuLang = New HashSet(Of RndvCyAuLang)()
  End Sub

#Region "Localization"

  ''' <summary>
  ''' field for localizable values in case when config is not defined
  ''' </summary>
  Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      ' Always returns VALUE_MAIN, whether or not a language delegate is set.
      Return VALUE_MAIN
    End Get
    Set(newValue As String)
      ' Blank or whitespace-only input is stored as Nothing, not as an empty string.
      If String.IsNullOrWhiteSpace(newValue) Then newValue = Nothing
      VALUE_MAIN = newValue
    End Set
  End Property

  ''' <summary>
  ''' Returns the format of the related AU, or an empty string if there is none.
  ''' </summary>
  Private ReadOnly Property IEntityWithFormat_Format As String Implements Common.Interfaces.IEntityWithFormat.Format
    Get
      If RndvAu IsNot Nothing Then
        Return RndvAu.FORMAT
      Else
        ' With no related AU, callers get String.Empty rather than Nothing.
        Return String.Empty
      End If
    End Get
  End Property

  Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
  ''' <summary>
  ''' Add Language instance to list
  ''' </summary>
  <IgnoreSerialization>
  Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Get
      Return _AddLanguageInstanceDelegate
    End Get
    Set(value As Common.Interfaces.AddLanguageInstance)
      _AddLanguageInstanceDelegate = value
    End Set
  End Property

  ''' <summary>
  ''' Returns language instances
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
    Get
      ' A new list is built per call, so adding to it leaves RndvCyAuLang unchanged.
      Return Me.RndvCyAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
    End Get
  End Property

  ''' <summary>
  ''' attaching the language instance
  ''' </summary>
  ''' <param name="aLangEntity"></param>
  Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' Nothing is ignored. The argument is narrowed to RndvCyAuLang on add, so any other
      ' ILanguageEntity fails at run time.
      Me.RndvCyAuLang.Add(aLangEntity)
    End If
  End Sub

  Public Property CY As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'CY'
  ''' </summary>
  <EntityKey(1)>
  Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
    Get
      ' Key part 1, stored in the _CY field. VERSION is key part 2.
      Return _CY
    End Get
    Set(ByVal value As Decimal)
      _CY = value
    End Set
  End Property

  Private _VERSION As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'VERSION'
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal
    Get
      Return _VERSION
    End Get
    Set(ByVal value As Decimal)
      _VERSION = value
    End Set
  End Property

  Public Property AU As Decimal Implements IAttributeEntityBase.AU

  Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

  Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

  Private _VALUE_COMPUTED As String
  ''' <summary>
  ''' before inserting the AU value must be looked up as language depending and need to be validated. If invalid for language it will be replaced with a default value.
  ''' This value can be: <br />
  ''' 1. The Language mandatory value in the attribute language<br/>
  ''' 2. The Main language if value is empty<br/>  
  ''' 3. the attribute format value ('XXX')<br/>
  ''' 4. the original processed input value<br/>  
  ''' </summary>
  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Get
      Return _VALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _VALUE_COMPUTED = value
      ' Keeps the temp copy in step with every write to VALUE_COMPUTED.
      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  Private _VALUE_MAIN As String
  ''' <summary>
  ''' Stores the raw processed value of the value of VALUE_COMPUTED into the default Base language, not the real Main Language.
  ''' </summary>
  <Obsolete>
  Public Overloads Property VALUE_MAIN As String
    Get
      Return _VALUE_MAIN
    End Get
    Protected Set(value As String)
      _VALUE_MAIN = value
    End Set
  End Property

#End Region

#Region "Audit Fields"

  Private Property mWHAT As String

  ''' <summary>
  ''' Stands for the writable WHAT column for auditing control.
  ''' </summary>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT holds the AU_HISTORY_ON description, every later assignment is silently
      ' dropped. That marker cannot be overwritten or cleared on this instance.
      If mWHAT = RnD.Common.Enums.What.AU_HISTORY_ON.GetDescription Then
        Return
      End If
      mWHAT = value
    End Set
  End Property

  ''' <summary>
  ''' Stands for WHAT description column for auditing control
  ''' </summary>
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

  ''' <summary>
  ''' Track sequence for Audit trail
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

#End Region

  ''' <summary>
  ''' Event sequence for Audit trail
  ''' </summary>
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  ''' <summary>
  ''' If history is enabled, it updates the history table.
  ''' </summary>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

  Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      ' Returns the entity itself, so audit handling reached through IHasAuditableEntity acts on
      ' this object directly.
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Identity predecessor for AUDIT trail
  ''' </summary>
  Public Overridable Property RndvAu() As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

  Public Overridable Property RndvCy() As RndvCy

  Public Overridable Property RndvCyAuLang() As ICollection(Of RndvCyAuLang)

  ''' <exclude />
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
