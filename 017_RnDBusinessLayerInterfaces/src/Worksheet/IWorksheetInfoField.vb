Namespace Worksheet
    ''' <summary>
    ''' Info fields of a worksheet's info cards.
    ''' </summary>
    Public Interface IWorksheetInfoField

        Sub UpdateInfoFields(aNewInfoFields As IEnumerable(Of InfoFieldDTO), aOldInfoFields As IEnumerable(Of InfoFieldDTO))
        Function GetLazy(aWorksheetId As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

    End Interface
End Namespace
