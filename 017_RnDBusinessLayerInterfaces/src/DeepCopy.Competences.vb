' Copies competence DTOs in full and header form for DeepCopy. The header overloads carry
' identity, description, lifecycle, status, log and certification fields. The full overloads add
' trainings, training details and an assigned document. Only AssignedDocument goes through another
' Copy overload, chosen by that property's type, while every other property is assigned directly.
' The source/target overloads check HandleCounter and ShouldBreak before writing onto target.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Returns Nothing for a Nothing source; otherwise returns a new CompetenceFullDTO filled in
    ''' the order below.
    ''' </summary>
    Public Shared Function Copy(ByVal source As CompetenceFullDTO) As CompetenceFullDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New CompetenceFullDTO

        newTarget.ID = source.ID
        newTarget.Description = source.Description
        newTarget.ShortDescription = source.ShortDescription
        newTarget.UNIQUE_ID = source.UNIQUE_ID
        newTarget.LifecycleVersion = source.LifecycleVersion
        newTarget.LifeCycle = source.LifeCycle
        newTarget.Status = source.Status
        newTarget.Active = source.Active
        newTarget.AllowModify = source.AllowModify
        newTarget.StatusDescription = source.StatusDescription
        newTarget.StatusStyle1 = source.StatusStyle1
        newTarget.LifeCycleDescription = source.LifeCycleDescription
        newTarget.LogHistory = source.LogHistory
        newTarget.Certification = source.Certification
        ' Trainings and TrainingsDetails are assigned as they are and not routed through Copy, so
        ' they are handled differently from AssignedDocument.
        newTarget.Trainings = source.Trainings
        ' This call resolves at compile time to the one-argument Copy overload for the type of
        ' AssignedDocument. A new property that needs the same handling would need its own nested
        ' call like this one.
        newTarget.AssignedDocument = Copy(source.AssignedDocument)
        newTarget.TrainingsDetails = source.TrainingsDetails

        Return newTarget
    End Function


    ''' <summary>
    ''' Writes onto target after the depth and null checks. As in the new-instance overload,
    ''' AssignedDocument goes through the nested Copy call.
    ''' </summary>
    Public Shared Function Copy(ByVal source As CompetenceFullDTO, ByVal target As CompetenceFullDTO, ByVal ParamArray counter() As Integer) As CompetenceFullDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.Certification = source.Certification
        target.Trainings = source.Trainings
        ' This call's counter is not passed on here, because the nested Copy is the one-argument
        ' overload and takes no counter.
        target.AssignedDocument = Copy(source.AssignedDocument)
        target.TrainingsDetails = source.TrainingsDetails

        Return target
    End Function


    ''' <summary>
    ''' Header form: the same fields as the full overload up to Certification, with no trainings and
    ''' no document.
    ''' </summary>
    Public Shared Function Copy(ByVal source As CompetenceHeaderDTO) As CompetenceHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New CompetenceHeaderDTO

        newTarget.ID = source.ID
        newTarget.Description = source.Description
        newTarget.ShortDescription = source.ShortDescription
        newTarget.UNIQUE_ID = source.UNIQUE_ID
        newTarget.LifecycleVersion = source.LifecycleVersion
        newTarget.LifeCycle = source.LifeCycle
        newTarget.Status = source.Status
        newTarget.Active = source.Active
        newTarget.AllowModify = source.AllowModify
        newTarget.StatusDescription = source.StatusDescription
        newTarget.StatusStyle1 = source.StatusStyle1
        newTarget.LifeCycleDescription = source.LifeCycleDescription
        newTarget.LogHistory = source.LogHistory
        newTarget.Certification = source.Certification

        Return newTarget
    End Function


    ''' <summary>
    ''' Overwrites only the header fields below on target and returns it; Nothing signals a break or
    ''' a missing argument, and then target is not written.
    ''' </summary>
    Public Shared Function Copy(ByVal source As CompetenceHeaderDTO, ByVal target As CompetenceHeaderDTO, ByVal ParamArray counter() As Integer) As CompetenceHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycle = source.LifeCycle
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.Certification = source.Certification

        Return target
    End Function

End Class
