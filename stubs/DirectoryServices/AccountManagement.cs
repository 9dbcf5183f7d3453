// Stand-in for System.DirectoryServices.AccountManagement (an Active Directory domain controller can't be had here): the
// members that Lanletia.Shared.Libraries.Authentication calls. The directory is a tab-separated file named by the environment
// variable LANLETIA_DIRECTORY (else directory.tsv in the current folder), one account a line:
// domain, account, password, display name, e-mail, groups (comma-separated). A domain with no line does not answer.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace System.DirectoryServices.AccountManagement
{
    public enum ContextType { Domain = 1 }

    public enum ContextOptions { Negotiate = 1 }

    public class PrincipalServerDownException : Exception
    {
        public PrincipalServerDownException(string message) : base(message) { }
    }

    public class PrincipalContext : IDisposable
    {
        internal readonly List<string[]> Accounts;

        public PrincipalContext(ContextType contextType, string name) : this(contextType, name, null, null) { }

        public PrincipalContext(ContextType contextType, string name, string userName, string password)
        {
            var file = Environment.GetEnvironmentVariable("LANLETIA_DIRECTORY") ?? "directory.tsv";
            Accounts = (File.Exists(file) ? File.ReadAllLines(file) : new string[0])
                .Select(l => l.Split('\t')).Where(f => f.Length >= 3 && string.Equals(f[0], name, StringComparison.OrdinalIgnoreCase)).ToList();
            if (Accounts.Count == 0) throw new PrincipalServerDownException("The server could not be contacted: " + name);
            if (password != null && !ValidateCredentials(userName, password)) throw new UnauthorizedAccessException("The user name or password is incorrect.");
        }

        internal string[] Find(string account) =>
            Accounts.FirstOrDefault(f => string.Equals(f[1], account, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// The options are ignored here, while the real method binds with them.
        /// </summary>
        public bool ValidateCredentials(string userName, string password, ContextOptions options) => ValidateCredentials(userName, password);

        public bool ValidateCredentials(string userName, string password)
        {
            var a = Find(userName ?? "");
            return a != null && !string.IsNullOrEmpty(password) && a[2] == password;
        }

        public void Dispose() { }
    }

    public class Principal
    {
        public string Name { get; set; }
        public string SamAccountName { get; set; }
        public string DisplayName { get; set; }
        public Guid? Guid { get; set; }
    }

    public class GroupPrincipal : Principal { }

    public class PrincipalSearchResult<T> : IEnumerable<T>, IDisposable
    {
        private readonly List<T> items;
        internal PrincipalSearchResult(IEnumerable<T> items) { this.items = items.ToList(); }
        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
        public void Dispose() { }
    }

    public class UserPrincipal : Principal
    {
        private string[] groups = new string[0];

        public UserPrincipal(PrincipalContext context) { }

        /// <summary>
        /// The password and enabled arguments are ignored here, while the real constructor applies
        /// them to the account that a later Save creates.
        /// </summary>
        public UserPrincipal(PrincipalContext context, string samAccountName, string password, bool enabled)
        {
            SamAccountName = Name = samAccountName;
        }

        public string EmailAddress { get; set; }

        public static UserPrincipal FindByIdentity(PrincipalContext context, string identityValue)
        {
            var a = context.Find(identityValue ?? "");
            if (a == null) return null;
            // Here Guid is an MD5 hash of the domain and account, not the object GUID that the
            // directory stores.
            return new UserPrincipal(context, a[1], null, true)
            {
                Guid = new Guid(Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(a[0] + "\\" + a[1]))),
                DisplayName = a.Length > 3 ? a[3] : null,
                EmailAddress = a.Length > 4 ? a[4] : null,
                groups = a.Length > 5 ? a[5].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries) : new string[0]
            };
        }

        /// <summary>
        /// Only the groups listed on the account's line are returned, while the real method also
        /// returns groups gained through nested membership.
        /// </summary>
        public PrincipalSearchResult<Principal> GetAuthorizationGroups() =>
            new PrincipalSearchResult<Principal>(groups.Select(g => new GroupPrincipal { Name = g, SamAccountName = g }));
    }
}
