' Pins the member list of RequestTemplate.IRequestTemplate to a class whose bodies only throw, so
' the interface's signatures are matched in one compiled place. The Private constructor together
' with MustInherit means no instance can be created and no type outside this class can derive from
' it. None of these bodies can therefore run through ordinary calls. Most members raise
' NotSupportedException, while UpdateRequestClassHierarchy and the query members after it raise
' NotImplementedException, and neither exception type derives from the other. Being Friend, the
' class is visible only inside this assembly.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Contracts

    Friend MustInherit Class RequestTemplateContracts
        Implements RequestTemplate.IRequestTemplate

        ''' <summary>
        ''' A derived class's constructor cannot chain to a Private base constructor, so with
        ''' MustInherit this leaves the class with no way to be instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "IRequestTemplate Implementations"

        ''' <summary>
        ''' Both ids are nullable Decimal, so the signature lets callers pass Nothing for either the
        ''' template or the version.
        ''' </summary>
        Public Function GetFull(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?) As RequestTemplateFullDTO Implements RequestTemplate.IRequestTemplate.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' GetHeader is overloaded on the interface, and each Implements clause is matched by
        ''' signature, so this id-based form and the short-description form below bind to separate
        ''' interface members.
        ''' </summary>
        Public Function GetHeader(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?) As RequestTemplateHeaderDTO Implements RequestTemplate.IRequestTemplate.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Unlike the id-based overload, the version here is a non-nullable Decimal, so passing
        ''' Nothing from VB arrives as 0 rather than as a missing value.
        ''' </summary>
        Public Function GetHeader(aRequestTemplateShortDescription As String, aRequestTemplateVersion As Decimal) As RequestTemplateHeaderDTO Implements RequestTemplate.IRequestTemplate.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' New and previous template state are passed as a pair, the same new/old pattern the
        ''' sample update members in this namespace use.
        ''' </summary>
        Public Sub UpdateRequestTemplate(aNewRequestTemplate As RequestTemplateFullDTO, aOldRequestTemplate As RequestTemplateFullDTO) Implements RequestTemplate.IRequestTemplate.UpdateRequestTemplate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Only aLastScheduled is nullable; id and version are plain Decimal, so Nothing given for
        ''' them arrives as 0.
        ''' </summary>
        Public Sub UpdateLastScheduled(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal, aLastScheduled As DateTimeOffset?) Implements RequestTemplate.IRequestTemplate.UpdateLastScheduled
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Function CreateRequestTemplate() As RequestTemplateFullDTO Implements RequestTemplate.IRequestTemplate.CreateRequestTemplate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CreateNewVersion(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?) As RequestTemplateFullDTO Implements RequestTemplate.IRequestTemplate.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetEditableVersion(aId As Decimal?) As RequestTemplateFullDTO Implements RequestTemplate.IRequestTemplate.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Declared Private with an interface-prefixed name, yet the Implements clause still binds
        ''' it to GetRequestTypes, so it is callable only through an IRequestTemplate reference and
        ''' not through the class.
        ''' </summary>
        Private Function IRequestTemplate_GetRequestTypes() As RequestClassHierarchyDTO Implements RequestTemplate.IRequestTemplate.GetRequestTypes
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetRequestClassHierarchy() As RequestClassHierarchyDTO Implements RequestTemplate.IRequestTemplate.GetRequestClassHierarchy
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub UpdateRequestClassHierarchy(aNewRequestTemplate As RequestClassHierarchyDTO, aOldRequestTemplate As RequestClassHierarchyDTO) Implements RequestTemplate.IRequestTemplate.UpdateRequestClassHierarchy
            ' From here to the end of the region the members throw NotImplementedException instead
            ' of NotSupportedException, so a handler that catches only NotSupportedException will
            ' not catch these.
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' The Optional default of False is part of this signature, so callers using the class type
        ''' may omit the argument.
        ''' </summary>
        Public Function GetRequestClasses(Optional aUseDefaultLanguage As Boolean = False) As List(Of RequestClassDTO) Implements RequestTemplate.IRequestTemplate.GetRequestClasses
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function HasRequestTemplates(aRequestClassType As String) As Boolean Implements RequestTemplate.IRequestTemplate.HasRequestTemplates
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns IQueryable, so the result is a query the caller can compose further before it is
        ''' evaluated.
        ''' </summary>
        Public Function GetActiveTrainingRequestTemplates(aFilter As String) As IQueryable(Of RequestTemplateHeaderDTO) Implements RequestTemplate.IRequestTemplate.GetActiveTrainingRequestTemplates
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetActiveRequestTypes() As IQueryable(Of RequestTemplateFullDTO) Implements RequestTemplate.IRequestTemplate.GetActiveRequestTypes
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The nullable Decimal return gives the signature a way to report that no id was found
        ''' without throwing.
        ''' </summary>
        Public Function GetActiveRequestIdByItsShortDescription(aShortDesc As String) As Decimal? Implements RequestTemplate.IRequestTemplate.GetActiveRequestIdByItsShortDescription
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

#End Region

    End Class

End Namespace
