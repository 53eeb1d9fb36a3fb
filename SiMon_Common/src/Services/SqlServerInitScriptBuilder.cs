/*
 * Builds a SQL Server script that creates an admin login and three application databases. It
 * returns either the script text or an error through the OneOf-based ScriptBuilderResult. Callers
 * set the admin name and password through the fluent setters before calling CreateInitScript. The
 * StringBuilder extensions write each statement followed by a GO batch separator, so the script is
 * meant for tools that understand GO rather than for a single T-SQL execution.
 */
using System;
using System.Text;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.ReturnValues;
using SiMon_Common.Extensions;
using OneOf;
using OneOf.Types;

namespace SiMon_Common.Services {
    public partial class ScriptBuilderResult : OneOfBase<Success<string>, Error<ErrorData>> {
        /// <summary>
        /// The two implicit conversions let a method typed as ScriptBuilderResult return a
        /// Success&lt;string&gt; or an Error&lt;ErrorData&gt; directly.
        /// </summary>
        public ScriptBuilderResult(OneOf<Success<string>, Error<ErrorData>> input) : base(input) { }
        public static implicit operator ScriptBuilderResult(Success<string> value) => new(value);
        public static implicit operator ScriptBuilderResult(Error<ErrorData> value) => new(value);
    }



    public class SqlServerInitScriptBuilder
    {
        private const string _MasterDatabase = "master";
        private const string _ConfigDatabase = "simonc";
        private const string _HistoryDatabase = "simonh";
        private const string _DataDatabase = "simond";

        /// <summary>
        /// Reused for every call and cleared at the start of each one, so calling CreateInitScript
        /// again does not append to earlier output.
        /// </summary>
        private readonly StringBuilder _Builder = new StringBuilder();

        private string _AdminUsername = "";
        private string _AdminPassword = "";

        public SqlServerInitScriptBuilder() {
        }

        
        public SqlServerInitScriptBuilder SetAdminUser(string username) {
            _AdminUsername = username;
            return this;
        }

        public SqlServerInitScriptBuilder SetAdminPassword(string password) {
            _AdminPassword = password;
            return this;
        }

        public ScriptBuilderResult CreateInitScript() {
            StringBuilder builder = _Builder;
            builder.Clear();

            string username = _AdminUsername;
            string password = _AdminPassword;

            // A blank name or password returns an error before anything is appended, leaving the
            // builder empty.
            if (String.IsNullOrWhiteSpace(username)) return new ErrorData("Set admin username").AsError();
            if (String.IsNullOrWhiteSpace(password)) return new ErrorData("Set admin password").AsError();
            
            builder.UseDB(_MasterDatabase);
            builder.CreateSystemUser(username, password);

            // CreateDatabase ends by switching into the new database. Each following USE of master
            // puts the context back, so every creation and the end of the script run from master.
            builder.CreateDatabase(_ConfigDatabase);
            builder.UseDB(_MasterDatabase);

            builder.CreateDatabase(_HistoryDatabase);
            builder.UseDB(_MasterDatabase);

            builder.CreateDatabase(_DataDatabase);
            builder.UseDB(_MasterDatabase);

            return builder.ToString().AsSuccess();
        }
    }



    static class StringBuilderExtensions {

        /// <summary>
        /// Guarded by IF NOT EXISTS, so running the script again leaves an existing login
        /// unchanged. The login is created with the password policy check turned off and is added
        /// to the sysadmin server role.
        /// </summary>
        internal static StringBuilder CreateSystemUser(this StringBuilder builder, string username, string password) {
            // The name is escaped twice: as a string literal for the sys.sql_logins lookup, and as
            // a bracketed identifier for CREATE and ALTER.
            string literalUsername = EscapeLiteral(username);
            string bracketUsername = EscapeIdentifier(username);
            string literalPassword = EscapeLiteral(password);
            builder.Append("IF NOT EXISTS (SELECT * FROM sys.sql_logins WHERE name = '").Append(literalUsername).AppendLine("')");
            builder.AppendLine("BEGIN");
            builder.Append("CREATE LOGIN [").Append(bracketUsername).Append("] WITH PASSWORD = '").Append(literalPassword).AppendLine("', CHECK_POLICY = OFF;");
            builder.Append("ALTER SERVER ROLE [sysadmin] ADD MEMBER [").Append(bracketUsername).AppendLine("];");            
            builder.AppendLine("END");
            builder.Commit();
            return builder;
        }

        internal static StringBuilder CreateDatabase(this StringBuilder builder, string database) {
            builder.Append("IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = '").Append(database).AppendLine("')");
            builder.AppendLine("BEGIN");
            builder.Append("CREATE DATABASE [").Append(database).AppendLine("];");
            builder.AppendLine("END");
            builder.Commit().UseDB(database);
            return builder;
        }

        internal static StringBuilder UseDB(this StringBuilder builder, string db) {
            builder.Append("USE [").Append(db).AppendLine("];");
            builder.Commit();
            return builder;
        }

        /// <summary>
        /// GO ends the batch so that each block runs separately, and the blank line only separates
        /// blocks in the text.
        /// </summary>
        internal static StringBuilder Commit(this StringBuilder builder) {
            builder.AppendLine("GO");
            builder.AppendLine();
            return builder;
        }

        private static string EscapeLiteral(string value) {
            // Doubles single quotes for a quoted T-SQL literal, for example O'Neil becomes
            // O''Neil; null becomes an empty string.
            return (value ?? "").Replace("'", "''");
        }

        private static string EscapeIdentifier(string value) {
            // Doubles closing brackets inside a [bracketed] identifier, for example a]b becomes
            // a]]b.
            return (value ?? "").Replace("]", "]]");
        }
    }
}
