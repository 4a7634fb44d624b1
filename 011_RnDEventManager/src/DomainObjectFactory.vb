' Turns an incoming event into the domain object for the record the event refers to. Create casts
' the event to the concrete EventManager.EventData and picks a branch from its ObjectType. Each
' branch looks the record up with FindFast on the matching set of Session.Context, using the
' event's ObjectIdsArray, and wraps the found entity in the matching DomainModel class together
' with the same session. A record that cannot be found raises EventManagerException carrying the
' event data, and an ObjectType with no branch raises ObjectTypeNotSupportedException. The event
' data and the new object's entity are handed to Utils.Utils.UpdateEventData only after a domain
' object exists.
Option Strict On
Option Explicit On
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

''' <summary>
''' Holds no per-instance state beyond what SessionObject holds. The result of Create therefore
''' depends on the event passed in and on what the session's context finds at call time. One
''' instance can be reused for many events in the same session.
''' </summary>
Public Class DomainObjectFactory
    Inherits SessionObject

    ''' <summary>
    ''' Shared and ReadOnly, so one logger keyed by this type is created when the class is first
    ''' used, and all instances write through it.
    ''' </summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(DomainObjectFactory))

    ''' <summary>
    ''' Hands the session straight to the SessionObject base constructor. Create reads its data only
    ''' through Session.Context, so the session given here decides which context every lookup in
    ''' Create runs against.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)

        ' Written once per instance, after the base constructor has returned. If the base
        ' constructor throws, nothing is logged.
        sLogger.Info("DomainObjectFactory instance successfully created.")
    End Sub

    'This function creates an exact type of DOMAIN object based on Event.
    Public Function Create(ByVal aEvent As RnD.Model.IEventData) As DomainModel.DomainObjectWithLifecycle
        ' Stays Nothing only until a branch assigns it. Every Case below either assigns result or
        ' throws, and Case Else always throws, so control reaches the end of the Select only with
        ' result set. Besides exceptions from the calls it makes, the method itself ends in
        ' EventManagerException for a missing record, ObjectTypeNotSupportedException for an
        ' unknown type, or InvalidCastException from the cast below.
        Dim result As DomainModel.DomainObjectWithLifecycle = Nothing

        ' The cast runs before the type switch. An event object that is not EventManager.EventData
        ' therefore fails here with InvalidCastException even when its ObjectType has no branch.
        ' Option Strict On requires the explicit CType for this narrowing conversion. If aEvent is
        ' Nothing, the cast yields Nothing and the first read of aEvent.ObjectType throws
        ' NullReferenceException. The result, ed, is what every not-found exception and the final
        ' UpdateEventData call receive.
        Dim ed As RnD.BusinessLayer.EF.EventManager.EventData = CType(aEvent, RnD.BusinessLayer.EF.EventManager.EventData)

        ' Each branch follows one pattern: FindFast on that type's set with the context and the
        ' ids, then a Nothing check that throws, then a DomainModel constructor taking the session
        ' and the entity. Adding a type means adding a Case with all three steps; a type left out
        ' falls to Case Else.
        Select Case aEvent.ObjectType
            Case ObjectType.Equipment
                ' The whole ObjectIdsArray is passed on as given, unlike the Chart branch below,
                ' which passes only its first element.
                Dim eq As RndvEq = Session.Context.RndvEq.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If eq Is Nothing Then
                    ' Passing ed lets whoever catches this exception see which event failed, since
                    ' the message text names only the kind of object.
                    Throw New EventManagerException("Equipment not found.", ed)
                End If

                ' The domain object is built with the same session the factory uses, so it works
                ' against the same context that produced the entity.
                result = New DomainModel.Equipment(Session, eq)
                sLogger.Info("Equipment domain object successfully created.")
            Case ObjectType.Chart
                Dim ch As RndvCh = Nothing
                ' Chart is the only branch that trims the keys. It builds a new one-element array
                ' from ObjectIdsArray(0) and ignores any further ids, so ids {5, 7} are looked up
                ' as {5} alone. An empty array skips the lookup and leaves ch as Nothing. Length
                ' is read on ObjectIdsArray, so the array itself must not be Nothing here.
                If aEvent.ObjectIdsArray.Length > 0 Then ch = Session.Context.RndvCh.FindFast(Session.Context, New Object() {aEvent.ObjectIdsArray(0)})
                ' This check covers both a record FindFast did not return and the empty-array case
                ' above, so both end in the same Chart not found exception.
                If ch Is Nothing Then
                    Throw New EventManagerException("Chart not found.", ed)
                End If

                result = New DomainModel.Chart(Session, ch)
                sLogger.Info("Chart domain object successfully created.")
            Case ObjectType.Worksheet
                Dim ws As RndvWs = Session.Context.RndvWs.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ws Is Nothing Then
                    Throw New EventManagerException("Worksheet not found.", ed)
                End If

                result = New DomainModel.Worksheet(Session, ws)
                sLogger.Info("Worksheet domain object successfully created.")
            Case ObjectType.SampleType
                Dim st As RndvSt = Session.Context.RndvSt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If st Is Nothing Then
                    Throw New EventManagerException("SampleType not found.", ed)
                End If

                result = New DomainModel.SampleType(Session, st)
                sLogger.Info("SampleType domain object successfully created.")
            Case ObjectType.RequestTemplate
                Dim rt As RndvRt = Session.Context.RndvRt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If rt Is Nothing Then
                    Throw New EventManagerException("RequestTemplate not found.", ed)
                End If

                result = New DomainModel.RequestTemplate(Session, rt)
                sLogger.Info("RequestTemplate domain object successfully created.")
            Case ObjectType.Request
                Dim rq As RndvRq = Session.Context.RndvRq.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If rq Is Nothing Then
                    Throw New EventManagerException("Request not found.", ed)
                End If

                result = New DomainModel.Request(Session, rq)
                sLogger.Info("Request domain object successfully created.")
            Case ObjectType.RequestInfoCard
                ' The locals ri here and in the next Case share a name but not a type, as do si,
                ' enq and item further down. Each Case block in Visual Basic has its own scope, so
                ' these declarations do not clash.
                Dim ri As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ri Is Nothing Then
                    Throw New EventManagerException("Request info card not found.", ed)
                End If

                result = New DomainModel.RequestInfoCard(Session, ri)
                sLogger.Info("RequestInfoCard domain object successfully created.")
            Case ObjectType.RequestInfoField
                Dim ri As RndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ri Is Nothing Then
                    Throw New EventManagerException("Request info field not found.", ed)
                End If

                result = New DomainModel.RequestInfoField(Session, ri)
                sLogger.Info("RequestInfoField domain object successfully created.")
            Case ObjectType.Sample
                ' Set names do not always follow the case names. Sample reads RndvSc, and the
                ' ParameterGroup, Parameter and Method branches below read RndvScPg, RndvScPa and
                ' RndvScMe. When adding or changing a branch, check the set and entity type
                ' directly rather than inferring them from the case name.
                Dim sa As RndvSc = Session.Context.RndvSc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If sa Is Nothing Then
                    Throw New EventManagerException("Sample not found.", ed)
                End If

                result = New DomainModel.Sample(Session, sa)
                sLogger.Info("Sample domain object successfully created.")
            Case ObjectType.SampleInfoCard
                Dim si As RndvScIc = Session.Context.RndvScIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If si Is Nothing Then
                    Throw New EventManagerException("Sample info card not found.", ed)
                End If

                result = New DomainModel.SampleInfoCard(Session, si)
                sLogger.Info("SampleInfoCard domain object successfully created.")
            Case ObjectType.SampleInfoField
                Dim si As RndvScIi = Session.Context.RndvScIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If si Is Nothing Then
                    Throw New EventManagerException("Sample info field not found.", ed)
                End If

                result = New DomainModel.SampleInfoField(Session, si)
                sLogger.Info("SampleInfoField domain object successfully created.")
            Case ObjectType.WorksheetInfoCard
                Dim wsic As RndvWsIc = Session.Context.RndvWsIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wsic Is Nothing Then
                    Throw New EventManagerException("Worksheet info card not found.", ed)
                End If

                result = New DomainModel.WorksheetInfoCard(Session, wsic)
                sLogger.Info("WorksheetInfoCard domain object successfully created.")
            Case ObjectType.WorksheetInfoField
                Dim wsii As RndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wsii Is Nothing Then
                    Throw New EventManagerException("Worksheet info field not found.", ed)
                End If

                result = New DomainModel.WorksheetInfoField(Session, wsii)
                sLogger.Info("WorksheetInfoField domain object successfully created.")
            Case ObjectType.PlateInfoCard
                Dim plic As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If plic Is Nothing Then
                    Throw New EventManagerException("Plate info card not found.", ed)
                End If

                result = New DomainModel.PlateInfoCard(Session, plic)
                sLogger.Info("PlateInfoCard domain object successfully created.")
            Case ObjectType.PlateInfoField
                Dim plii As RndvPlIi = Session.Context.RndvPlIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If plii Is Nothing Then
                    Throw New EventManagerException("Plate info field not found.", ed)
                End If

                result = New DomainModel.PlateInfoField(Session, plii)
                sLogger.Info("PlateInfoField domain object successfully created.")
            Case ObjectType.ParameterGroup
                Dim spg As RndvScPg = Session.Context.RndvScPg.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If spg Is Nothing Then
                    Throw New EventManagerException("Sample parameter group not found.", ed)
                End If

                result = New DomainModel.ParameterGroup(Session, spg)
                sLogger.Info("ParameterGroup domain object successfully created.")
            Case ObjectType.Parameter
                Dim pa As RndvScPa = Session.Context.RndvScPa.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If pa Is Nothing Then
                    Throw New EventManagerException("Sample parameter not found.", ed)
                End If

                result = New DomainModel.Parameter(Session, pa)
                sLogger.Info("Parameter domain object successfully created.")
            Case ObjectType.Method
                ' Me is a reserved word in Visual Basic, so the local carries a trailing
                ' underscore; an unbracketed me would not compile as a variable name.
                Dim me_ As RndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If me_ Is Nothing Then
                    Throw New EventManagerException("Sample method not found.", ed)
                End If

                result = New DomainModel.Method(Session, me_)
                sLogger.Info("Method domain object successfully created.")
            Case ObjectType.Document
                Dim doc As RndvDc = Session.Context.RndvDc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If doc Is Nothing Then
                    Throw New EventManagerException("Document not found.", ed)
                End If

                result = New DomainModel.Document(Session, doc)
                sLogger.Info("Document domain object successfully created.")
            Case ObjectType.Attribute
                Dim att As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If att Is Nothing Then
                    Throw New EventManagerException("Attribute not found.", ed)
                End If

                result = New DomainModel.Attribute(Session, att)
                sLogger.Info("Attribute  domain object successfully created.")
            Case ObjectType.InfoFieldDefinition
                Dim ie As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ie Is Nothing Then
                    Throw New EventManagerException("InfoField definition not found.", ed)
                End If

                result = New DomainModel.InfoFieldDefinition(Session, ie)
                sLogger.Info("InfoField definition  domain object successfully created.")
            Case ObjectType.InfoProfile
                Dim ip As RndvIp = Session.Context.RndvIp.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ip Is Nothing Then
                    Throw New EventManagerException("InfoProfile not found.", ed)
                End If

                result = New DomainModel.InfoProfile(Session, ip)
                sLogger.Info("InfoProfile  domain object successfully created.")
            Case ObjectType.MethodDefinition
                Dim mt As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If mt Is Nothing Then
                    Throw New EventManagerException("MethodDefinition not found.", ed)
                End If

                result = New DomainModel.MethodDefinition(Session, mt)
                sLogger.Info("MethodDefinition domain object successfully created.")
            Case ObjectType.ParameterDefinition
                Dim pr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If pr Is Nothing Then
                    Throw New EventManagerException("ParameterDefinition not found.", ed)
                End If

                result = New DomainModel.ParameterDefinition(Session, pr)
                sLogger.Info("ParameterDefinition domain object successfully created.")
            Case ObjectType.ParameterProfile
                Dim pp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If pp Is Nothing Then
                    Throw New EventManagerException("ParameterProfile not found.", ed)
                End If

                result = New DomainModel.ParameterProfile(Session, pp)
                sLogger.Info("ParameterProfile domain object successfully created.")
            Case ObjectType.WorksheetType
                Dim WrkshtType As RndvWt = Session.Context.RndvWt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If WrkshtType Is Nothing Then
                    Throw New EventManagerException("Worksheet type not found.", ed)
                End If

                result = New DomainModel.WorksheetType(Session, WrkshtType)
                sLogger.Info("Worksheet domain object sucessfully created.")
            Case ObjectType.PlateType
                ' The local PlateType shares its name with the DomainModel class and the
                ' ObjectType member. Inside this Case the bare name means the local, and the
                ' constructor is reached only through the qualified DomainModel.PlateType.
                Dim PlateType As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If PlateType Is Nothing Then
                    Throw New EventManagerException("Plate type not found.", ed)
                End If

                result = New DomainModel.PlateType(Session, PlateType)
                sLogger.Info("Plate domain object sucessfully created.")
            Case ObjectType.Workspace
                Dim wp As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wp Is Nothing Then
                    Throw New EventManagerException("Workspace not found.", ed)
                End If

                result = New DomainModel.Workspace(Session, wp)
                sLogger.Info("Workspace domain object successfully created.")

            ' The twelve branches from Specification down to SchedulerEventInfoField write no log
            ' entry after creating the object. Success for these types leaves no Info line from
            ' this method.
            Case ObjectType.Specification
                Dim spec As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If spec Is Nothing Then
                    Throw New EventManagerException("Specification not found.", ed)
                End If

                result = New DomainModel.Specification(Session, spec)

            Case ObjectType.SpecificationInfoCard
                Dim speci As RndvSpIc = Session.Context.RndvSpIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If speci Is Nothing Then
                    Throw New EventManagerException("Specification InfoCard not found.", ed)
                End If

                result = New DomainModel.SpecificationInfoCard(Session, speci)

            Case ObjectType.SpecificationInfoField
                Dim specii As RndvSpIi = Session.Context.RndvSpIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If specii Is Nothing Then
                    Throw New EventManagerException("Specification InfoField not found.", ed)
                End If

                result = New DomainModel.SpecificationInfoField(Session, specii)

            Case ObjectType.Enquiry
                Dim enq As RndvEn = Session.Context.RndvEn.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If enq Is Nothing Then
                    Throw New EventManagerException("Enquiry not found.", ed)
                End If

                result = New DomainModel.Enquiry(Session, enq)

            Case ObjectType.EnquiryInfoCard
                Dim enq As RndvEnIc = Session.Context.RndvEnIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If enq Is Nothing Then
                    Throw New EventManagerException("Enquiry not found.", ed)
                End If

                result = New DomainModel.EnquiryInfoCard(Session, enq)

            Case ObjectType.EnquiryInfoField
                Dim enq As RndvEnIi = Session.Context.RndvEnIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If enq Is Nothing Then
                    Throw New EventManagerException("Enquiry not found.", ed)
                End If

                result = New DomainModel.EnquiryInfoField(Session, enq)

            Case ObjectType.User
                Dim usr As RndvUs = Session.Context.RndvUs.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If usr Is Nothing Then
                    Throw New EventManagerException("User not found.", ed)
                End If

                result = New DomainModel.User(Session, usr)
            Case ObjectType.Contact
                Dim contact As RndvContact = Session.Context.RndvContact.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If contact Is Nothing Then
                    Throw New EventManagerException("Contact not found.", ed)
                End If

                result = New DomainModel.Contact(Session, contact)

            Case ObjectType.ChartType
                ' ChartType reads RndvCy, whereas the Chart branch above reads RndvCh.
                Dim ct As RndvCy = Session.Context.RndvCy.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If ct Is Nothing Then
                    Throw New EventManagerException("Chart type not found.", ed)
                End If

                result = New DomainModel.ChartType(Session, ct)

            Case ObjectType.SchedulerEvent
                ' The scheduler-event branches read RndvSchEv and its Ic and Ii sets. These are
                ' separate from the Scheduler branch further down, which reads RndvSch, and the
                ' SchedulerTemplate branch, which reads RndvScht.
                Dim item As RndvSchEv = Session.Context.RndvSchEv.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If item Is Nothing Then
                    Throw New EventManagerException("SchedulerEvent not found.", ed)
                End If

                result = New DomainModel.SchedulerEvent(Session, item)

            Case ObjectType.SchedulerEventInfoCard
                Dim item As RndvSchEvIc = Session.Context.RndvSchEvIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If item Is Nothing Then
                    Throw New EventManagerException("SchedulerEventInfoCard not found.", ed)
                End If

                result = New DomainModel.SchedulerEventInfoCard(Session, item)

            Case ObjectType.SchedulerEventInfoField
                Dim item As RndvSchEvIi = Session.Context.RndvSchEvIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If item Is Nothing Then
                    Throw New EventManagerException("SchedulerEventInfoField not found.", ed)
                End If

                result = New DomainModel.SchedulerEventInfoField(Session, item)

            Case ObjectType.Workflow
                ' Workflow and its info card and info field branches each log an Info line after
                ' the domain object is built, as every branch from Equipment to Workspace does.
                Dim wf As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wf Is Nothing Then
                    Throw New EventManagerException("Workflow not found.", ed)
                End If

                result = New DomainModel.Workflow(Session, wf)
                sLogger.Info("Workflow domain object successfully created.")
            Case ObjectType.WorkflowInfoCard
                Dim wfic As RndvWfIc = Session.Context.RndvWfIc.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wfic Is Nothing Then
                    Throw New EventManagerException("Workflow step info card not found.", ed)
                End If

                result = New DomainModel.WorkflowInfoCard(Session, wfic)
                sLogger.Info("Workflow Step InfoCard domain object successfully created.")
            Case ObjectType.WorkflowInfoField
                Dim wfii As RndvWfIi = Session.Context.RndvWfIi.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If wfii Is Nothing Then
                    Throw New EventManagerException("Workflow info field not found.", ed)
                End If

                result = New DomainModel.WorkflowInfoField(Session, wfii)
                sLogger.Info("WorkflowInfoField domain object successfully created.")

            Case ObjectType.Scheduler
                Dim schedulerItem As RndvSch = Session.Context.RndvSch.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If schedulerItem Is Nothing Then
                    Throw New EventManagerException("Scheduler not found.", ed)
                End If

                result = New DomainModel.Scheduler(Session, schedulerItem)
                sLogger.Info("Scheduler domain object successfully created.")

            Case ObjectType.SchedulerTemplate
                Dim template As RndvScht = Session.Context.RndvScht.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If template Is Nothing Then
                    Throw New EventManagerException("Scheduler template not found.", ed)
                End If

                result = New DomainModel.SchedulerTemplate(Session, template)
                sLogger.Info("Scheduler template domain object successfully created.")
            Case ObjectType.Plate
                Dim pl As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If pl Is Nothing Then
                    Throw New EventManagerException("Plate not found.", ed)
                End If

                result = New DomainModel.Plate(Session, pl)
                sLogger.Info("Plate domain object successfully created.")
            Case ObjectType.Competence
                Dim cm As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aEvent.ObjectIdsArray)

                If cm Is Nothing Then
                    Throw New EventManagerException("Competence not found.", ed)
                End If

                result = New DomainModel.Competence(Session, cm)
                sLogger.Info("Competence object successfully created.")

            Case ObjectType.EventTemplate
                Dim eventType As RndvEt = Session.Context.RndvEt.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If eventType Is Nothing Then
                    Throw New EventManagerException("Event Template type not found.", ed)
                End If

                result = New DomainModel.EventTemplate(Session, eventType)
                sLogger.Info("Event Template domain object sucessfully created.")
            Case ObjectType.Frame
                Dim fr As RndvFr = Session.Context.RndvFr.FindFast(Session.Context, aEvent.ObjectIdsArray)
                If fr Is Nothing Then
                    Throw New EventManagerException("Frame not found.", ed)
                End If

                result = New DomainModel.Frame(Session, fr)
                sLogger.Info("Frame domain object sucessfully created.")
            Case Else
                ' Unknown types raise a different exception class from the not-found branches, and
                ' without the event data attached. A caller catching only EventManagerException
                ' sees this one through that handler only if the two classes are related. The
                ' message embeds aEvent.ObjectType as formatted by String.Format, and by this
                ' point the cast to ed has already succeeded.
                Throw New Exceptions.ObjectTypeNotSupportedException(String.Format("Unhandled object type: '{0}'", aEvent.ObjectType))
        End Select

        ' Runs only after a branch has produced a domain object, so a failed lookup or an unknown
        ' type never reaches this call. It receives the concrete event data and the entity exposed
        ' by the new domain object, read back through result.Entity rather than from the branch's
        ' local variable.
        Utils.Utils.UpdateEventData(ed, result.Entity)

        ' Returned as the common DomainObjectWithLifecycle type, so callers that need members of
        ' the concrete class, such as DomainModel.Sample, must cast it themselves.
        Return result

    End Function

End Class
