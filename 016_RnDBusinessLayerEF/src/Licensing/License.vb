' Exposes the current session's license information through ILicense. GetLicenses maps each
' licensed module or user-count setting on Session.Licenses to a named LicenseDTO. GetOwner pairs
' the license owner with whether a disclaimer is needed. Both read the session on every call, so
' their results reflect whatever the session holds at that moment.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.License
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Utilities

Namespace Licensing

    Public Class License
        Inherits SessionObject
        Implements ILicense

        ''' <summary>
        ''' Because the constructor is Friend, instances are created only inside this assembly, and
        ''' each one is bound to the session whose licenses it reports.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Builds a new list of sixteen entries in a fixed order on each call. The string names are
        ''' the keys callers see, so renaming one changes what callers receive, and any further
        ''' license needs its own entry here.
        ''' </summary>
        Public Function GetLicenses() As IEnumerable(Of LicenseDTO) Implements ILicense.GetLicenses
            Return New List(Of LicenseDTO) From {
                New LicenseDTO("GMP", Session.Licenses.RnDSuiteGMP),
                New LicenseDTO("GSM", Session.Licenses.RnDSuiteGSM),
                New LicenseDTO("Charts", Session.Licenses.RnDSuiteCharts),
                New LicenseDTO("EqMgt", Session.Licenses.RnDSuiteEqMgt),
                New LicenseDTO("QualityManagement", Session.Licenses.RnDSuiteQualityManagement),
                New LicenseDTO("SpecificationManagement", Session.Licenses.RnDSuiteSpecificationManagement),
                New LicenseDTO("Foundation", Session.Licenses.RnDSuiteFoundation),
                New LicenseDTO("SCC", Session.Licenses.RnDSuiteScc),
                New LicenseDTO("QualityTask", Session.Licenses.RnDSuiteQualityTask),
                New LicenseDTO("Reporting", Session.Licenses.RnDSuiteReporting),
                New LicenseDTO("FwbConcurrentUsers", Session.Licenses.FormulaMgtConcurrentClient),
                New LicenseDTO("FwbNamedUsers", Session.Licenses.FormulaMgtNamedUser),
                New LicenseDTO("QualityNamedUsers", Session.Licenses.QualityMgtNamedUser),
                New LicenseDTO("SpecNamedUsers", Session.Licenses.SpecificationMgtNamedUser),
                New LicenseDTO("SpecNamedConsumers", Session.Licenses.SpecificationMgtNamedConsumer),
                New LicenseDTO("ExternalNamedUsers", Session.Licenses.ExternalNamedUser)
            }
        End Function
        ''' <summary>
        ''' The key is the owner name and the value is the DisclaimerNeeded flag.
        ''' </summary>
        Public Function GetOwner() As CustomKeyValuePair(Of String, Boolean) Implements ILicense.GetOwner
            Return New CustomKeyValuePair(Of String, Boolean)(Session.Licenses.Owner, Session.Licenses.DisclaimerNeeded)
        End Function

    End Class
End Namespace
