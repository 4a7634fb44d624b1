' Describes a contact person, on top of the life-cycle and attribute contracts. It has settable
' name parts, e-mail, title, function, phone and company fields, along with a read-only FullName
' and a read-only attribute collection.
Imports System.Collections.Generic

Namespace Model

    Public Interface IContact
        Inherits RnD.Model.IStandardCustomizationObject
        Inherits RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle
        Inherits Model.BaseTypes.IHasAttributes


        Property ID() As Decimal
        Property FirstName() As String
        Property MiddleName() As String
        Property LastName() As String
        ''' <summary>
        ''' FullName cannot be assigned; callers set FirstName, MiddleName and LastName instead.
        ''' </summary>
        ReadOnly Property FullName() As String
        Property PrimaryEmail() As String
        Property Title() As String
        Property FunctionName() As String
        ''' <summary>
        ''' Company is a nullable Decimal, a reference by number rather than an object.
        ''' </summary>
        Property Company() As Nullable(Of Decimal)
        Property PhoneNumber() As String
        Property ApplicationUser() As Common.Enums.NullableBool

        ReadOnly Property LogHistory() As Common.Enums.NullableBool

        ReadOnly Property Attributes() As IReadOnlyCollection(Of RnD.Model.IAttribute)

    End Interface

End Namespace
