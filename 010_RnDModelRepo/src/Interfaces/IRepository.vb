' Declares the data access contract for one entity type: two queryable reads, plus create, update
' and delete of a single entity.
Imports RnD.Common

Namespace Interfaces
    Public Interface IRepository(Of T As IEntity)
        Function ReadLocal() As IQueryable(Of T)
        Sub Create(ByVal aEntity As T)
        Sub Update(ByVal aEntity As T)
        Sub Delete(ByVal aEntity As T)
        Function Read() As IQueryable(Of T)
    End Interface

End Namespace
