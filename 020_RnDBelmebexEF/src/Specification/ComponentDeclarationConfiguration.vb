Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Specification
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Specification

''' <summary>
''' Holds the component level, format and explosion root for a component declaration. The root is
''' looked up once, in the constructor.
''' </summary>
Public Class ComponentDeclarationConfiguration
    Inherits RegulatoryExplosionConfigurationBase
    Implements IComponentDeclarationConfiguration

    Private mExplosionRoot As RegulatoryExplosionRoot
    Private mFormat As String
    Private mComponentLevel As ComponentLevel = Nothing

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="aSession">Session.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aSP As Decimal, ByVal aVersion As Decimal, ByVal aComponentLevel As ComponentLevel, ByVal aFormat As String, Optional ByVal aCalculationDate As DateTimeOffset? = Nothing)
        MyBase.New(aSession)

        mComponentLevel = aComponentLevel
        mFormat = aFormat
        ' The root is looked up after the base constructor has received the session. Both header
        ' properties read from this stored root and do not query again.
        mExplosionRoot = FindRegulatoryExplosionRoot(aSP, aVersion, aCalculationDate)
    End Sub

    ''' <summary>
    ''' Gets the specification header.
    ''' </summary>
    ''' <returns>Specification header.</returns>
    Public ReadOnly Property SpecificationHeader As SpecificationHeaderDTO Implements IComponentDeclarationConfiguration.SpecificationHeader
        Get
            Return mExplosionRoot.SpecificationHeader
        End Get
    End Property

    ''' <summary>
    ''' Gets the bill of material header.
    ''' </summary>
    ''' <returns>Bill of material header.</returns>
    Public ReadOnly Property BillOfMaterialHeader As BillOfMaterialHeaderDTO Implements IComponentDeclarationConfiguration.BillOfMaterialHeader
        Get
            Return mExplosionRoot.BillofMaterialHeader
        End Get
    End Property

    ''' <summary>
    ''' Gets the format.
    ''' </summary>
    ''' <returns>Format.</returns>
    Public ReadOnly Property Format As String Implements IComponentDeclarationConfiguration.Format
        Get
            Return mFormat
        End Get
    End Property

    ''' <summary>
    ''' Gets the component level.
    ''' </summary>
    ''' <returns>Component level.</returns>
    Public ReadOnly Property ComponentLevel As ComponentLevel Implements IComponentDeclarationConfiguration.ComponentLevel
        Get
            Return mComponentLevel
        End Get
    End Property

    ''' <summary>
    ''' Gets if is relevant for regulatory roll up.
    ''' </summary>
    ''' <param name="aSP">Specification Id.</param>
    ''' <param name="aVersion">Specification version.</param>
    ''' <returns>If is relevant for regulatory roll up. </returns>
    Public Overloads Function IsRelevantToRegulatoryRollUp(ByVal aSP As Decimal, ByVal aVersion As Decimal) As Boolean Implements IComponentDeclarationConfiguration.IsRelevantToRegulatoryRollUp
        ' This overload only passes the same specification id and version on to the base check.
        Return MyBase.IsRelevantToRegulatoryRollUp(aSP, aVersion)
    End Function
End Class
End Namespace
