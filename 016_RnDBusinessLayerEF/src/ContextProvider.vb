Imports RnD.Model.EF
Imports RnD.Common.Enums

Public Class ContextProvider
  Implements IContextProvider

  Private mContexts As IQueryable(Of RndvContext)

  Public Sub New(aContexts As IQueryable(Of RndvContext))
    mContexts = aContexts
  End Sub

  ''' <summary>
  ''' Only contexts whose ACTIVE equals NullableBool.True are returned. The query is lazy,
  ''' so each enumeration runs it again against mContexts.
  ''' </summary>
  Public Function GetActiveContexts() As IEnumerable(Of ContextForTaskPreferenceDTO) Implements IContextProvider.GetActiveContexts
    Return mContexts.Where(Function(context) context.ACTIVE = NullableBool.True).Select(Function(context) New ContextForTaskPreferenceDTO With {.ID = context.CONTEXT, .Description = context.DESCRIPTION})
  End Function
End Class
