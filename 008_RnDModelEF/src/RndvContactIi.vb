' Maps a contact item row to an entity whose key is CONTACT, IC, ICNODE and IINODE. Most flags are
' stored as obsolete string columns. Each one is wrapped by a typed property whose getter converts
' the text through EdmFunctions and whose setter writes the enum's description back. The other
' partial part builds the localizable properties on the _MAIN and _COMPUTED columns declared here,
' and the IIVALUE_COMPUTED setter keeps that part's cache in step. Navigation collections start as
' empty sets, the lifecycle path is created on first read, and ToString defers to RnDConnection.
Imports System.ComponentModel
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.MetaData

#Disable Warning IDE1006 ' Naming Styles

Partial Public Class RndvContactIi
  Inherits BaseEntity
  Implements IHasLocalizableValue, IEntityWithLifecycle, IDeactivatableEntity

#Enable Warning IDE1006 ' Naming Styles

#Region "Properties"

  ''' <summary>
  ''' Key order numbers run 1, 2, 3 and then 7 for IINODE; II itself carries no key attribute.
  ''' </summary>
  <EntityKey(1)>
  Public Property CONTACT As Decimal
  <EntityKey(2)>
  Public Property IC As Decimal
  <EntityKey(3)>
  Public Property ICNODE As Decimal
  Public Property II As Decimal
  ''' <summary>
  ''' Raw column that II_SHORT_DESC returns while a language delegate is set; the _MAIN column below
  ''' is used otherwise.
  ''' </summary>
  <Obsolete>
  Public Property II_SHORT_DESC_COMPUTED As String
  <Obsolete>
  Public Property II_SHORT_DESC_MAIN As String
  <EntityKey(7)>
  Public Property IINODE As Decimal
  Public Property IE_VERSION As Nullable(Of Decimal)

  ''' <summary>
  ''' Explicit backing field so the setter can also refresh the cache used by VALUE.
  ''' </summary>
  Private _IIVALUE_COMPUTED As String

  <Obsolete>
  Public Property IIVALUE_COMPUTED As String
    Get
      Return _IIVALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _IIVALUE_COMPUTED = value
      ' Mirrors the value into the cache VALUE reads in delegate mode; without it VALUE would keep
      ' returning the text seen at construction.
      IIVALUE_COMPUTED_TEMP = value
    End Set
  End Property

  <Obsolete>
  Public Property IIVALUE_MAIN As String

  Public Property POS_X As Decimal

  Public Property POS_Y As Decimal
  <Obsolete>
  Public Property IS_PROTECTED_STR As String
  ''' <summary>
  ''' Setting a ThreeState writes its description text into IS_PROTECTED_STR, and reading parses
  ''' that text back through ConvertThreeState; each _STR pair below follows the same round trip
  ''' with its own converter.
  ''' </summary>
  Public Property IS_PROTECTED As ThreeState
    Get
      Return EF.Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
    End Get
    Set(value As ThreeState)
      IS_PROTECTED_STR = value.GetDescription
    End Set
  End Property
  <Obsolete>
  Public Property MANDATORY_STR As String
  Public Property MANDATORY As ThreeState
    Get
      Return EF.Enums.EdmFunctions.ConvertThreeState(MANDATORY_STR)
    End Get
    Set(value As ThreeState)
      MANDATORY_STR = value.GetDescription
    End Set
  End Property
  <Obsolete>
  Public Property HIDDEN_STR As String
  Public Property HIDDEN As ThreeState
    Get
      Return EF.Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
    End Get
    Set(value As ThreeState)
      HIDDEN_STR = value.GetDescription
    End Set
  End Property
  <Obsolete>
  Public Property DSP_TITLE_COMPUTED As String
  <Obsolete>
  Public Property DSP_TITLE_MAIN As String
  Public Property DSP_LEN As Decimal
  <Obsolete>
  Public Property DSP_TP_STR As String
  ''' <summary>
  ''' Uses ConvertDisplayType rather than the ThreeState converter, so DSP_TP_STR must hold a
  ''' description of a DisplayType value.
  ''' </summary>
  Public Property DSP_TP As DisplayType
    Get
      Return EF.Enums.EdmFunctions.ConvertDisplayType(DSP_TP_STR)
    End Get
    Set(value As DisplayType)
      DSP_TP_STR = value.GetDescription
    End Set
  End Property
  Public Property DSP_ROWS As Decimal

  Public Property II_CLASS As String
  <Obsolete>
  Public Property LOG_HS_STR As String
  Public Property LOG_HS As NullableBool
    Get
      Return EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription
    End Set
  End Property
  <Obsolete>
  Public Property ALLOW_MODIFY_STR As String
  ''' <summary>
  ''' Part of IEntityWithLifecycle together with LC, LC_VERSION, SS and LifeCycleEvaluationPath.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription
    End Set
  End Property
  <Obsolete>
  Public Property ACTIVE_STR As String
  ''' <summary>
  ''' Backs IDeactivatableEntity with the same text round trip through ConvertNullableBool as
  ''' LOG_HS.
  ''' </summary>
  Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription
    End Set
  End Property
  Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

  Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

  Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
  <Obsolete>
  Public Property COMMENT_REQUIRED_STR As String
  Public Property COMMENT_REQUIRED As NullableBool
    Get
      Return EF.Enums.EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
    End Get
    Set(value As NullableBool)
      COMMENT_REQUIRED_STR = value.GetDescription
    End Set
  End Property

  Public Property CALC_FORMULA As String

  Public Property IIVALUEF As Nullable(Of Double)

  Public Property IDENTIFIER As String
  <Obsolete>
  Public Property AR_STR As String
  Public Property AR As AccessRight
    Get
      Return EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      AR_STR = value.GetDescription
    End Set
  End Property

  ''' <summary>
  ''' Stays Nothing until the property below is first read.
  ''' </summary>
  Dim mLifeCycleEvaluationPath As List(Of Decimal?)

  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      ' Lazy creation means callers always get a list, and the same instance on later reads, so
      ' entries added to it persist on this entity.
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of Decimal?)
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property
#End Region ' Properties

#Region "Navigation properties"

  ''' <summary>
  ''' Starts as an empty HashSet so children can be added to a new entity without a null check.
  ''' </summary>
  Public Overridable Property RndvContactIiAc() As ICollection(Of RndvContactIiAc) = New HashSet(Of RndvContactIiAc)

  Public Overridable Property RndvContactIiLang() As ICollection(Of RndvContactIiLang) = New HashSet(Of RndvContactIiLang)

  Public Overridable Property RndvContactIc As RndvContactIc

  Public Overridable Property RndvIe As RndvIe

#End Region ' Navigation properties

  Public Overrides Function ToString() As String
    ' Display text is built outside this class by RnDConnection.GetStringFunction.
    Return RnDConnection.GetStringFunction(Me)  ' Call the function to create the display string
  End Function

End Class
