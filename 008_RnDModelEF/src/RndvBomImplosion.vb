Imports RnD.Common
Imports RnD.Common.Enums
Imports System.Data.Entity

Public Class RndvBomImplosion
    Inherits BaseEntity
    Implements IEntity, Common.Interfaces.IHasSequence

    ''' <summary>
    ''' Rows are keyed by IMPLOSION_ID together with SEQ. SEQ also serves IHasSequence, so one
    ''' implosion id can hold many rows that SEQ tells apart.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property IMPLOSION_ID As Decimal
    <Attributes.EntityKey(2)>
    Public Property SEQ As Decimal

    ' Search Key (Parent)
    Public Property SP As Decimal 'Virtual
    Public Property SP_VALUE As String 'Virtual
    Public Property SP_VERSION As Decimal 'Virtual

    ' Level
    Public Property LO As Decimal?

    ' Search Key (Child)
    Public Property CHILD_SP As Decimal 'Virtual
    ''' <summary>
    ''' The child search key value is the only property here marked Filterable.
    ''' </summary>
    <Attributes.Filterable>
    Public Property CHILD_SP_VALUE As String 'Virtual
    Public Property CHILD_VERSION As Decimal?

    ' Level
    Public Property CHILD_LO As Decimal?

    Public Property IMPLOSION_LEVEL As Decimal?
    Public Property PATH As String

    ' SP_VERSION, SP, Lo
    ' For ref, but not so sure what are these for
    Public Property ALTERNATIVE As Decimal?

    '1 Material
    '3 Recipe Header
    Public Property BOM_USAGE As Decimal?

    Public Property ALT_GROUP As String
    Public Property ALT_PRIORITY As Decimal?

    Public Property ITEM_NUMBER As Decimal?

    Public Property IS_RECURSIVE As String

    Public Overridable Property RndvSp As RndvSp
    Public Overrides Function ToString() As String
        ' The ToString text is built by RnDConnection.GetStringFunction, not by this class.
        Return Model.EF.RnDConnection.GetStringFunction(Me)
    End Function
End Class
