' Links a document to a parameter within a sample and parameter group, with its version, document
' id, last comment, and who assigned it and when.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Stubs
    Public Class ParameterDocumentStub
        Implements IBaseStub

        ''' <summary>
        ''' Every field is nullable, so a stub can be partly filled, and Nothing means not set
        ''' rather than 0.
        ''' </summary>
        Property Sample As Decimal?
        Property ParameterGroup As Decimal?
        Property ParameterGroupNode As Decimal?
        Property Parameter As Decimal?
        Property ParameterNode As Decimal?
        Property Version As Decimal?
        Property DocumentId As Decimal?
        Property LastComment As String
        Property AssignedDate As Date?
        Property AssignedBy As Decimal?
        Property AssignedByUsername As String
    End Class
End Namespace
