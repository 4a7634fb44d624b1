' Returns study headers as a filtered, ordered and paged result by passing the request to a
' DynamicQueryHelper built from the session given to the constructor. The helper is created on
' first use and reused for later calls on the same instance.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Study
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports RnD.Common.Enums

Namespace Study
Public Class Studies
    Inherits Base.SessionObject
    Implements IStudies

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As ODataWrapper(Of StudyFullDTO) Implements IStudies.GetHeaders
        ' Queries the RndvSd set and maps each row to StudyFullDTO through
        ' CustomMapper.RndvSd_FullDto. The remaining arguments are passed as Nothing or False.
        Return DynamicQueryHelper.GetHeaders(Of RndvSd, StudyFullDTO)(aTaskFilters, CustomMapper.RndvSd_FullDto, aOrderBy, aSkip, aTake, Nothing, False, Nothing, Nothing)
    End Function

    Public Function GetstudiesFull() As IQueryable(Of StudyFullDTO) Implements IStudies.GetstudiesFull
        Return Nothing
    End Function

    Public Function GetStudiesHeader() As IQueryable(Of StudyHeaderDTO) Implements IStudies.GetStudiesHeader
        Return Nothing
    End Function

    Private ReadOnly Property DynamicQueryHelper() As DynamicQueryHelper
        Get
            ' Because the helper is created lazily, none exists until GetHeaders first runs.
            If mDynamicQuery Is Nothing Then
                mDynamicQuery = New DynamicQueryHelper(Me.Session)
            End If
            Return mDynamicQuery
        End Get
    End Property
    Private mDynamicQuery As DynamicQueryHelper

End Class
End Namespace
