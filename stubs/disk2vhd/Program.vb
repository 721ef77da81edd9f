' Stand-in for Disk2vhd, the Sysinternals tool that images disk volumes into a VHD file. It is not
' rebuilt: the file it writes stands for the image.
'
' Usage: disk2vhd64 [-accepteula] VOLUME... -h FILE
' It writes FILE, a plain text file that lists the files of the named volumes (c: is the PC's
' %SystemDrive%, another letter the PC's share of that letter; a volume that isn't there is
' skipped), and returns 0. Without -h FILE it says why and returns 1.
Module Program

    Function Main(args As String()) As Integer
        Dim i As Integer = Array.FindIndex(args, Function(a) a.Equals("-h", StringComparison.OrdinalIgnoreCase))
        If i < 0 OrElse i + 1 >= args.Length Then
            Console.Error.WriteLine("No VHD file given: disk2vhd64 [-accepteula] VOLUME... -h FILE")
            Return 1
        End If
        Dim systemDrive As String = Environment.GetEnvironmentVariable("SystemDrive")
        Dim image As New List(Of String)
        For Each volume As String In args.Take(i).Where(Function(a) a.EndsWith(":"))
            ' \\PC\c$ gives \\PC\s$ for s:, and C: gives s:.
            Dim root As String = systemDrive.Substring(0, systemDrive.Length - 2) & volume(0) & systemDrive.Substring(systemDrive.Length - 1)
            If volume.Equals("c:", StringComparison.OrdinalIgnoreCase) Then root = systemDrive
            If Directory.Exists(root) Then image.AddRange(Directory.GetFiles(root, "*", SearchOption.AllDirectories))
        Next
        File.WriteAllLines(args(i + 1), image)
        Return 0
    End Function

End Module
