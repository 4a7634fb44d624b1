Namespace Model.Interfaces
    ''' <summary>
    ''' When a DTO suports a OrderNumber column, implement IDTOWithSequenceAndOrderNumber;
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IDTOWithSequenceAndOrderNumber
        Inherits IDTOWithSequence

#Region "Properties"
        ''' <summary>
        ''' OrderNumber is nullable, so a DTO may have a sequence without an order number.
        ''' </summary>
        Property OrderNumber() As Decimal?
#End Region

    End Interface
End Namespace
