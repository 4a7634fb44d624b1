' Holds the key of a parameter profile (id, requested version, context and five context keys) and
' works out, on each read, which version of that profile applies. A negative requested version
' asks for the active version, which is resolved through VersionValidator. A non-negative version
' is checked by a key lookup in the session's RndvPp set. Lookup failures are written to the log
' instead of being thrown, so callers must check the returned version themselves.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Common

    Public Class ParameterProfileInformation
        Inherits EF.Base.SessionObject

        Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(ParameterProfileInformation))
        Private mParameterProfile As Decimal
        ''' <summary>
        ''' Returned by ParameterProfileVersion until some lookup succeeds, so a result of -1 means
        ''' no version could be resolved.
        ''' </summary>
        Private mValidatedParameterProfileVersion As Decimal = -1
        Private mParameterProfileVersion As Decimal
        Private mContext As Decimal
        Private mContextKey1 As String
        Private mContextKey2 As String
        Private mContextKey3 As String
        Private mContextKey4 As String
        Private mContextKey5 As String

        ''' <summary>
        ''' Apart from Sequence, all values are fixed here and exposed read-only afterwards.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection), aParameterProfile As Nullable(Of Decimal), aParameterProfileVersion As Nullable(Of Decimal), aContext As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String)
            MyBase.New(aSession)
            mParameterProfile = aParameterProfile
            mParameterProfileVersion = aParameterProfileVersion
            mContext = aContext
            mContextKey1 = aContextKey1
            mContextKey2 = aContextKey2
            mContextKey3 = aContextKey3
            mContextKey4 = aContextKey4
            mContextKey5 = aContextKey5
        End Sub

        Public ReadOnly Property ParameterProfile As Decimal
            Get
                Return mParameterProfile
            End Get
        End Property

        ''' <summary>
        ''' The lookup runs again on every read, so each read costs a database or validator call. A
        ''' failed read returns whatever the last successful read stored, or -1 if there was none.
        ''' Example: a requested version of 3 with a matching row returns 3, while a missing row
        ''' logs an error and returns -1 on a fresh instance.
        ''' </summary>
        Public ReadOnly Property ParameterProfileVersion As Decimal
            Get
                If mParameterProfileVersion < 0 Then
                    Try
                        ' Only BusinessException is caught and logged; any other exception from
                        ' the validator reaches the caller.
                        mValidatedParameterProfileVersion = VersionValidator.GetActiveVersion(Of RndvPp)(ParameterProfile, mParameterProfileVersion, mContext, ContextKey1, ContextKey2, ContextKey3, ContextKey4, ContextKey5)
                    Catch BexEx As RnD.Common.Exceptions.BusinessException
                        Log.[Error]($"Parameter Profile {ParameterProfile} has no active version!")
                    End Try
                Else
                    ' DbSet.Find matches key values by position, so this argument order must
                    ' follow the entity's key order.
                    Dim lParameterProfile As RndvPp = Session.Context.RndvPp.Find(ParameterProfile, mParameterProfileVersion, mContext, ContextKey1, ContextKey2, ContextKey3, ContextKey4, ContextKey5)
                    If lParameterProfile IsNot Nothing Then
                        ' The version stored is the one on the row that was found, not the
                        ' requested value passed in.
                        mValidatedParameterProfileVersion = lParameterProfile.VERSION
                    Else
                        Log.[Error]($"Parameter Profile {ParameterProfile} has no version {mParameterProfileVersion}!")
                    End If
                End If
                Return mValidatedParameterProfileVersion
            End Get
        End Property

        Public ReadOnly Property Context As Decimal
            Get
                Return mContext
            End Get
        End Property

        Public ReadOnly Property ContextKey1 As String
            Get
                Return mContextKey1
            End Get
        End Property

        Public ReadOnly Property ContextKey2 As String
            Get
                Return mContextKey2
            End Get
        End Property

        Public ReadOnly Property ContextKey3 As String
            Get
                Return mContextKey3
            End Get
        End Property

        Public ReadOnly Property ContextKey4 As String
            Get
                Return mContextKey4
            End Get
        End Property

        Public ReadOnly Property ContextKey5 As String
            Get
                Return mContextKey5
            End Get
        End Property

        ''' <summary>
        ''' This is the only member with a public setter, and this class never assigns it, so it
        ''' stays Nothing until a caller sets it.
        ''' </summary>
        Public Property Sequence As Nullable(Of Decimal)

    End Class

End Namespace
