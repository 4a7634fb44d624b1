' Represents a sample as reached through one worksheet link: the link's sample goes to the Sample
' base, and the link itself is kept to reach its worksheet. Worksheet is built on first access
' from the link's worksheet, and Worksheets overrides the base to return a cached one-element list
' holding that worksheet.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.EventManager.Utils
Imports System.Data.Services
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.EventManager.Configuration
Imports RnD.Customizations.Interfaces
Imports RnD.Common
Imports ptr = RnD.EventManager.ParameterNameResolver

Namespace DomainModel

    Public Class WorksheetSample
        Inherits Sample

        Private mWorksheet As Worksheet
        Private ReadOnly mWorksheetSample As RndvWsSc

        Public Sub New(aSession As ISession(Of RnDConnection), aWorksheetSample As RndvWsSc)
            MyBase.New(aSession, aWorksheetSample.RndvSc)
            mWorksheetSample = aWorksheetSample
        End Sub

        Public ReadOnly Property Worksheet() As Worksheet
            Get
                If mWorksheet Is Nothing Then
                    mWorksheet = New Worksheet(Session, mWorksheetSample.RndvWs)
                End If

                Return mWorksheet
            End Get
        End Property

        Private mWorksheets As List(Of Worksheet)
        Public Overrides ReadOnly Property Worksheets() As List(Of Worksheet)
            Get
                If mWorksheets Is Nothing Then
                    mWorksheets = New List(Of Worksheet)()
                    ' Adding through the Worksheet property puts the same cached Worksheet
                    ' instance in the list as the property returns.
                    mWorksheets.Add(Worksheet)
                End If
                Return mWorksheets
            End Get
        End Property

    End Class

End Namespace
