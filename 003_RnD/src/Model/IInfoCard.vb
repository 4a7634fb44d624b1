' Describes an info card that sits under a parent object and holds a read-only collection of
' IInfoField items. It is located by ID and node number and by the parent's ID and version. It has
' settable display texts, window size, execution dates and visibility flags. It inherits the
' parent, life-cycle, root ID, sync, translation, export and attribute contracts.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IInfoCard
        Inherits ICustomizationObjectWithParent
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits IStandardCustomizationObject
        Inherits BaseTypes.IRootId
        Inherits BaseTypes.ISynchronizable
        Inherits BaseTypes.ICustomizationObjectWithTranslations
        Inherits BaseTypes.ICustomizationExportableObject
        Inherits BaseTypes.IHasAttributes


        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property ShortDescription As String
        ReadOnly Property NodeNumber As Nullable(Of Decimal)

        ''' <summary>
        ''' ParentId and ParentVersion name the owner by value, alongside the ParentInstance object
        ''' inherited from ICustomizationObjectWithParent.
        ''' </summary>
        ReadOnly Property ParentId As Nullable(Of Decimal)
        ReadOnly Property ParentVersion As Nullable(Of Decimal)
        ReadOnly Property InfoProfileVersion As Nullable(Of Decimal)


        ReadOnly Property AccessRight As Common.Enums.AccessRight


        Property Description As String
        Property DisplayTitle As String
        ''' <summary>
        ''' Window size is given as two non-nullable Decimals, so a card always reports a size.
        ''' </summary>
        Property WindowSizeX As Decimal
        Property WindowSizeY As Decimal
        Property ExecutionStartDate As Nullable(Of DateTimeOffset)
        Property ExecutionEndDate As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' StepStatus is read-only, while the execution dates next to it can be set.
        ''' </summary>
        ReadOnly Property StepStatus As Nullable(Of Decimal)
        ''' <summary>
        ''' IsProtected and IsHidden use ThreeState, while IsManuallyAdded and LogHistory use
        ''' NullableBool.
        ''' </summary>
        Property IsProtected As Common.Enums.ThreeState
        Property IsHidden As Common.Enums.ThreeState
        Property IsManuallyAdded As Common.Enums.NullableBool
        Property InfoCardClass As String
        Property LogHistory As Common.Enums.NullableBool


        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

        ReadOnly Property InfoFields As IReadOnlyCollection(Of IInfoField)

    End Interface

End Namespace
