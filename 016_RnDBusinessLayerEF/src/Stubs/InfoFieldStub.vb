Imports RnD.Common.Utils
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utils.ExpressionHelpers
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Stubs
''' <summary>
''' Stub class 
''' </summary>
Public Class InfoFieldStub
    Implements IBaseStub

#Region "Properties"

    ''' <summary>
    ''' The parent infocard
    ''' </summary>
    Public Property ParentId As Decimal

    ''' <summary>
    ''' Non-nullable, so an unset parent version reads as 0, which cannot be told apart from a real
    ''' 0.
    ''' </summary>
    Public Property ParentVersion As Decimal

    ''' <summary>
    ''' The infocard
    ''' </summary>
    Public Property InfoCard As Decimal

    Public Property InfoCardNodeNumber As Decimal

    ''' <summary>
    ''' The InfoField (version bound)
    ''' </summary>
    Public Property Id As Decimal

    Public Property InfoFieldNodeNumber As Decimal

    ''' <summary>
    ''' Same rule as ParentVersion: a Decimal, so 0 when never assigned.
    ''' </summary>
    Public Property Version As Decimal

    ''' <summary>
    ''' The positionX of the infofield in pixels
    ''' </summary>
    Public Property PositionX As Decimal

    ''' <summary>
    ''' The positionY of the infofield in pixels
    ''' </summary>
    Public Property PositionY As Decimal

    ''' <summary>
    ''' The protected status of the infofield
    ''' </summary>
    Public Property IsProtected As ThreeState

    ''' <summary>
    ''' The rendering of mandatory fields
    ''' </summary>
    Public Property IsMandatory As ThreeState

    ''' <summary>
    ''' The rendering of hidden fields
    ''' </summary>
    Public Property IsHidden As ThreeState

    ''' <summary>
    ''' The displaytitle in the infocard
    ''' </summary>
    Public Property DisplayTitle As String

    ''' <summary>
    ''' The displaylength of the infofield
    ''' </summary>
    Public Property DisplayLength As Decimal

    ''' <summary>
    ''' The type of information you want to display
    ''' </summary>
    Public Property DisplayType As DisplayType

    ''' <summary>
    ''' The displayrows of the infofield
    ''' </summary>
    Public Property DisplayRows As Decimal

    ''' <summary>
    ''' The class
    ''' </summary>
    Public Property InfoFieldClass As String

    ''' <summary>
    ''' Switches the audit trail for the inforfield on/off
    ''' </summary>
    Public Property LogHistory As NullableBool

    ''' <summary>
    ''' The allowmodify of the infofield
    ''' </summary>
    Public Property AllowModify As AllowModify

    ''' <summary>
    ''' The active status of the infofield
    ''' </summary>
    Public Property IsActive As NullableBool

    ''' <summary>
    ''' The lifecycle of the infofield
    ''' </summary>
    Public Property LifeCycle As Decimal?

    ''' <summary>
    ''' Nullable like LifeCycle, so an unset version stays Nothing and is kept apart from a version
    ''' of 0.
    ''' </summary>
    Public Property LifeCycleVersion As Decimal?

    ''' <summary>
    ''' The status of the infofield
    ''' </summary>
    Public Property Status As Decimal?

    ''' <summary>
    ''' The value of the infofield (char values)
    ''' </summary>
    Public Property InfoFieldValue As String

    ''' <summary>
    ''' The value of the infofield (numerical values)
    ''' </summary>
    Public Property InfoFieldValueF As Double?

    ''' <summary>
    ''' Non-nullable enum: if never assigned it holds the enum's zero value rather than an absent
    ''' value.
    ''' </summary>
    Public Property AccessRight As Global.RnD.Common.Enums.AccessRight

    ''' <summary>
    ''' The Short description of the infofielddefinition (used in Modelling link infofield,
    ''' but only if it is a non standard infofield) 
    ''' </summary>
    Public Property ShortDescription As String

    ''' <summary>
    ''' If and how this infofield is used to keep pointers to information elements
    ''' (compound, substance...)
    ''' </summary>
    Public Property LookUpPtrIe As LookUpPtrIE

    ''' <summary>
    ''' Can specify if a comment must be provided when an end user updates this
    ''' infofield.
    ''' </summary>
    Public Property CommentRequired As NullableBool

    ''' <summary>
    ''' A comment that accompanies the value, if CommentRequired is at all true
    ''' </summary>
    Public Property Comment As String

    ''' <summary>
    ''' Valuelist which can be linked to an infofield
    ''' </summary>
    Public Property ValueList As ValueList(Of ValueListBaseDTO)

    ''' <summary>
    ''' The Billofmaterial (material/sample/structure)
    ''' </summary>
    Public Property BillOfMaterial As BillOfMaterialFullDTO

    ''' <summary>
    ''' The Identifier of the infofield
    ''' </summary>
    Public Property Identifier As String

    ''' <summary>
    ''' Friend, so only code in this assembly can create the stub. Nothing is set here: every
    ''' Decimal starts at 0, every Decimal?, Double? and String at Nothing, and every enum property
    ''' at its zero value.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

    End Sub

#End Region

End Class
End Namespace
