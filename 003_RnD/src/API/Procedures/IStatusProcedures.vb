Namespace API.Procedures
  ''' <summary>
  ''' One short description can map to several status IDs, hence the list result.
  ''' </summary>
  Public Interface IStatusProcedures
    ''' <summary>
    ''' Method that gets the status id  for an org level item based on status short description in each language
    ''' </summary>
    ''' <param name="aStatusShortDescription"></param>
    ''' <returns>List of status IDs</returns>
    Function GetStatusID(ByVal aStatusShortDescription As String) As List(Of Decimal)
  End Interface
End Namespace
