/*
 * Declares the COM IDispatch interface so managed code can look up members of an automation object
 * by name and call them late-bound. GetIDsOfNames turns names into dispatch IDs, and Invoke takes
 * one of those IDs with packed arguments and returns the result in a VARIANT. Each method returns
 * its HRESULT as an int instead of throwing, so callers must check it.
 */
using System;
using System.Runtime.InteropServices;
namespace OperatingSystemDependencies.Interfaces
{
    //https://learn.microsoft.com/en-us/windows/win32/api/oaidl/nn-oaidl-idispatch
    //https://learn.microsoft.com/en-us/windows/win32/api/oaidl/nf-oaidl-idispatch-invoke
    [System.Reflection.Obfuscation(
    Feature = "renaming",
    Exclude = true,
    ApplyToMembers = true,
    StripAfterObfuscation = true)]
    [ComImport]
    [GuidAttribute("00020400-0000-0000-C000-000000000046")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IDispatch
    {
        //IDispatch methods

        [PreserveSig]
        int GetTypeInfoCount(out int typeInfoCount);

        [PreserveSig]
        int GetTypeInfo(
            [MarshalAs(UnmanagedType.U4)] int typeInfoIndex,
            [MarshalAs(UnmanagedType.U4)] int lcid,
            out System.Runtime.InteropServices.ComTypes.ITypeInfo typeInfo);

        /// <summary>
        /// Fills rgDispId with one dispatch ID per entry of rgsNames; cNames gives the count, so
        /// rgDispId must have at least that many elements.
        /// </summary>
        [PreserveSig]
        int GetIDsOfNames(
            ref Guid riid,
            [MarshalAs(
                  UnmanagedType.LPArray, ArraySubType = UnmanagedType.LPWStr)] string[] rgsNames,
            int cNames,
            int lcid,
            [MarshalAs(UnmanagedType.LPArray)]  int[] rgDispId
        );

        [PreserveSig]
        int Invoke(int dispIdMember, ref Guid riid, uint lcid, ushort wFlags,
          ref System.Runtime.InteropServices.ComTypes.DISPPARAMS pDispParams, out VARIANT pVarResult,
          ref System.Runtime.InteropServices.ComTypes.EXCEPINFO pExcepInfo, IntPtr[] pArgErr);
    }//End of interface IDispatch
}//End of namespace OperatingSystemDependencies.Interfaces
