Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Authorize
Imports RnD.Common.Enums
Imports RnD.Common.Enums.FunctionalAccessRights
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Authorization
    ''' <inheritdoc />
    ''' <summary>
    ''' Authorized class will cover whole authorization logic
    ''' Right now it will cover functional and license authorization
    ''' Topic authorization will be covered with GetTopicCrfa function from
    ''' PLocConfig class that is in Common_Plc module
    ''' </summary>
    Public Class Authorized
        Inherits SessionObject
        Implements IAuthorization

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function CheckAuthorization(ByVal aAplication As APPLIC, ByVal aFeature As FEATURE, ByVal aTopic As TOPIC) As Boolean Implements IAuthorization.CheckAuthorization
            ' The rights rows are matched on these description strings, so changing an enum
            ' description changes which row is found.
            Dim lAplica = aAplication.GetDescription()
            Dim lFeatu = aFeature.GetDescription()
            Dim lTopi = aTopic.GetDescription()

            ' this is updated to show Funktionliche Berechtigung to admin users too
            Dim lAut = Me.Session.Context.RndvMyFaList.SingleOrDefault(Function(t) t.APPLIC = lAplica _
                                      AndAlso t.FEATURE = lFeatu _
                                      AndAlso t.TOPIC = lTopi)

            ' Throws when the rights list has no row for this combination. An absent row is never
            ' read as "denied". The message gets the enum values themselves, not their
            ' descriptions. The view query above uses SingleOrDefault, so duplicate rows for one
            ' combination raise an exception rather than picking one.
            If lAut Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("ApplicationFeatureTopicNull"), aAplication, aFeature, aTopic))
            ' Only NullableBool.True grants access. Every other FA value returns False.
            Return lAut.FA = NullableBool.True
        End Function

        ''' <summary>
        ''' This and the members below pass straight to UserLicenseAuthorization.
        ''' </summary>
        Public Property InSwac() As Boolean Implements IAuthorization.InSwac
            Get
                Return Me.UserLicenseAuthorization.InSwac
            End Get
            Set(ByVal value As Boolean)
                Me.UserLicenseAuthorization.InSwac = value
            End Set
        End Property

        Public Function GetUserLicenseMessage(ByVal aApplication As APPLIC) As String Implements IAuthorization.GetUserLicenseMessage
            Return Me.UserLicenseAuthorization.GetUserLicenseMessage(aApplication)
        End Function

        Public Function TryGrantUserLicense(ByVal aApplication As APPLIC) As Boolean Implements IAuthorization.TryGrantUserLicense
            Return Me.UserLicenseAuthorization.TryGrantUserLicense(aApplication)
        End Function

        Public Function TryGrantUserLicense(ByVal aApplication As APPLIC, ByVal aFeature As FEATURE) As Boolean Implements IAuthorization.TryGrantUserLicense
            Return Me.UserLicenseAuthorization.TryGrantUserLicense(aApplication, aFeature)
        End Function

        Public Sub SendError(ByVal aMessage As String) Implements IAuthorization.SendError
            Me.UserLicenseAuthorization.SendError(aMessage)
        End Sub
    End Class

End Namespace
