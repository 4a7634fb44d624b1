namespace RnD.Common.WindowsTaskScheduler
{
    using System;
    using System.Linq;
    using Exceptions;
    using Microsoft.Win32.TaskScheduler;
    using LorriVio.Logger;

    /// <summary>
    ///     'Opcenter RD&L' <b>folder is created automatically!</b>
    /// </summary>
    public static class Tasks
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(Tasks));
        public const string TaskFolderName = "Opcenter RD&L";

        public static void Schedule(string aTaskName, DateTime aExecutionDate, string aPath, string aUserName, string aPassword, string[] aArguments, string aDescription = "", TimeSpan? aDeleteTaskAfterExpiration = null, bool aUseDefaultSettings = false)
        {
            // With default settings the service connects under the current process identity;
            // otherwise the account is split into user and domain, and the password is passed.
            using (TaskService lTaskService = aUseDefaultSettings ? new TaskService() : new TaskService(null, GetUsername(aUserName), GetDomain(aUserName), aPassword))
            {
                try
                {
                    TaskDefinition lTask = lTaskService.NewTask();

                    lTask.Principal.LogonType = TaskLogonType.InteractiveToken;

                    // Without a value the task is deleted one minute after it expires; the
                    // trigger's end boundary sets that expiry.
                    lTask.Settings.DeleteExpiredTaskAfter = aDeleteTaskAfterExpiration == null ? new TimeSpan(0, 1, 0) : aDeleteTaskAfterExpiration.Value;

                    lTask.RegistrationInfo.Description = aDescription;

                    // Each argument is wrapped in double quotes and joined by spaces, so ["a b",
                    // "c"] gives "a b" "c"; an empty array gives no arguments.
                    var lArguments = aArguments.Any() ? "\"" + string.Join("\" \"", aArguments) + "\"" : string.Empty;

                    RegisterAction(lTask, aPath, lArguments);
                    RegisterTrigger(lTask, aExecutionDate);

                    TaskFolder lTaskFolder = GetTaskFolder(lTaskService);

                    if (aUseDefaultSettings)
                    {
                        // Default settings register under the current user name with S4U logon and
                        // no password; otherwise the given account and password are stored.
                        lTaskFolder.RegisterTaskDefinition(aTaskName, lTask, TaskCreation.CreateOrUpdate, Environment.UserName, null, TaskLogonType.S4U);
                    }
                    else
                    {
                        lTaskFolder.RegisterTaskDefinition(aTaskName, lTask, TaskCreation.CreateOrUpdate, aUserName, aPassword, TaskLogonType.Password);
                    }

                    Log.InfoFormat("Windows scheduled task <{0}> has been scheduled for <{1}> with executable <{2}> and arguments <{3}>.", aTaskName, aExecutionDate, aPath, lArguments);
                }
                catch (Exception ex)
                {
                    Log.Error($"An unexpected error occurred while creating windows scheduled task with name <{aTaskName}>, execution date <{aExecutionDate}> and executable path <{aPath}>.", ex);
                    // throw; keeps the original stack trace after logging.
                    throw;
                }
            }
        }

        public static void RemoveTask(string aTaskName, string aUsername, string aPassword, bool aUseDefaultSettings = false)
        {
            using (TaskService lTaskService = aUseDefaultSettings ? new TaskService() : new TaskService(null, GetUsername(aUsername), GetDomain(aUsername), aPassword))
            {
                try
                {
                    TaskFolder lTaskFolder = GetTaskFolder(lTaskService);

                    // A task that does not exist is not an error; nothing happens.
                    if (lTaskFolder.Tasks.Exists(aTaskName))
                    {
                        lTaskFolder.DeleteTask(aTaskName, true);
                        Log.InfoFormat("Windows scheduled task with name <{0}> has been removed.", aTaskName);
                    }
                }
                catch (Exception ex)
                {
                    Log.Error($"An unexpected error occurred while removing windows scheduled task <{aTaskName}>.", ex);
                    throw;
                }
            }
        }

        public static TaskFolder GetTaskFolder(TaskService aTaskService)
        {
            // Schedule and RemoveTask both locate tasks through this folder, so RemoveTask does
            // not find a task registered elsewhere.
            return aTaskService.RootFolder.SubFolders.Exists(TaskFolderName) 
                ? aTaskService.RootFolder.SubFolders[TaskFolderName] 
                : aTaskService.RootFolder.CreateFolder(TaskFolderName, null, true);
        }

        private static void RegisterAction(TaskDefinition aTask, string aPath, string aArguments)
        {
            // Environment variables in the path are expanded on this machine before registration,
            // so %WINDIR% becomes the Windows directory.
            ExecAction lExecAction = new ExecAction(Environment.ExpandEnvironmentVariables(aPath), aArguments, null);

            // Clearing first leaves exactly one action on the definition.
            if (aTask.Actions.Count > 0)
            {
                // Remove any previous settings for Action
                aTask.Actions.Clear();
            }

            aTask.Actions.Add(lExecAction);
        }

        private static void RegisterTrigger(TaskDefinition aTask, DateTime aExecutionDate)
        {
            // The trigger fires at aExecutionDate and expires five minutes later, which starts the
            // deletion delay set in Schedule.
            TimeTrigger lTimeTrigger = new TimeTrigger
            {
                StartBoundary = aExecutionDate,
                EndBoundary = aExecutionDate.AddMinutes(5)
            };

            if (aTask.Triggers.Count > 0)
            {
                // Remove any previous settings for Trigger
                aTask.Triggers.Clear();
            }

            aTask.Triggers.Add(lTimeTrigger);
        }

        private static string GetDomain(string aUsername)
        {
            string[] lTemp = aUsername.Split('\\');
            // DOM\bob gives DOM; a name without a backslash gets the local machine name as its
            // domain.
            return lTemp.Length == 1 ? Environment.MachineName : lTemp[0];
        }

        private static string GetUsername(string aUsername)
        {
            string[] lTemp = aUsername.Split('\\');
            // DOM\bob gives bob; a name without a backslash is returned whole.
            return lTemp.Length == 1 ? aUsername : lTemp[lTemp.Length - 1];
        }
    }
}
