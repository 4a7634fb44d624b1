Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

''' <summary>
''' Loads the attributes of a substituted object (its ID) from the database, for the
''' [[Attribute[...]]] substitution. An object type not listed below, or an object without an ID,
''' yields an empty list.
''' </summary>
Public Class AttributesProvider
    Implements IAttributesProvider

    Private mContext As RnDConnection

    Public Sub New(DatabaseContext As RnD.Model.EF.RnDConnection)
        mContext = DatabaseContext
    End Sub

    Public Function GetAttributesByShortDescription(aObjectContext As Global.RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasAttributes, aObjectType As ObjectType, aAttributeShortDescription As String) As IEnumerable(Of AttributeDTO) Implements IAttributesProvider.GetAttributesByShortDescription
        Dim returnAttributes As New List(Of AttributeDTO)
        Dim lObject = TryCast(aObjectContext, IHasId)
        If lObject Is Nothing OrElse Not lObject.ID.HasValue Then
            Return returnAttributes
        End If
        Dim lId As Decimal = lObject.ID.Value

        Select Case aObjectType
            Case ObjectType.Sample
                returnAttributes.AddRange(mContext.RndvScAu.Where(Function(x) x.SC = lId).OrderBy(Function(x) x.AUSEQ).ToList().Select(CustomMapper.RndvScAu_DtoCompiled))

            Case ObjectType.RequestHeader
                returnAttributes.AddRange(mContext.RndvRqAu.Where(Function(x) x.RQ = lId).OrderBy(Function(x) x.AUSEQ).ToList().Select(CustomMapper.RndvRqAu_DtoCompiled))

            Case ObjectType.Plate
                returnAttributes.AddRange(mContext.RndvPlAu.Where(Function(x) x.PL = lId).OrderBy(Function(x) x.AUSEQ).ToList().Select(CustomMapper.RndvPlAu_DtoCompiled))
        End Select

        ' The caller matches the short description exactly, as done here.
        Return returnAttributes.Where(Function(x) String.Equals(x.ShortDescription, aAttributeShortDescription)).ToList()
    End Function

End Class
