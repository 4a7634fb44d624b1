' Looks up the IDs of all statuses whose short description equals the given text. It searches
' first among entities the EF context already tracks in memory and, when none match there, queries
' the database.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model

Namespace API.Procedures
    Friend Class StatusProcedures : Inherits Procedure : Implements IStatusProcedures

        Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetStatusID(aStatusShortDescription As String) As List(Of Decimal) Implements IStatusProcedures.GetStatusID
            ' DbSet.Local only sees entities already loaded into this context, so a match here
            ' avoids a database round trip.
            Dim lanStatusEf = BusinessObjectFactory.GenericFactorySession.Context.RndvSs.Local.Where(Function(ix) ix.SS_DESC = aStatusShortDescription)
            If lanStatusEf Is Nothing OrElse Not lanStatusEf.Any Then
                lanStatusEf = BusinessObjectFactory.GenericFactorySession.Context.RndvSs.Where(Function(x) x.SS_DESC = aStatusShortDescription)
            End If
            If lanStatusEf Is Nothing Then
                Throw New BusinessException($"Statuses with ShortDescription: '{aStatusShortDescription}' were not found!")
            End If
            ' Every match is returned, so one short description can yield several IDs.
            Dim lanStatusIds = New List(Of Decimal)
            For Each lanStatus In lanStatusEf
                lanStatusIds.Add(lanStatus.SS)
            Next
            Return lanStatusIds
        End Function
    End Class
End Namespace
