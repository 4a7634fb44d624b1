Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the SpecificationInfoCardAccessRight domain model.
''' </summary>
Public Interface ISpecificationInfoCardAccessRights

    ''' <summary>
    ''' Gets specification infocard access right headers by specification id and version and infocard id and infocard node.
    ''' </summary>
    ''' <param name="aSpecificationId"></param>
    ''' <param name="aSpecificationVersion"></param>
    ''' <param name="aInfoCardId"></param>
    ''' <param name="aInfoCardNode"></param>
    ''' <returns></returns>
    Function GetHeaders(ByVal aSpecificationId As Nullable(Of Decimal), ByVal aSpecificationVersion As Nullable(Of Decimal), ByVal aInfoCardId As Nullable(Of Decimal), ByVal aInfoCardNode As Nullable(Of Decimal)) As IEnumerable(Of AccessRightDTO)

    Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvSpIc)

End Interface

End Namespace
