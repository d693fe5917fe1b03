/*
 * Declares the COM IOleServiceProvider interface, through which an object hands out a service
 * identified by guidService, typed as the interface riid.
 */
using System;
using System.Runtime.InteropServices;
namespace OperatingSystemDependencies.Interfaces
{
    // https://learn.microsoft.com/en-us/windows/win32/api/docobj/nn-docobj-ioleserviceprovider
    [ComImport, ComVisible(true), 
    Guid("6D5140C1-7436-11CE-8034-00AA006009FA"), 
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IOleServiceProvider
    {
        /// <summary>
        /// Returns the HRESULT as an int instead of throwing; the object found is written back into
        /// ppvObject.
        /// </summary>
        [PreserveSig]
        int QueryService(
            [In] ref Guid guidService,
            [In] ref Guid riid,
            [MarshalAs(UnmanagedType.Interface)] ref Object ppvObject);
    }//End of interface IOleServiceProvider
}//End of namespace OperatingSystemDependencies.Interfaces
