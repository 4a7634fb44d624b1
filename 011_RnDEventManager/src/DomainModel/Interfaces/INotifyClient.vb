' Declares a contract for turning client notification on or off.
Namespace DomainModel.Interfaces

Public Interface INotifyClient

#Region "Methods"
  Sub SetNofifyClient(ByVal value As Boolean)
#End Region

End Interface

End Namespace
