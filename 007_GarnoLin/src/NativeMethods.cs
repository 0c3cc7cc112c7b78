/*
 * Declares P/Invoke bindings to kernel32 that load a native DLL at run time, look up an exported
 * function by name, and unload the module.
 */
using System;
using System.Runtime.InteropServices;

namespace GarnoLin
{
    internal static class NativeMethods
    {
        [DllImport("kernel32.dll")]
        public static extern IntPtr LoadLibrary(string dllToLoad);
        [DllImport("kernel32.dll")]
        public static extern IntPtr GetProcAddress(IntPtr hModule, string procedureName);
        [DllImport("kernel32.dll")]
        public static extern bool FreeLibrary(IntPtr hModule);
    }
}
