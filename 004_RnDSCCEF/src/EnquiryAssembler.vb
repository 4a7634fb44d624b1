Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.Model.EF

''' <summary>
''' Maps enquiry records (RndvEn) to the enquiry DTOs. The header projection is an expression tree
''' so Entity Framework can run it inside queries; it holds plain column assignments only. The
''' attributes, info cards and access rights of a full DTO are filled by the callers.
''' </summary>
Public Class EnquiryAssembler

    Friend Shared ReadOnly RndvEn_HeaderDto As Expression(Of Func(Of RndvEn, EnquiryHeaderDTO)) =
        Function(aSource As RndvEn) New EnquiryHeaderDTO With {
            .ID = aSource.EN,
            .Description = aSource.DESCRIPTION,
            .SpecificationID = aSource.SP,
            .SpecificationVersion = aSource.SP_VERSION,
            .FrameID = aSource.FR,
            .FrameVersion = aSource.FR_VERSION,
            .CreatedBy = aSource.CREATED_BY,
            .CreatedOn = aSource.CREATED_ON,
            .Company = aSource.SUPPLIER_ID,
            .AllowAnyInfoProfile = aSource.ALLOW_ANY_IP,
            .LifeCycle = aSource.LC,
            .LifecycleVersion = aSource.LC_VERSION,
            .Status = aSource.SS,
            .Active = aSource.ACTIVE,
            .AllowModify = aSource.ALLOW_MODIFY,
            .AccessRight = aSource.AR
        }

    Private Shared _RndvEn_HeaderDtoCompiled As Func(Of RndvEn, EnquiryHeaderDTO)
    ''' <summary>
    ''' Compiled on first use and cached, so in-memory mapping reuses the query projection.
    ''' </summary>
    Private Shared ReadOnly Property RndvEn_HeaderDtoCompiled As Func(Of RndvEn, EnquiryHeaderDTO)
        Get
            If _RndvEn_HeaderDtoCompiled Is Nothing Then _RndvEn_HeaderDtoCompiled = RndvEn_HeaderDto.Compile()
            Return _RndvEn_HeaderDtoCompiled
        End Get
    End Property

    Friend Function Map(ByVal aSource As RndvEn) As EnquiryHeaderDTO
        Return RndvEn_HeaderDtoCompiled(aSource)
    End Function

    ''' <summary>
    ''' A full DTO with the header's values; its collections are left for the caller to fill.
    ''' </summary>
    Friend Function Map(ByVal aSource As EnquiryHeaderDTO) As EnquiryFullDTO
        Return New EnquiryFullDTO With {
            .ID = aSource.ID,
            .Description = aSource.Description,
            .SpecificationID = aSource.SpecificationID,
            .SpecificationVersion = aSource.SpecificationVersion,
            .FrameID = aSource.FrameID,
            .FrameVersion = aSource.FrameVersion,
            .FrameShortDescription = aSource.FrameShortDescription,
            .CreatedBy = aSource.CreatedBy,
            .CreatedOn = aSource.CreatedOn,
            .Company = aSource.Company,
            .AllowAnyInfoProfile = aSource.AllowAnyInfoProfile,
            .LifeCycle = aSource.LifeCycle,
            .LifecycleVersion = aSource.LifecycleVersion,
            .Status = aSource.Status,
            .StatusDescription = aSource.StatusDescription,
            .StatusStyle1 = aSource.StatusStyle1,
            .Active = aSource.Active,
            .AllowModify = aSource.AllowModify,
            .AccessRight = aSource.AccessRight
        }
    End Function

End Class
