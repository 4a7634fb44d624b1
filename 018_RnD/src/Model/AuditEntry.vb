Imports System.ComponentModel
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model

''' <summary>
''' The classes within the Zenronex Customer Data Layer
''' </summary>
Namespace Model
    ''' <summary>
    ''' An audit entry within the customer data layer
    ''' </summary>
    Public Class AuditEntry
        Inherits BaseCustomisationObject(Of HistoryDTO)
        Implements IAuditEntry

        ''' <summary>
        ''' Construct a new audit entry
        ''' </summary>
        ''' <param name="api">The extended through which the object was created</param>
        Public Sub New(historyDTO As HistoryDTO, api As IAPI, aParentInstance As IStandardCustomizationObject)
            MyBase.New(historyDTO, api)
            ' The parent is fixed here and has no setter, so an entry stays attached to the object
            ' it was created for.
            _mParentInstance = aParentInstance
        End Sub

        ''' <summary>
        ''' Get the parent instance
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IAuditEntry.ParentInstance
            Get
                Return _mParentInstance
            End Get
        End Property
        ''' <summary>
        ''' Browsable(False) hides this from property grids. The other properties appear there under
        ''' General with their own display names.
        ''' </summary>
        Private ReadOnly _mParentInstance As IStandardCustomizationObject

        ''' <summary>
        ''' Get or set the short description of the action that was performed that triggered this audit entry
        ''' </summary>
        <Category("General"), DisplayName("What"), Description("A short description of the action that was performed that triggered this audit entry")>
        Public Property What As String Implements IAuditEntry.What
            Get
                Return InternalDTO.What
            End Get
            Set(value As String)
                ' Setters alter only the in-memory DTO. CommitChanges does nothing, so edits raise
                ' notifications but are never saved. The comparison is case-sensitive, and Nothing
                ' versus an empty string counts as a change.
                If String.Compare(value, InternalDTO.What) <> 0 Then
                    InternalDTO.What = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the description of the action that was performed that triggered this audit entry
        ''' </summary>
        <Category("General"), DisplayName("What Description"), Description("A description of the action that was performed that triggered this audit entry")>
        Public Property WhatDescription As String Implements IAuditEntry.WhatDescription
            Get
                Return InternalDTO.WhatDescription
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.WhatDescription) <> 0 Then
                    InternalDTO.WhatDescription = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the date and time at which the action that triggered this operation was logged
        ''' </summary>
        <Category("General"), DisplayName("Log Date"), Description("The date and time at which the action that triggered this operation was logged")>
        Public Property LogDate As DateTimeOffset Implements IAuditEntry.LogDate
            Get
                Return InternalDTO.LogDate
            End Get
            Set(value As DateTimeOffset)
                ' DateTimeOffset.Compare uses the UTC instant, so 10:00 +02:00 and 08:00 +00:00
                ' compare equal. Such an assignment keeps the old offset and raises nothing.
                If DateTimeOffset.Compare(value, InternalDTO.LogDate) <> 0 Then
                    InternalDTO.LogDate = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set EMPLOYEES.UID(aka actor/user id) of the logged in user who triggers this operation
        ''' </summary>
        <Category("General"), DisplayName("Who Uid"), Description("EMPLOYEES.UID of the logged in user who triggers this operation")>
        Public Property Who As Decimal Implements IAuditEntry.Who
            Get
                Return InternalDTO.Who
            End Get
            Set(value As Decimal)
                ' Decimal comparison ignores scale: 42.0 equals 42, so assigning 42.0 over 42
                ' neither updates the DTO nor notifies.
                If value <> InternalDTO.Who Then
                    InternalDTO.Who = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set EMPLOYEES.DISPLAY_NAME - The login name of the logged in user who triggers this operation
        ''' </summary>
        <Category("General"), DisplayName("Who"), Description("The login name of the logged in user who triggers this operation ")>
        Public Property WhoDescription As String Implements IAuditEntry.WhoDescription
            Get
                Return InternalDTO.WhoDescription
            End Get
            Set(value As String)
                ' This setter shares the string rule of What, and Who and WhoDescription are set
                ' independently, so nothing keeps the two in step.
                If String.Compare(value, InternalDTO.WhoDescription) <> 0 Then
                    InternalDTO.WhoDescription = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the description of the reason for the action that was performed, aimed at change management tracking purposes.
        ''' </summary>
        <Category("General"), DisplayName("Why"), Description("The description of the reason for the action that was performed, aimed at change management tracking purposes")>
        Public Property Why As String Implements IAuditEntry.Why
            Get
                Return InternalDTO.Why
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.Why) <> 0 Then
                    InternalDTO.Why = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' This method should not have a functional implementation, since it is never modifiable
        ''' </summary>
        Friend Overrides Sub CommitChanges()
        End Sub
    End Class

End Namespace
