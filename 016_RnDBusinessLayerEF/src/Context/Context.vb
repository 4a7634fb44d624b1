' Reads context definitions and their detail keys from the session's database context and maps
' them to DTOs. GetContextList adds a blank entry ahead of the stored contexts. GetContextDetails
' loads the keys of one context and can call FillValueList, which chooses a value source by key
' type and uses TryGetValueList for attribute keys. GetContextDetailsForSample builds on
' GetContextDetails and copies one sample's attribute, location or state into each key's Value.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.QueryObject
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Context
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace Context

Partial Public Class Context
    Inherits BusinessObject
    Implements IContext

    ''' <summary>
    ''' Shared by every instance and set once, by the shared constructor, before first use of the
    ''' type.
    ''' </summary>
    Private Shared Log As LorriVio.Logger.ILog
    Shared Sub New()
        Log = LogManager.GetLogger(GetType(Context))
    End Sub

#Region " Constructors "

    ''' <summary>
    ''' The base object keeps the session, and every query below reads Session.Context.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region

    Friend Function GetContextList(Optional aIsNullable As Boolean = False) As IQueryable(Of ContextDTO) Implements IContext.GetContextList
        Dim lContextList As New List(Of ContextDTO)
        ' A blank entry always comes first. Its Context is set to 0 only when aIsNullable is
        ' False; otherwise it keeps the DTO's default.
        Dim lEmptyContext As ContextDTO = New ContextDTO
        If Not aIsNullable Then
            lEmptyContext.Context = 0
        End If
        lEmptyContext.Description = " "
        lEmptyContext.Active = 1
        lContextList.Add(lEmptyContext)
        ' ToList pulls the whole view into memory, so the compiled mapper runs on objects, not in
        ' the database query.
        lContextList.AddRange(Session.Context.RndvContext.ToList().Select(CustomMapper.RndvContext_DtoCompiled).Select(Function(lContext) lContext))
        Return lContextList.AsQueryable

    End Function

    Function GetContextDetailsForSample(ByVal aContextId As Decimal, ByVal aSampleId As Decimal?) _
        As IQueryable(Of ContextKeyDTO) Implements IContext.GetContextDetailsForSample
        ' Value lists are not needed here. The result wraps an in-memory list, so the loop below
        ' changes the same DTO objects that are returned.
        Dim lContextDetails As IQueryable(Of ContextKeyDTO) = GetContextDetails(aContextId, False)
        ' When no sample is found, the details come back with their values unset.
        Dim lSample As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)
        If lSample Is Nothing Then
            Return lContextDetails
        End If
        'Load SC-attributes
        For Each lContextDetail As ContextKeyDTO In lContextDetails.OrderBy(Function(x) x.Sequence)
            'Search. AU like..(TP)
            If lContextDetail.KeyType = 1 AndAlso lContextDetail.Key.HasValue Then
                ' When several attribute rows share this AU, the one with the lowest AUSEQ wins.
                Dim lRndvScAu As RndvScAu = lSample.RndvScAu.OrderBy(Function(x) x.AUSEQ).FirstOrDefault(Function(x) x.AU = lContextDetail.Key.Value)
                'First load SC AU for the current Attribute
                If Not lRndvScAu Is Nothing Then
                    lContextDetail.Value = lRndvScAu.VALUE
                End If
            ElseIf lContextDetail.KeyType = 2 AndAlso lContextDetail.Key.HasValue Then
                ' The sample's location with the lowest SEQUENCE whose LO_TYPE equals the key
                ' supplies the value.
                Dim lScLo As RndvScLo = lSample.RndvScLo.OrderBy(Function(x) x.SEQUENCE).FirstOrDefault(Function(x) x.LO_TYPE = lContextDetail.Key.Value)
                If Not lScLo Is Nothing Then
                    Session.Context.RndvLo.FirstOrDefault(Function(x) x.LO = lScLo.LO.Value)
                    lContextDetail.Value = lScLo.RndvLo.SHORT_DESC
                End If
            ElseIf lContextDetail.KeyType = 0 Then
                ' Key type 0 takes the sample's state description. Any other key type, or a key
                ' with no Key value, keeps its mapped Value.
                lContextDetail.Value = lSample.ST_SHORT_DESC
            End If
        Next

        Return lContextDetails
    End Function

    Friend Function GetContextDetails(ByVal aContextId As Decimal, ByVal aShouldLoadValueListForContextDetails As Boolean) _
        As IQueryable(Of ContextKeyDTO) Implements IContext.GetContextDetails

        Dim lContextDetailList As List(Of ContextKeyDTO)

        ' The filter runs in the provider. Materialising into a List keeps the DTO instances
        ' stable, so FillValueList can fill them in place.
        lContextDetailList = Session.Context.RndvContextDetails.Where(
            Function(lRndvContextDetails) lRndvContextDetails.CONTEXT = aContextId).Select(CustomMapper.RndvContextDetails_DtoCompiled).ToList
        If (aShouldLoadValueListForContextDetails) Then
            FillValueList(lContextDetailList.AsQueryable)
        End If

        Return lContextDetailList.AsQueryable

    End Function

    Private Sub FillValueList(ByVal aContextDetails As IEnumerable(Of ContextKeyDTO))

        'Every contextdetail may have its custom ValueList
        For Each lKey In aContextDetails
            'It is a SU with ValueList
            If lKey.KeyType = 1 Then
                ' SingleOrDefault throws when more than one active attribute matches. When none
                ' matches, a BusinessException with a translated message stops the whole fill.
                Dim lAu As RndvAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lKey.Key AndAlso x.ACTIVE = NullableBool.True)
                If lAu Is Nothing Then
                    Throw New BusinessException(String.Format(GetTranslatedException("AttributeNotFound")))
                End If
                lKey.ValueList = TryGetValueList(lAu.AU, lAu.VERSION, lAu.VALUE_LIST_TP)?.ToList()
            ElseIf lKey.KeyType = 0 Then 'it is a state
                Dim lValueList As New List(Of String)
                ' Every list starts with a single-space entry, the same as TryGetValueList and the
                ' blank context above.
                lValueList.Add(" ")
                lValueList.AddRange(Session.Context.RndvSt.Where(Function(lSt) lSt.SHORT_DESC IsNot Nothing AndAlso lSt.ACTIVE = NullableBool.True).Select(Function(lSt) lSt.SHORT_DESC).Distinct().ToList())
                lKey.ValueList = lValueList
            ElseIf lKey.KeyType = 2 Then 'it is a Location
                Dim lValueList As New List(Of String)
                lValueList.Add(" ")
                ' Lists the distinct short descriptions of every location whose type equals the
                ' key.
                lValueList.AddRange(Session.Context.RndvLo.Where(Function(lLo) lLo.LO_TYPE = lKey.Key).Select(Function(lLo) lLo.SHORT_DESC).Distinct().ToList())
                lKey.ValueList = lValueList
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns a new list each call, starting with " ". Value list types other than List and SQL
    ''' return just that blank entry.
    ''' </summary>
    Private Function TryGetValueList(ByVal aAttributeId As Decimal, ByVal aVersion As Decimal, ByVal aValueListType As ValueListType) As IEnumerable(Of String)

        Dim lList As List(Of String) = New List(Of String)
        lList.Add(" ")

        ' Embedded Valuelist
        If aValueListType = ValueListType.List Then

            ' Embedded values are read for the given attribute version only.
            lList.AddRange(Session.Context.RndvAuList.Where(Function(lAuLiSt) lAuLiSt.AU = aAttributeId AndAlso lAuLiSt.VERSION = aVersion).Select(Function(lAuLiSt) lAuLiSt.VALUE).ToList())
            ' SQL Valuelist
        ElseIf aValueListType = ValueListType.SQL Then

            Dim lAuSql As RndvAuSql = Session.Context.RndvAuSql.Find(aAttributeId, aVersion)

            ' A SqlException from the stored query is logged as a warning, and the caller gets the
            ' blank-only list. Other exceptions propagate.
            Try
                lList.AddRange(SqlQueryMethods.ExecuteQuery(lAuSql.SQLTEXT.ToString()))
            Catch e As SqlClient.SqlException
                Log.Warn("Value list not valid!", e)
            End Try

        End If

        Return lList

    End Function

    Private mSqlQueryMethods As SqlQueryMethods
    ''' <summary>
    ''' Created on first use with this object's session, then reused for the object's lifetime.
    ''' Access is not synchronised.
    ''' </summary>
    Private ReadOnly Property SqlQueryMethods As SqlQueryMethods
        Get
            If (mSqlQueryMethods Is Nothing) Then
                mSqlQueryMethods = New SqlQueryMethods(Session)
            End If
            Return mSqlQueryMethods
        End Get

    End Property

End Class

End Namespace
