' Validates a specification creation request, generates a material code when none is given, checks
' context keys and the frame, then passes an initializer built from that frame to CreateInternal.
' The class also lists the approval statuses for a specification version and resolves a
' specification's unique id. All lookups query Session.Context.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports System.Data.Entity

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessObject
        Implements ISpecification

#Region "Lifespan"

        Public Function GetApprovalStatuses(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal) As List(Of BaseStatusDTO) Implements ISpecification.GetApprovalStatuses
            ' Joins the specification version to its lifecycle transitions on lifecycle and
            ' lifecycle version, keeps only transitions that require sign-off, and returns each
            ' one's starting status. Distinct drops a status that several transitions share before
            ' the list is sorted by description.
            Return (From lVSp In Session.Context.RndvSp Where (lVSp.SP = aSpecId) AndAlso (lVSp.SP_VERSION = aSpecVersion) Join lVLcTr In Session.Context.RndvLcTr On lVSp.LC Equals lVLcTr.LC And lVSp.LC_VERSION Equals lVLcTr.VERSION Where lVLcTr.SIGNOFF_REQUIRED = NullableBool.True Join lVSs In Session.Context.RndvSs On lVSs.SS Equals lVLcTr.SS_FROM Select New BaseStatusDTO With {.ID = lVSs.SS, .Description = lVSs.DESCRIPTION, .ShortDescription = lVSs.NAME}).Distinct.OrderBy(Function(x) x.Description).ToList()
        End Function

        ''' <summary>
        ''' Creates a new specification
        ''' </summary>
        Public Function Create(aCreationObject As CreateSpecificationDTO) As SpecificationFullDTO Implements ISpecification.Create
            ' The required fields are checked in this order, so a request missing both frame and
            ' material reports only the missing frame.
            If String.IsNullOrEmpty(aCreationObject.FrameNumber) Then
                Throw New BusinessException(GetTranslatedException("NoFrame"))
            End If

            If String.IsNullOrEmpty(aCreationObject.MaterialDescription) Then
                Throw New BusinessException(GetTranslatedException("RequiredMaterial"))
            End If

            If (aCreationObject.SpecificationType Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("SpecificationTypeSelected"))
            End If


            ' Generate Material Code for in a Code Mask system
            If (String.IsNullOrWhiteSpace(aCreationObject.MaterialValue)) Then
                ' A code is generated only for a blank or whitespace value, and it is written back
                ' into the caller's request object.
                aCreationObject.MaterialValue = GenerateCodeMask(aCreationObject)
            End If

            ' The mandatory context key check runs only for a positive context, so zero skips it.
            If (aCreationObject.Context > 0) Then
                ContextKeys.MandatoryContextKeyCheck(aCreationObject.Context, aCreationObject)
            End If
            Dim lFrame = GetValidatedFrame(aCreationObject.FrameNumber, aCreationObject.Context)

            Log.InfoFormat("Creating specification with frameId: {0} and Context {1}", aCreationObject.FrameNumber, aCreationObject.Context)

            Dim lInitializer As New InitializerStub()
            ' Template, version and context come from the validated frame, not from the request.
            lInitializer.Template = lFrame.FR
            lInitializer.TemplateVersion = lFrame.FR_VERSION
            lInitializer.Context = lFrame.CONTEXT

            'Set PP key values
            SetPpKeyValues(aCreationObject)

            Return CreateInternal(lInitializer, aCreationObject, Nothing)
        End Function

        Public Function GetUniqueId(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As Decimal Implements ISpecification.GetUniqueId
            Dim lSpecification = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = aSpecificationId AndAlso x.SP_VERSION = aSpecificationVersion)


            If lSpecification Is Nothing Then
                'This is usefull when called from another command
                lSpecification = Session.Context.RndvSp.Local.FirstOrDefault(Function(x) x.SP = aSpecificationId AndAlso x.SP_VERSION = aSpecificationVersion)
            End If

            If lSpecification Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
            End If

            Return lSpecification.UNIQUE_ID
        End Function

#End Region

    End Class
End Namespace
