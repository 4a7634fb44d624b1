' Defines the validation results an info field check produces, each able to turn itself into a
' translated, formatted error message. Three abstract bases cover failures on a bill-of-material
' item, a component and a spec set. Each captures the failing property's name and value plus the
' owning row's identity at construction. Their concrete subclasses only pick the message key and,
' for attributes, wrap the attribute's text value. GetErrorMessage fetches the translated template
' for the stored key from the session object and fills its placeholders with String.Format.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Model

Namespace InfoFieldValidator
    ''' <summary>
    ''' Shared by the bill-of-material variants. All state is set once in the constructor and is
    ''' exposed read-only to subclasses.
    ''' </summary>
    Public MustInherit Class BomItemValidationResultBase
        Inherits ValidationResult

        Private _mErrorMessageName As String
        Private _mValue As DecimalStringValuePair
        Private _mNameOfFailedProperty As String
        Private _mBomItemNumber As Decimal
        Private _mBomItemMaterialValue As String


        Protected ReadOnly Property mErrorMessageName As String
            Get
                Return _mErrorMessageName
            End Get
        End Property

        Protected ReadOnly Property mValue As DecimalStringValuePair
            Get
                Return _mValue
            End Get
        End Property

        Protected ReadOnly Property mNameOfFailedProperty As String
            Get
                Return _mNameOfFailedProperty
            End Get
        End Property

        Protected ReadOnly Property mBomItemNumber As Decimal
            Get
                Return _mBomItemNumber
            End Get
        End Property

        Protected ReadOnly Property mBomItemMaterialValue As String
            Get
                Return _mBomItemMaterialValue
            End Get
        End Property

        ''' <summary>
        ''' The item's number and material value are captured here, so later edits to the DTO do not
        ''' change the message. A Nothing aBomItem fails at this point with a
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(aValidationResult As InfoFieldValidationResult, aBomItem As BillOfMaterialItemFullDTO, aNameOfFailedProperty As String, aValue As DecimalStringValuePair, aErrorMessageName As String)
            MyBase.New(aValidationResult)
            _mNameOfFailedProperty = aNameOfFailedProperty
            _mValue = aValue
            _mErrorMessageName = aErrorMessageName
            _mBomItemNumber = aBomItem.ItemNumber
            _mBomItemMaterialValue = aBomItem.ComponentMaterialValue
        End Sub

        <Log>
        Public Overrides Function GetErrorMessage(aExceptionMessageProvider As ISessionObject, aInfoFieldDto As InfoFieldFullDTO) As String
            Dim lValue As String
            ' A decimal goes through string concatenation, which formats with the current culture,
            ' so 1.5 may print as "1,5" under some cultures.
            If mValue.IsDecimal Then
                lValue = "" & mValue.DecimalValue
            Else
                lValue = mValue.StringValue
            End If
            ' The template gets seven arguments in fixed order: {0} info field short description,
            ' {1} display title, {2} material value, {3} item number, {4} failed property name,
            ' {5} value text, {6} validation message. A template using {7} or higher makes
            ' String.Format throw a FormatException.
            Return String.Format(aExceptionMessageProvider.GetTranslatedException(mErrorMessageName), aInfoFieldDto.ShortDescription, aInfoFieldDto.DisplayTitle, mBomItemMaterialValue, mBomItemNumber, mNameOfFailedProperty, lValue, mValidationMessage)
        End Function
    End Class

    Public Class BomItemPropertyValidationResult
        Inherits BomItemValidationResultBase


        ''' <summary>
        ''' The caller's DecimalStringValuePair is kept as given, so the message shows a decimal or
        ''' a string depending on how the caller filled it.
        ''' </summary>
        Public Sub New(aValidationResult As InfoFieldValidationResult, aBomItem As BillOfMaterialItemFullDTO, aNameOfFailedProperty As String, aValue As DecimalStringValuePair)
            MyBase.New(aValidationResult, aBomItem, aNameOfFailedProperty, aValue, "BomItemFieldNotValid")
        End Sub

    End Class

    Public Class BomItemAttributeValidationResult
        Inherits BomItemValidationResultBase

        ''' <summary>
        ''' The attribute's short description takes the place of the property name, and its value is
        ''' wrapped as a pair with only StringValue set. A Nothing attribute throws while the
        ''' arguments are evaluated, before the base constructor runs.
        ''' </summary>
        Public Sub New(aValidationResult As InfoFieldValidationResult, aBomItem As BillOfMaterialItemFullDTO, aAttribute As AttributeDTO)
            MyBase.New(aValidationResult,
                       aBomItem,
                       aAttribute.ShortDescription,
                       New DecimalStringValuePair() With {.StringValue = aAttribute.Value},
                       "BomItemAttributeNotValid")
        End Sub

    End Class


    ''' <summary>
    ''' Unlike the bill-of-material base, the message key has a protected setter, so a subclass may
    ''' change the key after construction. The component is identified only by the name passed in.
    ''' </summary>
    Public MustInherit Class ComponentValidationResult
        Inherits ValidationResult

        Private _mErrorMessageName As String

        Private _mValue As DecimalStringValuePair
        Private _mNameOfFailedProperty As String
        Private _mComponentName As String

        Protected Property mErrorMessageName As String
            Get
                Return _mErrorMessageName
            End Get
            Set(value As String)
                _mErrorMessageName = value
            End Set
        End Property

        Protected ReadOnly Property mValue As DecimalStringValuePair
            Get
                Return _mValue
            End Get
        End Property

        Protected ReadOnly Property mNameOfFailedProperty As String
            Get
                Return _mNameOfFailedProperty
            End Get
        End Property

        Protected ReadOnly Property mComponentName As String
            Get
                Return _mComponentName
            End Get
        End Property

        Public Sub New(aValidationResult As InfoFieldValidationResult, aComponentName As String, aNameOfFailedProperty As String, aValue As DecimalStringValuePair, aErrorMessageName As String)
            MyBase.New(aValidationResult)
            _mNameOfFailedProperty = aNameOfFailedProperty
            _mValue = aValue
            ' Assigned through the property rather than the field, with the same effect, since the
            ' setter only stores the value.
            mErrorMessageName = aErrorMessageName
            _mComponentName = aComponentName
        End Sub

        <Log>
        Public Overrides Function GetErrorMessage(aExceptionMessageProvider As ISessionObject, aInfoFieldDto As InfoFieldFullDTO) As String
            Dim lValue As String
            If mValue.IsDecimal Then
                lValue = "" & mValue.DecimalValue
            Else
                lValue = mValue.StringValue
            End If
            ' Six arguments in fixed order: {0} short description, {1} display title, {2}
            ' component name, {3} failed property name, {4} value text, {5} validation message.
            Return String.Format(aExceptionMessageProvider.GetTranslatedException(mErrorMessageName), aInfoFieldDto.ShortDescription, aInfoFieldDto.DisplayTitle, mComponentName, mNameOfFailedProperty, lValue, mValidationMessage)
        End Function
    End Class

    Public Class ComponentPropertyValidationResult
        Inherits ComponentValidationResult


        Public Sub New(aValidationResult As InfoFieldValidationResult, aComponentName As String, aNameOfFailedProperty As String, aValue As DecimalStringValuePair)
            MyBase.New(aValidationResult, aComponentName, aNameOfFailedProperty, aValue, "ComponentPropertyFieldNotValid")
        End Sub

    End Class

    Public Class ComponentAttributeValidationResult
        Inherits ComponentValidationResult

        Public Sub New(aValidationResult As InfoFieldValidationResult, aComponentName As String, aAttribute As AttributeDTO)
            MyBase.New(aValidationResult,
                       aComponentName,
                       aAttribute.ShortDescription,
                       New DecimalStringValuePair() With {.StringValue = aAttribute.Value},
                       "ComponentAttributeNotValid")
        End Sub

    End Class

    ''' <summary>
    ''' Represents success. The base receives True and an empty message, and no translation lookup
    ''' happens.
    ''' </summary>
    Public Class ValidationPassedValidationResult
        Inherits ValidationResult

        Public Sub New()
            MyBase.New(True, String.Empty)
        End Sub

        <Log>
        Public Overrides Function GetErrorMessage(aExceptionMessageProvider As ISessionObject, aInfoFieldDto As InfoFieldFullDTO) As String
            ' Callers get an empty string rather than Nothing, so they can concatenate or test the
            ' length without a null check.
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Same structure as the component base, with the spec set's short description identifying the
    ''' row instead of a component name.
    ''' </summary>
    Public MustInherit Class SpecSetValidationResult
        Inherits ValidationResult

        Private _mErrorMessageName As String

        Private _mValue As DecimalStringValuePair
        Private _mNameOfFailedProperty As String
        Private _mSpecSetShortDesc As String

        Protected Property mErrorMessageName As String
            Get
                Return _mErrorMessageName
            End Get
            Set(value As String)
                _mErrorMessageName = value
            End Set
        End Property

        Protected ReadOnly Property mValue As DecimalStringValuePair
            Get
                Return _mValue
            End Get
        End Property

        Protected ReadOnly Property mNameOfFailedProperty As String
            Get
                Return _mNameOfFailedProperty
            End Get
        End Property

        Protected ReadOnly Property mSpecSetShortDesc As String
            Get
                Return _mSpecSetShortDesc
            End Get
        End Property

        Public Sub New(aValidationResult As InfoFieldValidationResult, aSpecSetShortDesc As String, aNameOfFailedProperty As String, aValue As DecimalStringValuePair, aErrorMessageName As String)
            MyBase.New(aValidationResult)
            _mNameOfFailedProperty = aNameOfFailedProperty
            _mValue = aValue
            mErrorMessageName = aErrorMessageName
            _mSpecSetShortDesc = aSpecSetShortDesc
        End Sub

        <Log>
        Public Overrides Function GetErrorMessage(aExceptionMessageProvider As ISessionObject, aInfoFieldDto As InfoFieldFullDTO) As String
            Dim lValue As String
            If mValue.IsDecimal Then
                lValue = "" & mValue.DecimalValue
            Else
                lValue = mValue.StringValue
            End If
            ' Argument order matches the component variant, with {2} being the spec set short
            ' description.
            Return String.Format(aExceptionMessageProvider.GetTranslatedException(mErrorMessageName), aInfoFieldDto.ShortDescription, aInfoFieldDto.DisplayTitle, mSpecSetShortDesc, mNameOfFailedProperty, lValue, mValidationMessage)
        End Function
    End Class

    Public Class SpecSetCellValidationResult
        Inherits SpecSetValidationResult

        Public Sub New(aValidationResult As InfoFieldValidationResult, aSpecSetShortDesc As String, aNameOfFailedProperty As String, aValue As DecimalStringValuePair)
            MyBase.New(aValidationResult, aSpecSetShortDesc, aNameOfFailedProperty, aValue, "PPSGCellNotValid")
        End Sub

    End Class

    Public Class SpecSetAttributeCellValidationResult
        Inherits SpecSetValidationResult


        ''' <summary>
        ''' As in the other attribute results, the attribute's short description and string value
        ''' replace the property name and value.
        ''' </summary>
        Public Sub New(aValidationResult As InfoFieldValidationResult, aSpecSetShortDesc As String, aAttribute As AttributeDTO)
            MyBase.New(aValidationResult,
                       aSpecSetShortDesc,
                       aAttribute.ShortDescription,
                       New DecimalStringValuePair() With {.StringValue = aAttribute.Value},
                       "PPSGAttributeCellNotValid")
        End Sub
    End Class

    ''' <summary>
    ''' Carries the info field's earlier value, exposed publicly, unlike the protected state of the
    ''' other results.
    ''' </summary>
    Public Class SimpleInfoFieldValidationResult
        Inherits ValidationResult

        Private _mInfofieldOldValue As String

        Public ReadOnly Property mInfofieldOldValue As String
            Get
                Return _mInfofieldOldValue
            End Get
        End Property

        Public Sub New(aValidationResult As InfoFieldValidationResult, aInfofieldOldValue As String)
            MyBase.New(aValidationResult)
            _mInfofieldOldValue = aInfofieldOldValue
        End Sub

        <Log>
        Public Overrides Function GetErrorMessage(aExceptionMessageProvider As ISessionObject, aInfoFieldDto As InfoFieldFullDTO) As String
            ' Only three arguments are passed: {0} short description, {1} display title, {2} the
            ' stored old value. The base's validation message is not supplied to this template.
            Return String.Format(aExceptionMessageProvider.GetTranslatedException("InfoFieldValueNotValid"), aInfoFieldDto.ShortDescription, aInfoFieldDto.DisplayTitle, mInfofieldOldValue)
        End Function
    End Class
End Namespace
