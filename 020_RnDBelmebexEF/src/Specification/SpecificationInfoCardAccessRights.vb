' Manages the access rights of specification info cards on top of the shared AccessRights base
' class, working through the session's Entity Framework context. Update checks the info card and
' passes the new and old right lists to the base SetAccessRights. GetHeaders combines rows already
' stored in the database with rows added to the change tracker but not yet saved, then maps them
' to DTOs through the base class.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Specification
   Public Class SpecificationInfoCardAccessRights : Inherits AccessRights : Implements ISpecificationInfoCardAccessRights

#Region "Constructor"

      ''' <summary>
      ''' The constructor is Friend, so only code in this assembly can create instances, and each
      ''' instance uses the given session through the base class.
      ''' </summary>
      Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
         MyBase.New(aSession)
      End Sub

#End Region

#Region "Functions"

      ''' <summary>
      ''' Update infocard accessrights
      ''' </summary>
      ''' <param name="aNewAccessRightDtos">Changed accessrights</param>
      ''' <param name="aOldAccessRightDtos">Origin accessrights</param>
      ''' <param name="aParentEntity">Infocard</param>
      ''' <exception cref="BusinessException">Throws when parentEntity is null</exception>
      Public Sub Update(
                       ByVal aNewAccessRightDtos As List(Of AccessRightDTO),
                       ByVal aOldAccessRightDtos As List(Of AccessRightDTO),
                       ByVal aParentEntity As SpecificationInfoCardRecord) Implements ISpecificationInfoCardAccessRights.Update

         ' A null info card is rejected with a translated BusinessException before the base class
         ' is called, and a missing old list is replaced by an empty one.
         If aParentEntity Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("InfoCardAccessRights"), aParentEntity?.DESCRIPTION))
         End If

         'Call base function
         SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of AccessRightDTO)), aParentEntity)

      End Sub

      ''' <summary>
      ''' Rows are matched only when all four keys are equal: specification, version, info card and
      ''' node.
      ''' </summary>
      Public Function GetHeaders(
                                ByVal aSpecificationId As Decimal?,
                                ByVal aSpecificationVersion As Decimal?,
                                ByVal aInfoCardId As Decimal?,
                                ByVal aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO) Implements ISpecificationInfoCardAccessRights.GetHeaders
         'Get saved entities
         Dim lUnSaved = (From lAr As RndvSpIcAc In Session.Context.RndvSpIcAc.AsNoTracking
                         Where (CType(lAr.SP, Decimal?) = aSpecificationId) AndAlso
                            (CType(lAr.SP_VERSION, Decimal?) = aSpecificationVersion) AndAlso
                            (CType(lAr.IC, Decimal?) = aInfoCardId) AndAlso
                            (CType(lAr.ICNODE, Decimal?) = aInfoCardNode)).ToList

         'Get UnSaved
         Dim lAddedEntities = (From lContent In Session.Context.ChangeTracker.Entries
                               Where lContent.State = EntityState.Added
                               Select lContent.Entity).OfType(Of RndvSpIcAc).
                               Where(Function(lAr) (lAr.SP = aSpecificationId.Value) AndAlso
                                 (lAr.SP_VERSION = aSpecificationVersion.Value) AndAlso
                                 (lAr.IC = aInfoCardId.Value) AndAlso
                                 (lAr.ICNODE = aInfoCardNode.Value)
                                 ).ToList

         ' The AsNoTracking query only reads the database, so pending inserts from this session
         ' are appended here; without this step, unsaved rights would be left out.
         lUnSaved.AddRange(lAddedEntities)

         ' The base MapEntitites turns the combined rows into AccessRightDTO objects.
         Return MapEntitites(lUnSaved)
      End Function

#End Region

   End Class
End Namespace
