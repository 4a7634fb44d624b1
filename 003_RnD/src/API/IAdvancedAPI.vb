Imports RnD.Common.Interfaces
Imports RnD.Model.EF


Namespace API
    ''' <summary>
    ''' Adds raw database context access and sequence numbers to IAPI. T must be named explicitly
    ''' because no argument carries it.
    ''' </summary>
    Public Interface IAdvancedAPI
        Inherits IAPI


        ''' <summary>
        ''' Gets the next available sequence number
        ''' </summary>
        ''' <typeparam name="T"> Type that needs to be an entity with sequence number</typeparam>
        ''' <returns>Next available sequence number</returns>
        Function GetSequence(Of T As IHasSequence)() As Decimal

        ''' <summary>
        ''' Acess to the database context
        ''' </summary>
        ReadOnly Property DatabaseContext As RnDConnection

    End Interface
End Namespace
