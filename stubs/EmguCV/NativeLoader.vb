' Stand-in for Emgu.CV (Emgu.CV replacement), helper: loads libOpenCvSharpExtern.so from the folder this assembly was built into, for test runners (xunit) that shadow-copy assemblies to a folder without it.
Imports System.Runtime.InteropServices

Namespace Global.Emgu.CV

    Friend Module NativeLoader

        <DllImport("libdl.so.2")>
        Private Function dlopen(fileName As String, flags As Integer) As IntPtr
        End Function

        Private Const RTLD_NOW As Integer = 2
        Private Const RTLD_GLOBAL As Integer = &H100
        Private tried As Boolean

        ''' <summary>
        ''' Once, before OpenCvSharp is first used: if libOpenCvSharpExtern.so lies beside this assembly's original file
        ''' (CodeBase, not the shadow copy), load it, so that Mono's DllImport("OpenCvSharpExtern") finds it by name.
        ''' </summary>
        Friend Sub EnsureLoaded()
            If tried Then Return
            tried = True
            If Environment.OSVersion.Platform <> PlatformID.Unix Then Return
            Dim dir As String = IO.Path.GetDirectoryName(New Uri(GetType(NativeLoader).Assembly.CodeBase).LocalPath)
            Dim so As String = IO.Path.Combine(dir, "libOpenCvSharpExtern.so")
            If IO.File.Exists(so) Then dlopen(so, RTLD_NOW Or RTLD_GLOBAL)
        End Sub

    End Module

End Namespace
