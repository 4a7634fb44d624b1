// Stand-in for the DistributedLock package (not served): a named SQL Server application lock
// (sp_getapplock / sp_releaseapplock) held on a given connection or transaction.
using System;
using System.Data;

namespace Medallion.Threading.Sql
{
    public sealed class SqlDistributedLock
    {
        private readonly string mLockName;
        private readonly IDbConnection mConnection;
        private readonly IDbTransaction mTransaction;

        public SqlDistributedLock(string lockName, IDbConnection connection)
        {
            // The name goes to sp_getapplock as given, unlike the package, which rejects or
            // shortens names too long for SQL Server's application locks.
            mLockName = lockName ?? throw new ArgumentNullException(nameof(lockName));
            mConnection = connection ?? throw new ArgumentNullException(nameof(connection));
        }

        public SqlDistributedLock(string lockName, IDbTransaction transaction)
        {
            mLockName = lockName ?? throw new ArgumentNullException(nameof(lockName));
            mTransaction = transaction ?? throw new ArgumentNullException(nameof(transaction));
            mConnection = transaction.Connection;
        }

        /// <summary>Blocks until the lock is held (or the timeout passes); disposing the handle releases it.</summary>
        public IDisposable Acquire(TimeSpan? timeout = null)
        {
            // This stub's Acquire takes no cancellation token, unlike the package's Acquire; as
            // there, a null timeout waits without limit (-1).
            int lTimeoutMs = timeout.HasValue ? (int)timeout.Value.TotalMilliseconds : -1;
            int lResult = Execute("sp_getapplock", lTimeoutMs);
            if (lResult == -1)
            {
                throw new TimeoutException("Timed out waiting for the lock '" + mLockName + "'.");
            }
            if (lResult < 0)
            {
                throw new InvalidOperationException("sp_getapplock failed for the lock '" + mLockName + "' (result " + lResult + ").");
            }
            return new Handle(this);
        }

        private string Owner => mTransaction == null ? "Session" : "Transaction";

        private int Execute(string procedure, int? timeoutMs)
        {
            using (IDbCommand lCommand = mConnection.CreateCommand())
            {
                lCommand.Transaction = mTransaction;
                lCommand.CommandType = CommandType.StoredProcedure;
                lCommand.CommandText = procedure;
                lCommand.CommandTimeout = 0;
                AddParameter(lCommand, "@Resource", mLockName);
                AddParameter(lCommand, "@LockOwner", Owner);
                if (timeoutMs.HasValue)
                {
                    AddParameter(lCommand, "@LockMode", "Exclusive");
                    AddParameter(lCommand, "@LockTimeout", timeoutMs.Value);
                }
                IDbDataParameter lReturn = lCommand.CreateParameter();
                lReturn.ParameterName = "@Result";
                lReturn.DbType = DbType.Int32;
                lReturn.Direction = ParameterDirection.ReturnValue;
                lCommand.Parameters.Add(lReturn);
                lCommand.ExecuteNonQuery();
                return Convert.ToInt32(lReturn.Value);
            }
        }

        private static void AddParameter(IDbCommand command, string name, object value)
        {
            IDbDataParameter lParameter = command.CreateParameter();
            lParameter.ParameterName = name;
            lParameter.Value = value;
            command.Parameters.Add(lParameter);
        }

        private sealed class Handle : IDisposable
        {
            private SqlDistributedLock mLock;

            public Handle(SqlDistributedLock owner)
            {
                mLock = owner;
            }

            public void Dispose()
            {
                var lLock = System.Threading.Interlocked.Exchange(ref mLock, null);
                // A transaction-owned lock ends with its transaction; release it only while that is still open.
                if (lLock != null && lLock.mConnection.State == ConnectionState.Open && (lLock.mTransaction == null || lLock.mTransaction.Connection != null))
                {
                    lLock.Execute("sp_releaseapplock", null);
                }
            }
        }
    }
}
