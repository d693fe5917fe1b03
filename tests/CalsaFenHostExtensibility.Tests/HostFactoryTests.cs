/*
 * Checks that HostFactory.Create wraps the operating system, VBE and add-in it is given into an
 * IAddInHost that exposes those same instances. It also checks that a second call with the same
 * arguments returns a different host, so no host is cached.
 */
using CalsaFen.HostExtensibility.Abstractions;
using CalsaFen.HostExtensibility.Implementations;
using OperatingSystemDependencies.Systems.Real;
using VBClassicExtensibility;
using Xunit;
namespace CalsaFen.HostExtensibility.Tests
{
    public class HostFactoryTests
    {
        [Fact]
        public void CreateBuildsANewHostFromItsArgumentsOnEveryCall()
        {
            var operatingSystem = new RealOperatingSystem();
            var vbe = new VBE();
            var addIn = new AddIn();

            IAddInHost host = HostFactory.Create(operatingSystem, vbe, addIn);

            Assert.Same(operatingSystem, host.OperatingSystem);
            Assert.Same(vbe, host.Vbe);
            Assert.Same(addIn, host.AddIn);
            Assert.NotSame(host, HostFactory.Create(operatingSystem, vbe, addIn));
        }
    }
}
