' Looks up the material header for a specification and returns it as a MaterialDTO, reusing one
' lazily created MaterialAssembler for the mapping. GetHeaders first asks the database through the
' session context. If that finds nothing, it searches the context's locally tracked entities, so
' rows added in the current session but not yet saved can still be resolved.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Belmebex.EF.Specification
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Specification
    Public Class SpecificationMaterial
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements ISpecificationMaterial

#Region "Fields"

        ''' <summary>
        ''' Stays Nothing until the MaterialAssembler property is first read, then holds that one
        ''' instance for this object's lifetime.
        ''' </summary>
        Dim _mMaterialAssembler As MaterialAssembler = Nothing

#End Region 'Fields

#Region "Constructors"

        ''' <summary>
        ''' Constructor (internal to foster API use)
        ''' </summary>
        ''' <param name="aSession">Open DB-session to work in</param>
        <Log(AttributeExclude:=True)>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region 'Constructors

#Region "Properties"

        ''' <summary>
        ''' Creates the assembler on first access, so every call to GetHeaders maps through the same
        ''' instance.
        ''' </summary>
        Private ReadOnly Property MaterialAssembler As MaterialAssembler
            Get
                If _mMaterialAssembler Is Nothing Then _mMaterialAssembler = New MaterialAssembler
                Return _mMaterialAssembler
            End Get
        End Property

#End Region 'Properties

        ''' <summary>
        ''' Takes the first specification-context row whose SP matches, follows its material and
        ''' projects it with the assembler's header expression. With a Nothing id the comparison
        ''' matches no rows, so the local fallback runs.
        ''' </summary>
        Public Function GetHeaders(aSpecificationId As Decimal?) As MaterialDTO Implements ISpecificationMaterial.GetHeaders

            'probeer First()
            Dim lMatHeader = Session.Context.RndvSpContext.Where(Function(lSpContext) lSpContext.SP = aSpecificationId).Select(Function(lSpContext) lSpContext.RndvMaterial).Select(MaterialAssembler.RndvMaterial_HeaderDto).FirstOrDefault

            ' A Nothing result means the database query found no match, and the lookup retries
            ' against in-memory tracked entities.
            If lMatHeader Is Nothing Then
                'probeer in local
                Dim lMaterialHeader = Session.Context.RndvSpContext.Local.Where(
                    Function(lSpContext) lSpContext.SP = aSpecificationId).Select(
                    Function(lSpContext) lSpContext.MA).FirstOrDefault

                ' Resolves the material in two local steps, first the MA code from the context row
                ' and then the material with that code, because tracked entities are searched in
                ' memory and not joined by a query.
                Dim lRndvMaterial As RndvMaterial = Session.Context.RndvMaterial.Local.Where(
                    Function(lMat) lMat.MA = lMaterialHeader).FirstOrDefault

                Return MaterialAssembler.Map(lRndvMaterial)
            Else
                Return lMatHeader
            End If

        End Function


    End Class
End Namespace
