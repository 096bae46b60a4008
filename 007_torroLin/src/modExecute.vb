''' <summary>
''' Runs the outside programs of the plug-in.
''' </summary>
Public Module modExecute

    ''' <summary>
    ''' Runs the database uploader (LSPCProcDB.exe) on a setup file, waits until it has finished
    ''' and returns its exit code.
    ''' </summary>
    Public Function RunProcUploader(ByVal aUploaderExe As String, ByVal aSetupFile As String) As Integer
        Dim p As New Process()
        ' With Windows separators the runtime finds the program (MONO_IOMAP) but not its .config beside it.
        aUploaderExe = aUploaderExe.Replace("\"c, IO.Path.DirectorySeparatorChar)
        p.StartInfo.FileName = aUploaderExe
        p.StartInfo.Arguments = """" & aSetupFile & """"
        p.StartInfo.UseShellExecute = False
        p.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(aUploaderExe)
        p.Start()
        p.WaitForExit()
        Return p.ExitCode
    End Function

End Module
