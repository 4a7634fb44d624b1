' Produces unique workflow codes by reusing the UniqueCodeGenerator base class. It selects the
' Workflow object type for the default mask, and its Generate overload applies
' UNIQUE_CODE_MASK_STRUCTURE with an optional reference date.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics

Namespace Workflow
    Public Class WorkflowCodeGenerator : Inherits BusinessLayer.EF.Common.UniqueCodeGenerator

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(WorkflowCodeGenerator))

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
        Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
            Get
                ' The base generator uses this value to pick which default mask applies to
                ' workflows.
                Return RnD.Common.Enums.ObjectType.Workflow
            End Get
        End Property

        <Log>
        Public Overloads Function Generate(ByVal aContext As WorkflowFullDTO, ByVal aReferenceDate? As DateTimeOffset) As String
            Log.InfoFormat("The predefined code mask: {0} has to be used.", UNIQUE_CODE_MASK_STRUCTURE)
            ' The caller cannot supply a mask here; the inherited overload receives the context,
            ' the fixed mask structure and the reference date.
            Return Generate(aContext, UNIQUE_CODE_MASK_STRUCTURE, aReferenceDate)
        End Function

    End Class
End Namespace
