' Defines scheduler template contract definitions whose members all throw NotSupportedException
' and hold no state. Friend hides the type outside its assembly and MustInherit blocks direct
' creation. Because the constructor is Private, only types nested inside the class could derive
' from it. It declares no nested types, so no subclass and hence no instance can exist.
Namespace Contracts

    Friend MustInherit Class SchedulerTemplateContracts
        Implements SchedulerTemplate.ISchedulerTemplate

        Private Sub New()
        End Sub

        Public Function GetEditableVersion(aId As Decimal?) As Model.SchedulerTemplateFullDTO Implements SchedulerTemplate.ISchedulerTemplate.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CreateSchedulerTemplate() As Model.SchedulerTemplateFullDTO Implements SchedulerTemplate.ISchedulerTemplate.CreateSchedulerTemplate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes the new and old template DTOs, the same update shape as the attribute and document
        ''' contracts.
        ''' </summary>
        Public Sub UpdateSchedulerTemplate(aNewSchedulerTemplate As Model.SchedulerTemplateFullDTO, aOldSchedulerTemplate As Model.SchedulerTemplateFullDTO) Implements SchedulerTemplate.ISchedulerTemplate.UpdateSchedulerTemplate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Function GetFull(aSchedulerTemplateId As Decimal, aSchedulerTemplateVersion As Decimal) As Model.SchedulerTemplateFullDTO Implements SchedulerTemplate.ISchedulerTemplate.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Unlike the document contract, id and version are nullable here, matching the nullable id
        ''' of GetEditableVersion.
        ''' </summary>
        Public Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As Model.SchedulerTemplateFullDTO Implements SchedulerTemplate.ISchedulerTemplate.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
