' Carries training template details; the ID required by IHasId is stored in a private backing
' field.
Imports RnD.Common.Interfaces

Namespace Model

Public Class TrainingTemplateDetailsDTO
    Inherits BaseDTO
    Implements IHasId

    ''' <summary>
    ''' Reading or writing ID goes straight to _TrainingID, with no checks.
    ''' </summary>
    Public Property ID As Decimal? Implements IHasId.ID
        Get
            Return _TrainingID
        End Get
        Set(value As Decimal?)
            _TrainingID = value
        End Set
    End Property

    Public Property TrainingVersion As Decimal?
    Public Property ValidityInDays As Decimal?
    Public Property ReplanBeforeExpiration As Decimal?

    Private _TrainingID As Decimal?
End Class
End Namespace
