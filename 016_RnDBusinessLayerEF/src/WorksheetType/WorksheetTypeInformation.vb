' Holds a worksheet type id and a requested version, and resolves the version actually in effect
' the first time WorksheetTypeVersion is read. The constructor rejects zero for either value.
' WorksheetType returns the id unchanged, while WorksheetTypeVersion asks
' VersionValidator.GetActiveVersion for RndvWt and caches the answer.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.WorksheetType
Imports System.ServiceModel
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace WorksheetType

  Public Class WorksheetTypeInformation
    Inherits SessionObject
    Implements IWorksheetTypeInformation


    Private mWorksheetType As Decimal
    Private mWorksheetTypeVersion As Decimal

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aWorksheetType As Decimal, ByVal aWorksheetTypeVersion As Decimal)
      MyBase.New(aSession)
      ' Zero counts as an unset value, so both arguments must be non-zero before any state is
      ' stored.
      If aWorksheetType = 0 Then
        Throw New ArgumentException("Value not set.", "aWorksheetType")
      End If
      If aWorksheetTypeVersion = 0 Then
        Throw New ArgumentException("Value not set.", "aWorksheetTypeVersion")
      End If
      mWorksheetType = aWorksheetType
      mWorksheetTypeVersion = aWorksheetTypeVersion
    End Sub


    Public ReadOnly Property WorksheetType As Decimal Implements IWorksheetTypeInformation.WorksheetType
      Get
        Return mWorksheetType
      End Get
    End Property


    Private mValidatedWorksheetTypeVersion As Decimal
    Public ReadOnly Property WorksheetTypeVersion As Decimal Implements IWorksheetTypeInformation.WorksheetTypeVersion
      Get
        ' Zero also marks "not yet resolved", so the lookup runs once per instance. If the lookup
        ' itself returns zero, it runs again on the next read.
        If mValidatedWorksheetTypeVersion = 0 Then
          mValidatedWorksheetTypeVersion = VersionValidator.GetActiveVersion(Of RndvWt)(mWorksheetType, mWorksheetTypeVersion)
        End If
        Return mValidatedWorksheetTypeVersion
      End Get
    End Property

  End Class

End Namespace
