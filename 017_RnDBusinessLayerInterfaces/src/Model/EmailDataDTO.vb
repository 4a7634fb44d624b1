Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations

Namespace Model
''' <summary>
''' Outgoing e-mail data. Subject, up to 800 characters, and Body are required. Each recipient list
''' is checked entry by entry by IsListOfEmails, and a list left as Nothing passes.
''' </summary>
Public Class EmailDataDTO
    Inherits BaseDTO

    ''' <summary>
    '''  Message subject
    ''' </summary>
    <Required, MaxLength(800)>
    Public Property Subject As String

    ''' <summary>
    '''  Mail body
    ''' </summary>
    <Required>
    Public Property Body As String

    ''' <summary>
    '''  Mail priority
    ''' </summary>
    Public Property MailPriority As String

    ''' <summary>
    '''  The to list
    ''' </summary>
    <IsListOfEmails>
    Public Property ToContactList As List(Of String)

    ''' <summary>
    '''  The cc list
    ''' </summary>
    <IsListOfEmails>
    Public Property CcContactList As List(Of String)

    ''' <summary>
    '''  The bcc list
    ''' </summary>
    <IsListOfEmails>
    Public Property BccContactList As List(Of String)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Stores the given lists as passed and checks nothing; the attributes are only applied when
    ''' validation runs.
    ''' </summary>
    Public Sub New(subject As String, body As String, mailPriority As String, toContactList As List(Of String), ccContactList As List(Of String), bccContactList As List(Of String))
        Me.Subject = subject
        Me.Body = body
        Me.MailPriority = mailPriority
        Me.ToContactList = toContactList
        Me.CcContactList = ccContactList
        Me.BccContactList = bccContactList
    End Sub

End Class
End Namespace
