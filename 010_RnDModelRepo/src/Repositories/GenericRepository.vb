Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace Repositories

  ''' <summary>
  ''' Repository of one entity set of the unit of work's RnDConnection. Writes are only tracked in
  ''' the context; the unit of work's SaveChanges writes them.
  ''' </summary>
  Public Class GenericRepository(Of T As {Class, IEntity})
    Implements IRepository(Of T)

    Private ReadOnly mContext As RnDConnection

    Public Sub New(aContext As RnDConnection)
      mContext = aContext
    End Sub

    Private ReadOnly Property EntitySet As DbSet(Of T)
      Get
        Return mContext.Set(Of T)()
      End Get
    End Property

    ''' <summary>
    ''' The rows of the database.
    ''' </summary>
    Public Function Read() As IQueryable(Of T) Implements IRepository(Of T).Read
      Return EntitySet
    End Function

    ''' <summary>
    ''' The entities the context already tracks, those created and not yet saved included.
    ''' </summary>
    Public Function ReadLocal() As IQueryable(Of T) Implements IRepository(Of T).ReadLocal
      Return EntitySet.Local.AsQueryable()
    End Function

    Public Sub Create(aEntity As T) Implements IRepository(Of T).Create
      EntitySet.Add(aEntity)
    End Sub

    Public Sub Update(aEntity As T) Implements IRepository(Of T).Update
      Dim lEntry = mContext.Entry(aEntity)
      If lEntry.State = EntityState.Detached Then EntitySet.Attach(aEntity)
      If lEntry.State <> EntityState.Added Then lEntry.State = EntityState.Modified
    End Sub

    Public Sub Delete(aEntity As T) Implements IRepository(Of T).Delete
      If mContext.Entry(aEntity).State = EntityState.Detached Then EntitySet.Attach(aEntity)
      EntitySet.Remove(aEntity)
    End Sub

  End Class

End Namespace
