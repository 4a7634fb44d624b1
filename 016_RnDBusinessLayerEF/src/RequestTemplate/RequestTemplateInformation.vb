' Holds a request template id and version for a session and exposes them through
' IRequestTemplateInformation. The constructor only checks and stores the two numbers. The version
' is worked out on each read of RequestTemplateVersion: a negative stored version goes to the
' version validator for the active one, while any other version is read back from the session's
' context.
Imports LorriVio.Logger

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF

Namespace RequestTemplate

    Public Class RequestTemplateInformation
        Inherits SessionObject

        Implements IRequestTemplateInformation

        Public Sub New(aSession As ISession(Of RnDConnection), aRequestTemplate As Decimal, aRequestTemplateVersion As Decimal)

            MyBase.New(aSession)
            ' Comparing a Decimal with Nothing compares it with zero, so only 0 is rejected here;
            ' a negative version such as -1 passes and is resolved later.
            If (aRequestTemplate = Nothing) Then
                Throw New ArgumentException("Value not set.", "aRequestTemplate")
            End If
            If (aRequestTemplateVersion = Nothing) Then
                Throw New ArgumentException("Value not set.", "aRequestTemplateVersion")
            End If
            mRequestTemplate = aRequestTemplate
            mRequestTemplateVersion = aRequestTemplateVersion

        End Sub

#Region "IRequestTemplateInformation"

        ReadOnly Property RequestTemplate As Decimal Implements IRequestTemplateInformation.RequestTemplate
            Get
                Return mRequestTemplate
            End Get
        End Property

        ReadOnly Property RequestTemplateVersion As Decimal Implements IRequestTemplateInformation.RequestTemplateVersion
            Get

                ' A negative version is resolved on every read, never cached. If the lookup
                ' throws, the error is logged and -1 is returned, which callers (AssignSamples,
                ' the API's CreateSamplingDetails) take as no active version.
                If (mRequestTemplateVersion < 0) Then
                    Try
                        ' The template id and the stored negative version are passed to the
                        ' validator, and the result only replaces the field's last value.
                        mValidatedRequestTemplateVersion = VersionValidator.GetActiveVersion(Of RequestTemplateRecord)(Me.RequestTemplate, mRequestTemplateVersion)

                    Catch ex As Exception

                        Log.ErrorFormat("Request Type {0} has no active version!", Me.RequestTemplate)
                        mValidatedRequestTemplateVersion = -1
                    End Try
                Else
                    ' A non-negative version is looked up by its template and version keys, and
                    ' the stored record's VERSION is returned, so each read queries the context.
                    mValidatedRequestTemplateVersion = Me.Session.Context.RndvRt.Find(mRequestTemplate, mRequestTemplateVersion).VERSION
                End If
                Return mValidatedRequestTemplateVersion
            End Get
        End Property

#End Region

#Region "Non-Public properties"

        Private Shared Log As ILog = LogManager.GetLogger(GetType(RequestTemplateInformation))

        Private mRequestTemplate As Decimal

        Private mRequestTemplateVersion As Decimal
        ''' <summary>
        ''' Holds only the most recently resolved version, starting at -1.
        ''' </summary>
        Private mValidatedRequestTemplateVersion As Decimal = -1

#End Region

    End Class

End Namespace
