/*
 * Mirrors the 16-byte native VARIANT so COM calls such as IDispatch.Invoke can pass and return
 * typed values. The vt field names the type, and every value field starts at offset 8, so the
 * value fields overlap like a C union and only the one matching vt is meaningful. SetObject writes
 * a managed value together with its vt, while GetObject hands the raw bytes to the interop
 * marshaller to get a managed object back.
 */
using System;
using System.Runtime.InteropServices;
namespace OperatingSystemDependencies.Interfaces
{
    //https://learn.microsoft.com/en-us/windows/win32/api/oaidl/ns-oaidl-variant
    [System.Reflection.Obfuscation(
    Feature = "renaming",
    Exclude = true,
    ApplyToMembers = true,
    StripAfterObfuscation = true)]
    [StructLayout(LayoutKind.Explicit, Size = 16)] //16-Bytes-Struktur
    public struct VARIANT
    {
        //The vt field indicates the variant type. See the VARIANT type constants.
        [FieldOffset(0)]
        public ushort vt;
        /// <summary>
        /// The three reserved words fill bytes 2 to 7, so the value starts at offset 8.
        /// </summary>
        [FieldOffset(2)]
        public ushort wReserved1;
        [FieldOffset(4)]
        public ushort wReserved2;
        [FieldOffset(6)]
        public ushort wReserved3;
        //Value:
        [FieldOffset(8)]
        public long llVal;
        /// <summary>
        /// Writing any of these overlapping fields overwrites the low bytes of the others; a
        /// narrower write leaves the higher bytes of the range 8 to 15 as they were.
        /// </summary>
        [FieldOffset(8)]
        public int lVal;
        [FieldOffset(8)]
        public short iVal;
        [FieldOffset(8)]
        public sbyte bVal;        
        [FieldOffset(8)]
        public ulong ullVal;
        [FieldOffset(8)]
        public uint ulVal;
        [FieldOffset(8)]
        public ushort uiVal;
        [FieldOffset(8)]
        public byte ubVal;
        [FieldOffset(8)]
        public bool boolVal;
        [FieldOffset(8)]
        public IntPtr bstrVal; //Unicode string (BSTR)
        [FieldOffset(8)]
        public float fltVal;
        [FieldOffset(8)]
        public double dblVal;        
        [FieldOffset(8)]
        public IntPtr ptrVal;
        #region Obfuscation-compatible member methods
        /// <summary>
        /// Copies this struct into 16 bytes of COM task memory and lets
        /// Marshal.GetObjectForNativeVariant build a managed object from it according to vt, for
        /// example an int for VT_I4.
        /// </summary>
        public object GetObject()
        {
            object obj = null;
            //https://stackoverflow.com/questions/29209592/converting-a-com-idispatch-object-to-c-sharp-dynamic-object
            // Allocate memory
            IntPtr memory = Marshal.AllocCoTaskMem(16);
            // Copy the data
            Marshal.StructureToPtr(this, memory, false);
            // The finally block frees the buffer even when the conversion throws.
            try
            {
                // Convert the memory
                obj = Marshal.GetObjectForNativeVariant(memory);
            }
            finally
            {
                // Free the allocated memory
                Marshal.FreeCoTaskMem(memory);
            }
            return obj;
        }

        /// <summary>
        /// Sets vt and the matching value field from a boxed value chosen by typeCode. Each case
        /// unboxes with an exact cast, so value must be boxed as that very type: a boxed int 5
        /// passed with TypeCode.Int16 throws InvalidCastException.
        /// </summary>
        public void SetObject(TypeCode typeCode, object value)
        {
            switch (typeCode)
            {
                case TypeCode.Boolean:
                    this.vt = (ushort)VarEnum.VT_BOOL; //VARENUM = 11
                    this.boolVal = (bool)value;
                    break;
                case TypeCode.SByte:
                    this.vt = (ushort)VarEnum.VT_I1; //VARENUM = 16
                    this.bVal = (sbyte)value;
                    break;
                case TypeCode.Byte:
                    this.vt = (ushort)VarEnum.VT_UI1; //VARENUM = 17
                    this.ubVal = (byte)value;
                    break;
                case TypeCode.Int16:
                    this.vt = (ushort)VarEnum.VT_I2; //VARENUM = 2
                    this.iVal = (short)value;
                    break;
                case TypeCode.UInt16:
                    this.vt = (ushort)VarEnum.VT_UI2; //VARENUM = 18
                    this.uiVal = (ushort)value;
                    break;
                case TypeCode.Int32:
                    this.vt = (ushort)VarEnum.VT_I4; //VARENUM = 3
                    this.lVal = (int)value;
                    break;
                case TypeCode.UInt32:
                    this.vt = (ushort)VarEnum.VT_UI4; //VARENUM = 19
                    this.ulVal = (uint)value;
                    break;
                case TypeCode.Int64:
                    this.vt = (ushort)VarEnum.VT_I8; //VARENUM = 20
                    this.llVal = (long)value;
                    break;
                case TypeCode.UInt64:
                    this.vt = (ushort)VarEnum.VT_UI8; //VARENUM = 21
                    this.ullVal = (ulong)value;
                    break;
                case TypeCode.Single:
                    this.vt = (ushort)VarEnum.VT_R4; //VARENUM = 4
                    this.fltVal = (float)value;
                    break;
                case TypeCode.Double:
                    this.vt = (ushort)VarEnum.VT_R8; //VARENUM = 5
                    this.dblVal = (double)value;
                    break;
                case TypeCode.String:
                    this.vt = (ushort)VarEnum.VT_BSTR; //VARENUM = 8
                    this.bstrVal = (IntPtr)value;
                    break;
                // Any other type code, such as Decimal or DateTime, leaves the struct unchanged,
                // including its previous vt.
                default:
                    break;
            }
        }
        #endregion
    }//End of struct VARIANT
}//End of namespace OperatingSystemDependencies.Interfaces
