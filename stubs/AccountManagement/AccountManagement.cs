// Stand-in for System.DirectoryServices.AccountManagement, which Mono lacks. There is no machine or domain account
// store to ask here, so ValidateCredentials refuses every user.
using System;

namespace System.DirectoryServices.AccountManagement
{
    public enum ContextType { Machine = 0, Domain = 1, ApplicationDirectory = 2 }

    public class PrincipalContext : IDisposable
    {
        public PrincipalContext(ContextType contextType) { ContextType = contextType; }
        public PrincipalContext(ContextType contextType, string name) { ContextType = contextType; Name = name; }
        public ContextType ContextType { get; }
        public string Name { get; }
        public bool ValidateCredentials(string userName, string password) => false;
        public void Dispose() { }
    }
}
