/*
 * Holds an extension's display name, host object and order, set once by the constructor and
 * exposed through read-only properties.
 */
using System.Diagnostics;
using CalsaFen.HostExtensibility.Abstractions;
namespace CalsaFen.HostExtensibility.Implementations
{
    internal class ExtensionInfo : ExtensionBase
    {
        /// <summary>
        /// The backing fields are hidden from the debugger so each value shows only once, through
        /// its property.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly string displayName;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly HostObject host;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly int order;
        public ExtensionInfo(string displayName, HostObject host, int order)
        {
            this.displayName = displayName;
            this.host = host;
            this.order = order;
        }
        public string DisplayName => this.displayName;
        public HostObject Host => this.host;
        public int Order => this.order;
    }
}
