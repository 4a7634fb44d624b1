' Reads and updates the access-right records of one specification version. Reading combines rows
' queried from the database with access-right entities added to the context but not yet saved,
' then maps them to DTOs. Updating compares the new and old DTO lists, looks up the specification
' version and passes both lists to the inherited SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports PostSharp.Aspects

Namespace Specification
''' <summary>
'''   Specification access rights class.
''' </summary>
Public Class SpecificationAccessRights
    Inherits AccessRights
    Implements ISpecificationAccessRights

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(ByVal aSpecificationId As Decimal?, ByVal aSpecificationVersion As Decimal?) As IEnumerable(Of AccessRightDTO) Implements ISpecificationAccessRights.GetHeaders
        ' A query against the context returns only saved rows, so pending inserts have to be
        ' collected separately below.
        Dim lSpecAccessRights = Me.Session.Context.RndvSpAc.Where(Function(lAr) lAr.SP = aSpecificationId AndAlso lAr.SP_VERSION = aSpecificationVersion).ToList()
        ' Scans tracked entries in the Added state for the same specification and version, so
        ' rights created earlier in this unit of work are included before SaveChanges.
        Dim lAdded = Me.Session.Context.ChangeTracker.Entries().Where(Function(x) x.State = System.Data.Entity.EntityState.Added).Select(Function(x) x.Entity).OfType(Of RndvSpAc)().Where(Function(lAr) lAr.SP = aSpecificationId AndAlso lAr.SP_VERSION = aSpecificationVersion).ToList()

        lSpecAccessRights.AddRange(lAdded)
        Return Me.MapEntitites(lSpecAccessRights)
    End Function


    Public Sub UpdateAccessRights(ByVal aNewSpecification As SpecificationFullDTO, ByVal aOldSpecification As SpecificationFullDTO) Implements ISpecificationAccessRights.UpdateAccessRights
        ' Nothing is updated unless the inherited CheckAndSetNestedProperty returns True.
        If Me.CheckAndSetNestedProperty(aNewSpecification.AccessRights, aOldSpecification.AccessRights) Then
            Dim lNoAccessRightsBefore = (aNewSpecification.AccessRights Is Nothing AndAlso aOldSpecification.AccessRights Is Nothing)

            ' When both lists are Nothing there is nothing to add or remove, so the lookup and
            ' SetAccessRights are skipped.
            If Not lNoAccessRightsBefore Then
                Me.Update(aNewSpecification.AccessRights, aOldSpecification.AccessRights, aNewSpecification.ID, aNewSpecification.Version)
            End If

        End If
    End Sub

    Private Sub Update(ByVal aNewAccessRightDtos As List(Of AccessRightDTO), ByVal aOldAccessRightDtos As List(Of AccessRightDTO), ByVal aSpecificationId As Decimal?, ByVal aSpecificationVersion As Decimal?)
        Dim lSpec = Me.Session.Context.RndvSp.FindFast(Me.Session.Context, aSpecificationId, aSpecificationVersion)
        ' A missing specification version raises a BusinessException with a message from
        ' GetTranslatedException instead of passing Nothing to SetAccessRights.
        If lSpec Is Nothing Then
            Throw New BusinessException(Me.GetTranslatedException("SpecificationAccessRigths"))
        End If
        Me.SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lSpec)
    End Sub


End Class
End Namespace
