''' <summary>
''' A new user of the built program: MailSaving.exe copied into a folder of its own, with its input
''' files beside it, and a home folder, so a Redemption profile, of its own.
''' </summary>
Public Class User
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "mailsaving-" & Guid.NewGuid().ToString("N"))
    ''' <summary>The store that Create makes, "Mailbox - Alex Sample".</summary>
    Public ReadOnly Store As String = Path.Combine(Root, "alex.pst")
    Private ReadOnly mApp As String = Path.Combine(Root, "app")

    Public Sub New()
        Directory.CreateDirectory(mApp)
        ' CreateObject finds the Redemption stand-in beside the exe; MONO_PATH serves the rest.
        For Each name As String In {"MailSaving.exe", "MailSaving.exe.config", "Redemption.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(mApp, name))
        Next
    End Sub

    ''' <summary>Writes a file beside MailSaving.exe, a line a string, and returns its path.</summary>
    Public Function Write(ByVal name As String, ByVal ParamArray lines As String()) As String
        Dim filePath As String = Path.Combine(mApp, name)
        File.WriteAllLines(filePath, lines)
        Return filePath
    End Function

    ''' <summary>Runs MailSaving.exe with the words given, as a user does, and checks that it ends normally.</summary>
    Public Sub Run(ByVal words As String)
        Dim start As New ProcessStartInfo("mono", "MailSaving.exe " & words) With {.WorkingDirectory = mApp, .UseShellExecute = False}
        start.EnvironmentVariables("HOME") = Path.Combine(Root, "home")
        start.EnvironmentVariables.Remove("XDG_CONFIG_HOME")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
        Using program As Process = Process.Start(start)
            If Not program.WaitForExit(30000) Then
                program.Kill()
                Throw New TimeoutException("MailSaving.exe " & words)
            End If
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub

    ''' <summary>Runs create on the README's saving.txt.</summary>
    Public Sub Create()
        Write("saving.txt",
              "PSTFILENAME: " & Store & "<br>PSTFILENAME: Mailbox - Alex Sample<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Inbox<br>type: mail<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Calendar<br>type: calendar<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Contacts<br>type: contact<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Journal<br>type: journal<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Notes<br>type: note<br>",
              "FOLDERNAME: \\Mailbox - Alex Sample\Tasks<br>type: task<br>")
        Run("create")
    End Sub

    ''' <summary>Runs the command on a mailsaving.txt of the lines given.</summary>
    Public Sub Save(ByVal command As String, ByVal ParamArray lines As String())
        Write("mailsaving.txt", lines)
        Run(command)
    End Sub

    ''' <summary>The profile's stores, a line each: the store's name, a tab and its folder.</summary>
    Public Function Profile() As String()
        Return File.ReadAllLines(Path.Combine(Root, "home", ".config", "Redemption", "profile.txt"))
    End Function

    ''' <summary>The store's folders, each as its path in the store and its kind ("A/B 10"), sorted.</summary>
    Public Function Folders() As String()
        Return Directory.GetFiles(Store, ".kind", SearchOption.AllDirectories).Select(Function(f) Path.GetDirectoryName(f).Substring(Store.Length + 1) & " " & File.ReadAllText(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>The lines of each item in the store's folder, in the order they were saved.</summary>
    Public Function Items(ByVal folder As String) As String()()
        Return Directory.GetFiles(Path.Combine(Store, folder), "*.item").OrderBy(Function(f) f).Select(AddressOf File.ReadAllLines).ToArray()
    End Function

    ''' <summary>Checks that the item holds each line given.</summary>
    Public Shared Sub AssertHolds(ByVal item As String(), ByVal ParamArray lines As String())
        For Each line As String In lines
            Assert.Contains(line, item)
        Next
    End Sub
End Class
