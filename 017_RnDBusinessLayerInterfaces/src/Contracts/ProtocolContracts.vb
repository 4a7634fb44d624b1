' Abstract contract class for IProtocol covering creation, reading of full and header data,
' updating and versioning, and reading a protocol matrix and its header as DataTables. Every body
' throws NotSupportedException, and no member carries OperationContract.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Protocol

Namespace Contracts

    ''' <summary>
    ''' Friend keeps the class inside its assembly. The Private constructor means no class outside
    ''' this one can derive from it, since a derived constructor must call a base constructor, and
    ''' as MustInherit it cannot be created directly either.
    ''' </summary>
    Friend MustInherit Class ProtocolContracts
        Implements IProtocol

        Private Sub New()
        End Sub

        Function CreateProtocol() As Model.ProtocolFullDTO Implements Protocol.IProtocol.CreateProtocol
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Function GetFull(ByVal aProtocol As Decimal?, ByVal aProtocolVersion As Decimal?) As Model.ProtocolFullDTO Implements Protocol.IProtocol.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Function GetHeader(ByVal aProtocol As Decimal?, ByVal aProtocolVersion As Decimal?) As Model.ProtocolHeaderDTO Implements Protocol.IProtocol.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Sub UpdateProtocol(ByVal aNewProtocol As Model.ProtocolFullDTO, ByVal aOldProtocol As Model.ProtocolFullDTO) Implements Protocol.IProtocol.UpdateProtocol
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Friend access limits calls by name to this assembly, but the member stays callable from
        ''' anywhere through an IProtocol reference because it implements the interface.
        ''' </summary>
        Friend Function GetEditableVersion(ByVal aProtocol As Decimal?) As Model.ProtocolFullDTO Implements Protocol.IProtocol.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Function CreateNewVersion(ByVal aProtocol As Decimal?, ByVal aProtocolVersion As Decimal?) As Model.ProtocolFullDTO Implements Protocol.IProtocol.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns an untyped DataTable instead of a DTO, so the columns a caller reads are not
        ''' fixed by this signature; GetMatrixHeader below does the same.
        ''' </summary>
        Function GetMatrix(aId As Decimal?, aVersion As Decimal?) As DataTable Implements IProtocol.GetMatrix
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetMatrixHeader(aId As Decimal?, aVersion As Decimal?) As DataTable Implements IProtocol.GetMatrixHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
