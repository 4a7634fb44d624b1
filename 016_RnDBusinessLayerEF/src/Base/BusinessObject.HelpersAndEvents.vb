' Gives each business object its session-bound helpers and its way of recording events. The
' layout, multi-language, id sequence, value formatting and event building helpers are made from
' the session on first read and then kept for the life of the instance. The custom function
' resolver is instead read from the session every time. The event helpers build an event through
' the cached EventFactory and pass it, with the session, to the session's event tree, either
' through Insert or through its new-transaction insert. A date check compares an effective date
' with an install date held by the session.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Model

Namespace Base

    Partial Public Class BusinessObject
        Inherits SessionObject

#Region "Property fields"

        ''' <summary>
        ''' Backing fields of the lazy properties below; each stays Nothing until its property is
        ''' first read, so a business object that never uses a helper never creates it.
        ''' </summary>
        Private mLayout As Layout.Layout
        Private mMultiLanguage As MultiLanguage.MultiLanguage
        Private mIdSequenceGenerator As Common.IdSequenceGenerator
        Private mValueFormatter As Common.ValueFormatter
        Private mEventFactory As Utilities.EventFactory

#End Region

#Region "Default constructor"

        ''' <summary>
        ''' The session is kept by SessionObject, and every helper below is built from that same
        ''' session.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Property methods"

        Friend ReadOnly Property Layout As Layout.Layout
            Get
                If mLayout Is Nothing Then
                    mLayout = New Layout.Layout(Session)
                End If

                Return mLayout
            End Get
        End Property

        Friend ReadOnly Property MultiLanguage As MultiLanguage.MultiLanguage
            Get
                If mMultiLanguage Is Nothing Then
                    mMultiLanguage = New MultiLanguage.MultiLanguage(Session)
                End If

                Return mMultiLanguage
            End Get
        End Property

        Friend ReadOnly Property SequenceGenerator As Common.IdSequenceGenerator
            Get
                If mIdSequenceGenerator Is Nothing Then
                    mIdSequenceGenerator = New Common.IdSequenceGenerator(Session)
                End If

                Return mIdSequenceGenerator
            End Get
        End Property

        ''' <summary>
        ''' Not cached: each read returns whatever resolver the session holds at that moment.
        ''' </summary>
        Friend ReadOnly Property CustomFunctionResolver As RnD.BusinessLayer.Interfaces.CustomFunctions.ICustomFunctionResolver
            Get
                Return Session.CustomFunctionResolver
            End Get
        End Property

        Public ReadOnly Property ValueFormatter As Common.ValueFormatter
            Get
                If mValueFormatter Is Nothing Then
                    mValueFormatter = New Common.ValueFormatter(Session)
                End If

                Return mValueFormatter
            End Get
        End Property

        Public ReadOnly Property EventFactory As Utilities.EventFactory
            Get
                If mEventFactory Is Nothing Then
                    mEventFactory = New Utilities.EventFactory(Session)
                End If
                Return mEventFactory
            End Get
        End Property

        ''' <summary>
        ''' The decimal id is turned into text with ToString before it reaches the factory, so the
        ''' event carries the id as a string; the details array is passed through unchanged.
        ''' </summary>
        Friend Sub InsertEvent(aPrimaryKey As List(Of PrimaryKey), aObjectType As ObjectType, aObjectId As Decimal, aEventType As EventType, ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object))
            Session.EventTree.Insert(Session, EventFactory.Create(aPrimaryKey, aObjectType, aObjectId.ToString, aEventType, aEventDetails))
        End Sub

        Friend Sub InsertEventInNewTransaction(aPrimaryKey As List(Of PrimaryKey), aObjectType As ObjectType, aObjectId As Decimal,
                                               aEventType As EventType, ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object))
            ' Builds the same event as InsertEvent but hands it to the event tree's
            ' new-transaction insert instead of Insert.
            Session.EventTree.InsertEventInNewTransaction(Session, EventFactory.Create(aPrimaryKey, aObjectType, aObjectId.ToString, aEventType, aEventDetails))
        End Sub

        ''' <summary>
        ''' Checks if the object has been created after adding a record with the fix rendering and well rendering columns
        ''' </summary>
        ''' <returns>Returns True if the object is created after the fix was installed or has no effective date, False otherwise</returns>
        Friend Function IsObjectCreatedAfterFixRendering(effectiveFrom As DateTimeOffset?) As Boolean
            ' Only a strictly later date wins: an effective date equal to the session's install
            ' date returns False. A missing date counts as created after the install date and
            ' returns True.
            If effectiveFrom.HasValue Then
                Return (effectiveFrom.Value > Session.AlignLabelToLeftInstallDateForMeAndIp)
            Else
                Return True
            End If
        End Function

        'Attention, use this method with caution in aspect where events are already add for insert/update/delete
        Protected Sub InsertEvent(aEntity As IEntityWithLifecycle, aEventType As EventType, ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object))
            ' Unlike the overloads above, the factory gets the entity itself instead of a key
            ' list, object type and id.
            Session.EventTree.Insert(Session, EventFactory.Create(aEntity, aEventType, String.Empty, aEventDetails))
        End Sub

#End Region

    End Class

End Namespace
