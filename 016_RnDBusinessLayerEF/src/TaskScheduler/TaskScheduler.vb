' Schedules calls to a remote timed-event web service through the Windows Task Scheduler. The
' constructor reads the connection credentials, the script path and the processing URL from the
' RndvSystem settings table. SetTask then rounds the requested time up to a slot with FixDate. It
' registers a one-shot task in the RndSuite folder that runs a script with the URL, the slot time
' and the session's connection name. On first use, CreateServiceTask also registers a daily
' fallback task that calls a second URL.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities

Namespace TaskScheduler

    Public Class TaskScheduler

        Inherits Base.BusinessObject

#Region "Properties"

        ''' <summary>
        ''' Holds the raw credential setting; only LoadSettings reads it, when splitting it into
        ''' server, domain, user and password.
        ''' </summary>
        Private mTaskSchedulerCredential As String = ""
        ''' <summary>
        ''' Environment variables such as %public% stay unexpanded here; TaskSchedulerServicePath
        ''' expands them each time it is read.
        ''' </summary>
        Private mTaskSchedulerServicePath As String = "%public%\RnDSuite\MaintenanceTrigger.vbs"
        Public ReadOnly Property TaskSchedulerActionPath As String
            Get
                Return PathResolver.ResolveEnvironmentVariables(mTaskSchedulerActionPath)
            End Get
        End Property

        Public ReadOnly Property TaskSchedulerServicePath As String
            Get
                Return PathResolver.ResolveEnvironmentVariables(mTaskSchedulerServicePath)
            End Get
        End Property

        Private mTaskSchedulerActionPath As String = "%public%\RnDSuite\TimedEventTrigger.vbs"
        Private mTaskFolderName As String = "RndSuite"
        Private mTaskNameTemplate As String = "TimedEventScheduler"
        Private mServiceTaskName As String = "TimedEventFallBackService"
        ''' <summary>
        ''' The WEBEVENTMANAGER_URL setting can override this default; no setting overrides
        ''' mWebEventManagerFixUrl below.
        ''' </summary>
        Private mWebEventManagerProcessUrl As String = "http://eventserver.example/RnDSuiteEventManager/WebEventManager.svc/ProcessTimedEvents/"
        Private mWebEventManagerFixUrl As String = "http://eventserver.example/RnDSuiteEventManager/WebEventManager.svc/ProcessUnprocessedTimedEvents/"
        Private mTaskSchedulerServer As String = ""
        Private mTaskSchedulerDomain As String = ""
        Private mTaskSchedulerUserName As String = ""
        Private mTaskSchedulerPassword As String = ""
        Private mTaskSchedulerCredentialSettingName As String = "TASKSCHEDULER_CREDENTIAL"
        Private mTaskSchedulerActionSettingName As String = "TASKSCHEDULER_ACTION"
        Private mWebEventManagerUrlSettingName As String = "WEBEVENTMANAGER_URL"
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone

        ''' <summary>
        ''' Created lazily so a TimeZone object is only built when SetTask registers a task.
        ''' </summary>
        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

#End Region

#Region "Constructor"

        Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            LoadSettings()
        End Sub

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Starts from local defaults (localhost, current domain and user, empty password), then
        ''' lets each setting row that exists override them.
        ''' </summary>
        Private Sub LoadSettings()

            mTaskSchedulerCredential = " "
            mTaskSchedulerServer = "localhost"
            mTaskSchedulerDomain = Environment.UserDomainName
            mTaskSchedulerUserName = Environment.UserName

            Dim tempTaskSchedulerCredential = Session.Context.RndvSystem.FirstOrDefault(Function(ix) ix.SETTING_NAME = mTaskSchedulerCredentialSettingName)
            If tempTaskSchedulerCredential IsNot Nothing Then
                mTaskSchedulerCredential = tempTaskSchedulerCredential.SETTING_VALUE
                ' The value must read server;domain;user;password. Because empty entries are
                ' removed, "a;;b;c" gives three parts and throws, the same as a missing part.
                Dim arr = mTaskSchedulerCredential.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                If arr.Length <> 4 Then
                    Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("TaskSchedulerCredential"))
                End If
                mTaskSchedulerServer = arr(0)
                mTaskSchedulerDomain = arr(1)
                mTaskSchedulerUserName = arr(2)
                mTaskSchedulerPassword = arr(3)
            End If

            Dim tempTaskSchedulerActionPath = Session.Context.RndvSystem.FirstOrDefault(Function(ix) ix.SETTING_NAME = mTaskSchedulerActionSettingName)
            If tempTaskSchedulerActionPath IsNot Nothing Then
                mTaskSchedulerActionPath = tempTaskSchedulerActionPath.SETTING_VALUE
            End If

            Dim tempWebEventManagerUrl = Session.Context.RndvSystem.FirstOrDefault(Function(ix) ix.SETTING_NAME = mWebEventManagerUrlSettingName)
            If tempWebEventManagerUrl IsNot Nothing Then
                mWebEventManagerProcessUrl = tempWebEventManagerUrl.SETTING_VALUE
            End If

        End Sub

        ''' <summary>
        ''' A non-empty password, which only the credential setting can supply, selects an explicit
        ''' connection to the configured server. Otherwise the parameterless connection is used.
        ''' </summary>
        Private Function GetTaskService() As Microsoft.Win32.TaskScheduler.TaskService
            If Not String.IsNullOrEmpty(mTaskSchedulerPassword) Then
                Return New Microsoft.Win32.TaskScheduler.TaskService(mTaskSchedulerServer, mTaskSchedulerUserName, mTaskSchedulerDomain, mTaskSchedulerPassword, False)
            Else
                Return New Microsoft.Win32.TaskScheduler.TaskService()
            End If
        End Function

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Does nothing when a task for the same rounded slot already exists, so repeated calls for
        ''' times that round to one slot register only one task.
        ''' </summary>
        Public Sub SetTask(ByVal aValue As DateTimeOffset)

            Using service = GetTaskService()

                ' Seconds are dropped and the time is moved up to the next slot boundary. The
                ' resulting date is used for the trigger, the task name and the script argument
                ' alike.
                Dim lDateToRun = FixDate(aValue.DateTime)
                Dim lDateToRunString = String.Format("{0:" & ConstantValues.NormalDatePattern & "}", lDateToRun)

                ' The formatted slot time makes the name unique per slot, which is what the
                ' existence check above relies on.
                Dim lTaskName As String = String.Format("{0}-{1}", mTaskNameTemplate, lDateToRunString)
                Dim lTaskPath = String.Format("\{0}\{1}", mTaskFolderName, lTaskName)
                Dim lServicePath = String.Format("\{0}\{1}", mTaskFolderName, mServiceTaskName)

                If service.GetTask(lTaskPath) Is Nothing Then
                    Using td = service.NewTask()
                        td.RegistrationInfo.Description = lTaskName
                        td.RegistrationInfo.Date = TimeZone.ClientTimeZoneNow.Date
                        td.RegistrationInfo.Author = Environment.UserName
                        ' Each argument is wrapped in double quotes so values containing spaces
                        ' reach the script as single arguments.
                        Using action As Microsoft.Win32.TaskScheduler.ExecAction = New Microsoft.Win32.TaskScheduler.ExecAction(TaskSchedulerActionPath, String.Format("""{0}"" ""{1}"" ""{2}""", mWebEventManagerProcessUrl, lDateToRunString, Session.ConnectionName))
                            td.Actions.Add(action)

                            ' The folder is created on first use. It is then fetched again because
                            ' registration must happen through the folder object.
                            Dim lRndFolder = service.RootFolder.SubFolders.FirstOrDefault(Function(ix) ix.Name = mTaskFolderName)
                            If lRndFolder Is Nothing Then
                                service.RootFolder.CreateFolder(mTaskFolderName)
                                lRndFolder = service.GetFolder(mTaskFolderName)
                            End If

                            Using startTime As Microsoft.Win32.TaskScheduler.TimeTrigger = New Microsoft.Win32.TaskScheduler.TimeTrigger()
                                startTime.StartBoundary = lDateToRun
                                ' The five-second end boundary gives the trigger an expiry.
                                ' DeleteExpiredTaskAfter needs one, so the task removes itself ten
                                ' seconds after the window closes.
                                startTime.EndBoundary = lDateToRun.AddSeconds(5)
                                startTime.Enabled = True

                                td.Triggers.Add(startTime)
                                td.Settings.DeleteExpiredTaskAfter = New TimeSpan(0, 0, 10)

                                ' S4U runs the task without an interactive logon and without a
                                ' stored password.
                                lRndFolder.RegisterTaskDefinition(lTaskName, td, Microsoft.Win32.TaskScheduler.TaskCreation.CreateOrUpdate, Nothing, Nothing, Microsoft.Win32.TaskScheduler.TaskLogonType.S4U)

                                ' The fallback task is only checked for after a new slot task is
                                ' registered, so it is created at most once per missing instance.
                                If service.GetTask(lServicePath) Is Nothing Then
                                    CreateServiceTask()
                                End If

                            End Using
                        End Using
                    End Using
                End If

            End Using

        End Sub

        ''' <summary>
        ''' Opens its own connection instead of reusing the caller's, and returns without change if
        ''' the fallback task already exists.
        ''' </summary>
        Private Sub CreateServiceTask()

            Using service = GetTaskService()

                Dim lTaskName As String = String.Format("{0}", mServiceTaskName)
                Dim lTaskPath = String.Format("\{0}\{1}", mTaskFolderName, lTaskName)

                If service.GetTask(lTaskPath) Is Nothing Then
                    Using td = service.NewTask()
                        td.RegistrationInfo.Description = lTaskName
                        td.RegistrationInfo.Author = Environment.UserName
                        td.RegistrationInfo.Date = DateTime.Now
                        Using action As Microsoft.Win32.TaskScheduler.ExecAction = New Microsoft.Win32.TaskScheduler.ExecAction(TaskSchedulerServicePath, String.Format("""{0}"" ""{1}""", mWebEventManagerFixUrl, Session.ConnectionName))
                            td.Actions.Add(action)

                            Dim lRndFolder = service.GetFolder(mTaskFolderName)
                            If lRndFolder Is Nothing Then
                                service.RootFolder.CreateFolder(mTaskFolderName)
                                lRndFolder = service.GetFolder(mTaskFolderName)
                            End If

                            Using startTime As Microsoft.Win32.TaskScheduler.DailyTrigger = New Microsoft.Win32.TaskScheduler.DailyTrigger()
                                ' Starts today at 22:00 local time and repeats every day. If 22:00
                                ' has already passed, the first run is the next day.
                                startTime.StartBoundary = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, 22, 0, 0)
                                startTime.DaysInterval = 1
                                startTime.Enabled = True

                                td.Triggers.Add(startTime)
                                ' Runs with the highest privileges and the Group logon type, with
                                ' no user or password passed at registration.
                                td.Principal.RunLevel = Microsoft.Win32.TaskScheduler.TaskRunLevel.Highest
                                lRndFolder.RegisterTaskDefinition(lTaskName, td, Microsoft.Win32.TaskScheduler.TaskCreation.CreateOrUpdate, Nothing, Nothing, Microsoft.Win32.TaskScheduler.TaskLogonType.Group)

                            End Using
                        End Using
                    End Using
                End If

            End Using

        End Sub

        ''' <summary>
        ''' Rounds up to the next multiple of ConstantValues.TimedEventManagerTaskSize minutes, so a
        ''' time is never moved earlier. With a size of 15, 10:07 gives 8 minutes, ceil(8/15)=1, so
        ''' 10:15. A minute already on a boundary also moves forward: 10:15 gives 16 and then 10:30.
        ''' Only minute zero stays put, so 10:00 remains 10:00, and 10:59 becomes 11:00 because
        ''' AddMinutes carries into the hour.
        ''' </summary>
        Function FixDate(ByVal aValue As Date) As Date
            FixDate = aValue.Date
            FixDate = FixDate.AddHours(aValue.Hour)
            ' Adding one to any non-zero minute is what pushes an exact boundary such as 15 into
            ' the following slot.
            Dim lMinutes = If(aValue.Minute > 0, aValue.Minute + 1, aValue.Minute)
            FixDate = FixDate.AddMinutes(Math.Ceiling(lMinutes / ConstantValues.TimedEventManagerTaskSize) * ConstantValues.TimedEventManagerTaskSize)
        End Function

#End Region

    End Class

End Namespace
