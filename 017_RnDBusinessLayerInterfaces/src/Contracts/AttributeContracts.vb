' Gives each IAttribute member a body that only throws, so the class holds interface contract
' definitions and does no real work. MustInherit keeps it from being created directly, and none of
' its members read or share state. Most members throw NotSupportedException, but
' GetValueListForAttribute and GetActiveHeader throw NotImplementedException.
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web

Namespace Contracts
    Public MustInherit Class AttributeContracts
        Implements IAttribute

        Public Sub UpdateAttribute(aNewAttribute As Model.AttributeDTO, aOldAttribute As Model.AttributeDTO) Implements IAttribute.UpdateAttribute
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' The optional flags default to filling the SQL value list and the value list but not
        ''' fixed value list translations; these defaults apply only to calls made through this
        ''' class type, while calls through IAttribute use the interface's own declared defaults.
        ''' </summary>
        Public Function GetFull(aAttributeId As Decimal, aAttributeVersion As Decimal, Optional aFillSqlValueList As Boolean = True, Optional aFillFixedValueListTranslations As Boolean = False, Optional aFillValueList As Boolean = True) _
            As Model.AttributeDTO Implements Interfaces.IAttribute.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CreateNewAttribute() As Model.AttributeDTO Implements IAttribute.CreateNewAttribute
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As Model.AttributeDTO Implements IAttribute.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetEditableVersion(aId As Decimal?) As Model.AttributeDTO Implements IAttribute.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Declared Friend under a different name, so outside this assembly the member is reachable
        ''' only as IAttribute.GetList.
        ''' </summary>
        Friend Function GetAttributeList(aId As List(Of Decimal)) As List(Of Model.AttributeDTO) Implements IAttribute.GetList
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Throws NotImplementedException rather than NotSupportedException, so a handler that
        ''' catches only the latter will not catch it.
        ''' </summary>
        Public Function GetValueListForAttribute(aId As Decimal, aVersion As Decimal) As Model.ValueList(Of Model.ValueListBaseDTO) Implements IAttribute.GetValueListForAttribute
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetActiveHeader(aShortDesc As String) As Model.AttributeDTO Implements IAttribute.GetActiveHeader
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
