using System.Runtime.InteropServices;

namespace WMVLibrary
{
    /// <summary>
    /// Runtime interop call to WMVCore.dll to implement WMCreateEditor
    /// </summary>
    public class WindowsMediaWrapper
    {
        [DllImport("WMVCore.dll", EntryPoint = "WMCreateEditor", ExactSpelling = true, CharSet = CharSet.Unicode,
             SetLastError = true, PreserveSig = false)]
        public static extern void CreateEditor([MarshalAs(UnmanagedType.Interface)] out IWMMetadataEditor2 ppEditor);

        private WindowsMediaWrapper() {}
    }
}
