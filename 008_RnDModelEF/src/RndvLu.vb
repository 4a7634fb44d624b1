' Entity for RndvLu rows identified by the composite key LU then SEQ, carrying an optional
' NUM_VAL, a SHORTCUT byte array and the localizable STRING_VAL. STRING_VAL follows the same
' pattern as RndvLp's SHORT_DESC. Without UpdateLanguageInstanceDelegate it reads and writes
' STRING_VAL_MAIN; with it, writes go through the delegate and reads come from
' STRING_VAL_COMPUTED. Translation rows live in RndvLuLang, which the constructor creates empty.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Public Class RndvLu
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEntity

    Public Sub New()
        Me.RndvLuLang = New HashSet(Of RndvLuLang)
    End Sub

#Region "Text Properties"

    <IgnoreTrack()>
    Public Property STRING_VAL As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return STRING_VAL_COMPUTED
            Else
                Return STRING_VAL_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Empty or whitespace text is normalized to Nothing before either path, so "" and " "
            ' are stored alike.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single over the properties registered for "RndvLu" throws unless exactly one of
                ' them is named STRING_VAL.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLu").Single(Function(x As PropertyInfo) x.Name = "STRING_VAL"), value, Me)
            Else
                STRING_VAL_MAIN = value
            End If
            ' This is written on both paths, so a read after the delegate is attached returns this
            ' value rather than STRING_VAL_MAIN.
            STRING_VAL_COMPUTED = value
        End Set
    End Property

#End Region

#Region "Language Instances"

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList copies the rows, so callers get a snapshot of the translations rather than
            ' the live collection.
            Return RndvLuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvLuLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "Entity Key"

    ''' <summary>
    ''' The EntityKey order puts LU first and SEQ second in the composite key.
    ''' </summary>
    <EntityKey(1)>
    Public Property LU As String

    <EntityKey(2)>
    Public Property SEQ As Decimal

#End Region

#Region "Text Properties Main"

#Disable Warning BC42304
    Private _STRING_VAL_COMPUTED As String

    <Obsolete()>
    Public Property STRING_VAL_COMPUTED As String
        Get
            Return _STRING_VAL_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _STRING_VAL_COMPUTED = value
        End Set
    End Property

    Private _STRING_VAL_MAIN As String

    <Obsolete()>
    Public Property STRING_VAL_MAIN As String
        Get
            Return _STRING_VAL_MAIN
        End Get
        Protected Set(ByVal value As String)
            _STRING_VAL_MAIN = value
        End Set
    End Property
#Enable Warning BC42304
#End Region

#Region "Element Properties"

    Public Property NUM_VAL As Nullable(Of Double)

    Public Property SHORTCUT As Byte()

#End Region

#Region "Relationships"

    Public Overridable Property RndvLuLang As ICollection(Of RndvLuLang)

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
