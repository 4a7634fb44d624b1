' Lazily builds the helper objects a document uses for access rights, attributes, time zones,
' dynamic queries and history, each tied to the document's Session. Each property creates its
' helper on first read and stores it in a backing field. Later reads return that same instance, so
' every helper stays bound to the Session that was current when it was first requested.
Imports System.Data.Entity, System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.Common.[Interface]
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Concurrency
Imports RnD.BusinessLayer.EF.Formulas
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Metadata
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Helpers
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces
Imports AF = RnD.BusinessLayer.Interfaces.Model.AssignedFunction
Imports RnD.BusinessLayer.EF.Constants

Namespace Documents
Partial Public Class Document
    Inherits BusinessObject
    Implements IDocument

#Region "Properties"

    ''' <summary>
    ''' Stays Nothing until AccessRights is first read, so documents that never check rights skip
    ''' building the helper.
    ''' </summary>
    Private mDocumentAccessRights As DocumentAccessRights
    Private ReadOnly Property AccessRights As DocumentAccessRights
        Get
            ' Checking for Nothing before constructing ensures one instance per document;
            ' reassigning the field would drop any state the helper holds.
            If mDocumentAccessRights Is Nothing Then
                mDocumentAccessRights = New DocumentAccessRights(Session)
            End If
            Return mDocumentAccessRights
        End Get
    End Property

    Private mDocumentAttributes As DocumentAttributes
    Private ReadOnly Property Attributes As DocumentAttributes
        Get
            If mDocumentAttributes Is Nothing Then
                mDocumentAttributes = New DocumentAttributes(Session)
            End If
            Return mDocumentAttributes
        End Get
    End Property

    ''' <summary>
    ''' The full name picks this layer's TimeZone type over System.TimeZone, which the implicit
    ''' System import would otherwise make ambiguous.
    ''' </summary>
    Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            If mDynamicQuery Is Nothing Then
                mDynamicQuery = New DynamicQueryHelper(Session)
            End If
            Return mDynamicQuery
        End Get
    End Property

    ''' <summary>
    ''' Public, unlike its siblings, so outside callers share the document's cached History instance
    ''' instead of making their own.
    ''' </summary>
    Public ReadOnly Property HistoryObject As RnD.BusinessLayer.EF.History.History
        Get
            If mHistory Is Nothing Then
                mHistory = New RnD.BusinessLayer.EF.History.History(Session)
            End If
            Return mHistory
        End Get
    End Property

    ''' <summary>
    ''' Cached apart from HistoryObject, so the two history helpers are distinct objects built
    ''' independently.
    ''' </summary>
    Private ReadOnly Property HistoryManagerObject As HistoryManager
        Get
            If mHistoryManager Is Nothing Then
                mHistoryManager = New HistoryManager(Session)
            End If
            Return mHistoryManager
        End Get
    End Property

#End Region

End Class

End Namespace
