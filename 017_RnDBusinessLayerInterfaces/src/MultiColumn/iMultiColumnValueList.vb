Imports RnD.BusinessLayer.Interfaces.Model

Namespace MultiColumn
    ''' <summary>
    ''' Value list queries driven either by a helper DTO or by SQL text.
    ''' </summary>
    Public Interface IMultiColumnValueList

#Region "Methods"

        ''' <summary>
        ''' Gets filtered list
        ''' </summary>
        ''' <param name="apostData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFilteredValueList(apostData As MultiColumnHelperDTO) As MultiColumnValueListDTO

        ''' <summary>
        ''' Overload that takes SQL text directly instead of the helper DTO.
        ''' </summary>
        Function GetFilteredValueListMetadata(aSql As String) As MultiColumnValueListDTO

        ''' <summary>
        ''' Gets filtered list
        ''' </summary>
        ''' <param name="aPostData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFilteredValueListMetadata(aPostData As MultiColumnHelperDTO) As MultiColumnValueListDTO

#End Region

    End Interface
End Namespace
