' Carries the data handed to customization code for one event: the customization object, the event
' data and an optional status transition. The object and event are fixed at construction. The
' transition values start as Nothing and are filled only through SetTransitionStatus.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class CustomContext
        Implements IExtendedCustomContext
        Private ReadOnly mCustomizationObject As ICustomizationObject
        Private ReadOnly mEventData As IEventData
        Private mSsFrom As Decimal?
        Private mSsTo As Decimal?

        Sub New(aCustomizationObject As ICustomizationObject, aEventData As IEventData)
            mCustomizationObject = aCustomizationObject
            mEventData = aEventData
        End Sub

        Public ReadOnly Property Entity As ICustomizationObject Implements IExtendedCustomContext.Entity
            Get
                Return mCustomizationObject
            End Get
        End Property

        Public ReadOnly Property [Event] As IEventData Implements IExtendedCustomContext.[Event]
            Get
                Return mEventData
            End Get
        End Property

        Public ReadOnly Property SS_FROM As Decimal? Implements IExtendedCustomContext.SS_FROM
            Get
                Return mSsFrom
            End Get
        End Property

        Public ReadOnly Property SS_TO As Decimal? Implements IExtendedCustomContext.SS_TO
            Get
                Return mSsTo
            End Get
        End Property

        ''' <summary>
        ''' Sets both ends together, so after the first call SS_FROM and SS_TO both have values; a
        ''' later call overwrites them.
        ''' </summary>
        Public Sub SetTransitionStatus(aSsFrom As Decimal, aSsTo As Decimal) Implements Global.RnD.Model.IExtendedCustomContext.SetTransitionStatus
            mSsFrom = aSsFrom
            mSsTo = aSsTo
        End Sub
    End Class
End Namespace
