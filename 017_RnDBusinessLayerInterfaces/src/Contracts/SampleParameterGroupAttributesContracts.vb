' Gives Sample.ISampleParameterGroupAttributes a Public MustInherit class in which each of its
' four members throws NotSupportedException, so the interface's signatures are declared once.
' Attributes are read as a set by sample, parameter group and node, and written one AttributeDTO
' at a time.
Namespace Contracts

    Public MustInherit Class SampleParameterGroupAttributesContracts
        Implements Sample.ISampleParameterGroupAttributes

#Region "Sample Parameter Group Attributes"

        Public Sub DeleteAttribute(aAttributeDTO As Model.AttributeDTO) Implements Sample.ISampleParameterGroupAttributes.DeleteAttribute
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub UpdateAttribute(aAttributeDTO As Model.AttributeDTO) Implements Sample.ISampleParameterGroupAttributes.UpdateAttribute
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Ids are non-nullable Decimal here, unlike the nullable sample id in the parameter group
        ''' contracts, so Nothing arrives as 0.
        ''' </summary>
        Public Function GetAll(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal) As IEnumerable(Of Model.AttributeDTO) Implements Sample.ISampleParameterGroupAttributes.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function AssignAttribute(aAttributeDTO As Model.AttributeDTO) As Model.AttributeDTO Implements Sample.ISampleParameterGroupAttributes.AssignAttribute
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
#End Region

    End Class

End Namespace
