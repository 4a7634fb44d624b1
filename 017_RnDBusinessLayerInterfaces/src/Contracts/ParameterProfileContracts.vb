Imports RnD.BusinessLayer.Interfaces.Parameter
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    ''' <summary>
    ''' A parameter profile is addressed by id and version plus a context and five string keys.
    ''' Every member here takes that same set.
    ''' </summary>
    Public MustInherit Class ParameterProfileContracts
        Implements IParameterProfile

        ''' <summary>
        ''' Id and version are required Decimals here, unlike the nullable ones on the other
        ''' members; aOverruleValues is optional and is False when a caller leaves it out.
        ''' </summary>
        <OperationContract()>
        Public Function GetFull(aParameterProfileId As Decimal, aParameterVersion As Decimal, context As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String, Optional aOverruleValues As Boolean = False) As ParameterProfileFullDTO Implements IParameterProfile.GetFull
            ' Every body in this class throws NotSupportedException, so a direct call fails at
            ' once and the members only hold attributes.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes no arguments, so no id, version, context or keys reach this operation, despite the
        ''' class summary.
        ''' </summary>
        <OperationContract()>
        Public Function CreateParameterProfile() As ParameterProfileFullDTO Implements IParameterProfile.CreateParameterProfile
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes the same values as GetFull, but the nullable version comes last, after the five
        ''' keys, rather than second; callers passing by position must follow this order.
        ''' </summary>
        <OperationContract()>
        Public Function CreateNewVersion(aId As Decimal?, aContext As Decimal, akey1 As String, akey2 As String, akey3 As String, akey4 As String, akey5 As String, aVersion As Decimal?) As ParameterProfileFullDTO Implements IParameterProfile.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The caller sends no version here; only the nullable id, the context and the five keys
        ''' are passed.
        ''' </summary>
        <OperationContract()>
        Public Function GetEditableVersion(aId As Decimal?, aContext As Decimal, akey1 As String, akey2 As String, akey3 As String, akey4 As String, akey5 As String) As ParameterProfileFullDTO Implements IParameterProfile.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
