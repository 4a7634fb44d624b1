Imports RnD.Common.Model
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    ''' <summary>
    ''' T is used by no parameter, so it cannot be inferred and must be given explicitly, as
    ''' GetValueList(Of X)(aAttribute).
    ''' </summary>
    Public Interface IAttributeProcedures
        Sub ChangeStatus(aAttribute As IAttribute, aStatusId As Decimal?)
        ''' <summary>
        ''' Return the value list for a given property - begin
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="aAttribute"></param>
        ''' <returns></returns>
        Function GetValueList(Of T As IHasAttributes)(aAttribute As IAttribute) As List(Of IValueListItem)
    End Interface
End Namespace
