' Holds a report header: nullable ID, version and sequence, descriptions and a command, plus
' UNIQUE_ID for IAssignableToWorkspaceDTO.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Model

    Public Class ReportHeaderDTO
        Inherits BaseDTO
        Implements IAssignableToWorkspaceDTO

        Public Property ID As Decimal?
        Public Property Version As Decimal?
        Public Property Description As String
        Public Property Command As String
        Public Property ShortDescription As String
        Public Property Sequence As Decimal?
        ''' <summary>
        ''' Unlike ID and Version, this is a non-nullable Decimal, so an instance whose value was
        ''' never set reports zero rather than Nothing.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    End Class
End Namespace
