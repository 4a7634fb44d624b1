Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Model

Namespace InfoFieldValidator

    ''' <summary>
    ''' Represents the result of the Validation of an InfoField. This class is basically what <see cref="InfoFieldValidationResult"></see> is, but outside of the <see cref="RnD.Common"></see>
    ''' 
    ''' The difference: Exception Message is not created in Common, because Common doesn't have a reference to Interfaces.
    ''' </summary>
    Public MustInherit Class ValidationResult

        ''' <summary>
        ''' Returns an Exception Message, that gets displayed to the User
        ''' </summary>
        ''' <param name="aExceptionMessageProvider">Interface for Selecting the right message for the current Language.</param>
        Public MustOverride Function GetErrorMessage(ByVal aExceptionMessageProvider As ISessionObject, ByVal aInfoFieldDto As InfoFieldFullDTO) As String

        ''' <summary>
        ''' Set only by the constructors and read through IsValid, so a result never changes after
        ''' it is created.
        ''' </summary>
        Protected ReadOnly Property mValidationResult As Boolean

        Protected ReadOnly Property mValidationMessage As String

        ''' <summary>
        ''' Copies the flag and message from the Common result, so that subclasses can build the
        ''' translated text that Common cannot.
        ''' </summary>
        Public Sub New(ByVal aValidationResult As InfoFieldValidationResult)
            mValidationResult = aValidationResult.Valid
            mValidationMessage = aValidationResult.ValidationMessage
        End Sub

        ''' <summary>
        ''' Lets results be built without a Common result, for example a plain passed result.
        ''' </summary>
        Public Sub New(ByVal aResult As Boolean, ByVal aValidationMessage As String)
            mValidationResult = aResult
            mValidationMessage = aValidationMessage
        End Sub

        Public Function IsValid() As Boolean
            Return mValidationResult
        End Function
    End Class
End Namespace
