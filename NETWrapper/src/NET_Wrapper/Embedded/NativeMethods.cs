/*
 * Declares kernel32 entry points for opening, reading and closing files through P/Invoke, plus a
 * SafeHandle subclass that owns what CreateFile returns. CreateFile hands back a MySafeFileHandle,
 * ReadFile takes that handle, and when the handle is disposed or finalized the runtime calls
 * ReleaseHandle, which passes the raw value to CloseHandle.
 */
using System;
using System.IO;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;

using Microsoft.Win32.SafeHandles;

namespace NET_Wrapper.Embedded
{
    [SecurityPermission(SecurityAction.Demand, UnmanagedCode = true)]
    [SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode = true)]
    public class MySafeFileHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        /// <summary>
        /// Private and parameterless because the interop marshaller creates the instance when
        /// CreateFile returns; passing true makes this object own the native handle and release it.
        /// </summary>
        private MySafeFileHandle()
            : base(true)
        {
        }
        
        [ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)]
        protected override bool ReleaseHandle()
        {
            // SafeHandle skips this call when the handle is invalid (zero or -1, per the base
            // class), so CloseHandle only ever sees a handle that opened.
            return NativeMethods.CloseHandle(handle);
        }
    }

    [SuppressUnmanagedCodeSecurity]
    public static class NativeMethods
    {
        internal const int GENERIC_READ = unchecked((int)0x80000000);
        internal const int GENERIC_WRITE = 0x40000000;
        internal const int FILE_FLAG_WRITE_THROUGH = unchecked((int)0x80000000);
        internal const int FILE_FLAG_OVERLAPPED = 0x40000000;

        // https://docs.microsoft.com/en-us/windows/win32/api/fileapi/nf-fileapi-createfilea
        // https://referencesource.microsoft.com/#mscorlib/system/io/filestream.cs,66,create%20memberwise

        [DllImport("kernel32", CharSet = CharSet.Unicode, SetLastError = true)]
        internal static extern MySafeFileHandle CreateFile(string fileName, int dwDesiredAccess, FileShare dwShareMode, IntPtr securityAttrs_MustBeZero, FileMode dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile_MustBeZero);

        /// <summary>
        /// Returns nonzero on success; because SetLastError is set, Marshal.GetLastWin32Error gives
        /// the failure code.
        /// </summary>
        [DllImport("kernel32", SetLastError = true)]
        internal static extern int ReadFile(MySafeFileHandle handle, byte[] bytes, int numBytesToRead, out int numBytesRead, IntPtr overlapped_MustBeZero);

        [DllImport("kernel32", SetLastError = true)]
        [ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)]
        internal static extern bool CloseHandle(IntPtr handle);
    }
}
