' Keeps a plate type and a requested version for a session, and on the first read of the version
' resolves it once through VersionValidator against RndvPlt, caching the result.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Units
Imports RnD.Model.EF

Namespace PlateType
    Partial Public Class PlateTypeInformation
        Inherits RnD.BusinessLayer.EF.Base.SessionObject
        Implements RnD.BusinessLayer.Interfaces.IPlateTypeInformation

        Private mPlateType As Decimal
        Private mPlateTypeVersion As Decimal
        ''' <summary>
        ''' Zero means not yet resolved, so a lookup that returns zero is run again on the next
        ''' read.
        ''' </summary>
        Private mValidatedPlateTypeVersion As Decimal

        Public Sub New(aSession As ISession(Of RnDConnection), aPlateType As Decimal, aPlateTypeVersion As Decimal)
            MyBase.New(aSession)

            ' A Decimal compared with Nothing is compared with zero, so a plate type or version of
            ' 0 is rejected.
            If aPlateType = Nothing Then Throw New ArgumentException("Value not set.", "aPlateType")
            If aPlateTypeVersion = Nothing Then Throw New ArgumentException("Value not set.", "aPlateTypeVersion")

            mPlateType = aPlateType
            mPlateTypeVersion = aPlateTypeVersion
        End Sub

        Public ReadOnly Property PlateType As Decimal Implements IPlateTypeInformation.PlateType
            Get
                Return mPlateType
            End Get
        End Property

        Public ReadOnly Property PlateTypeVersion As Decimal Implements IPlateTypeInformation.PlateTypeVersion
            Get
                ' Only the first read calls the validator, passing the stored type and requested
                ' version, and later reads return the cached value.
                If mValidatedPlateTypeVersion = Nothing Then
                    mValidatedPlateTypeVersion = VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvPlt)(mPlateType, mPlateTypeVersion)
                End If

                Return mValidatedPlateTypeVersion
            End Get
        End Property

    End Class
End Namespace
