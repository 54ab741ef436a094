// Stand-in for Enterprise Library's Data block (Microsoft.Practices.EnterpriseLibrary.Data), which
// no package registry here serves. Only the members the data layer calls, doing the real work
// through System.Data.SqlClient: commands are SqlCommands and readers are the provider's own
// SqlDataReader, since every caller casts to those types.
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    public abstract class Database
    {
        private readonly string connectionString;

        protected Database(string connectionString)
        {
            this.connectionString = connectionString;
        }

        public DbConnection CreateConnection()
        {
            // Every connection is a SqlConnection whatever the subclass, where the library's
            // Database builds its connections through the DbProviderFactory passed to its
            // constructor.
            return new SqlConnection(connectionString);
        }

        public DbCommand GetSqlStringCommand(string query)
        {
            return new SqlCommand(query) { CommandType = CommandType.Text };
        }

        public void AddInParameter(DbCommand command, string name, DbType dbType, object value)
        {
            var parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = dbType;
            parameter.Direction = ParameterDirection.Input;
            parameter.Value = value ?? System.DBNull.Value;
            command.Parameters.Add(parameter);
        }

        public DataSet ExecuteDataSet(DbCommand command)
        {
            return ExecuteDataSet(command, null);
        }

        public DataSet ExecuteDataSet(DbCommand command, DbTransaction transaction)
        {
            var dataSet = new DataSet();
            Run(command, transaction, () => new SqlDataAdapter((SqlCommand)command).Fill(dataSet));
            return dataSet;
        }

        public DataSet ExecuteDataSet(CommandType commandType, string commandText)
        {
            var command = GetSqlStringCommand(commandText);
            command.CommandType = commandType;
            return ExecuteDataSet(command);
        }

        public int ExecuteNonQuery(DbCommand command)
        {
            return ExecuteNonQuery(command, null);
        }

        public int ExecuteNonQuery(DbCommand command, DbTransaction transaction)
        {
            return Run(command, transaction, command.ExecuteNonQuery);
        }

        public IDataReader ExecuteReader(DbCommand command)
        {
            return ExecuteReader(command, null);
        }

        /// <summary>Without a transaction the reader owns its connection and closes it when closed.</summary>
        public IDataReader ExecuteReader(DbCommand command, DbTransaction transaction)
        {
            if (transaction != null)
            {
                Attach(command, transaction);
                return command.ExecuteReader();
            }
            var connection = CreateConnection();
            command.Connection = connection;
            connection.Open();
            try
            {
                return command.ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch
            {
                connection.Close();
                throw;
            }
        }

        private static void Attach(DbCommand command, DbTransaction transaction)
        {
            command.Connection = transaction.Connection;
            command.Transaction = transaction;
        }

        /// <summary>Runs on the transaction's connection, or on a connection of its own opened and closed here.</summary>
        private T Run<T>(DbCommand command, DbTransaction transaction, System.Func<T> action)
        {
            if (transaction != null)
            {
                Attach(command, transaction);
                return action();
            }
            using (var connection = CreateConnection())
            {
                command.Connection = connection;
                connection.Open();
                try
                {
                    return action();
                }
                finally
                {
                    command.Connection = null;
                }
            }
        }
    }
}
