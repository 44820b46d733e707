''' <summary>The rules, branches and error paths that the commands rest on, run through the built program.</summary>
Public Class RuleTests

    ''' <summary>
    ''' "mail notes" saves a note, so only the last word counts; "bogus" is not a command and falls
    ''' back to a mail, given a minimal message at PATH. Each save lands in its own folder, so each
    ''' Items call finds a single item.
    ''' </summary>
    <Fact>
    Public Sub TheLastWordChoosesTheCommandAndAnUnknownWordSavesAMail()
        Dim user As New User
        user.Create()
        user.Save("mail notes", "FolderPath: \\Mailbox - Alex Sample\Notes", "SUBJECT: last word")
        User.AssertHolds(user.Items("Notes").Single(), "Kind: 5", "Subject: last word")
        user.Save("bogus", "FolderPath: \\Mailbox - Alex Sample\Inbox", "SUBJECT: unknown word", "PATH: " & user.Write("m.eml", "Subject: x", "", "x"))
        User.AssertHolds(user.Items("Inbox").Single(), "Kind: 0", "Subject: unknown word")
    End Sub

    <Fact>
    Public Sub CreateSkipsShortLinesKeepsFoldersAndGoesOnAfterAMissingStore()
        Dim user As New User
        Dim skipped As String = Path.Combine(user.Root, "skipped.pst")
        user.Write("saving.txt",
                   "PSTFILENAME: " & skipped & "<br>PSTFILENAME: Skipped",
                   "PSTFILENAME: " & user.Store & "<br>PSTFILENAME: Mailbox - Alex Sample<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Short<br>type: mail",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Dates<br>type: calendar<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Dates<br>type: task<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\People<br>type: contact<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Log<br>type: journal<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Memo<br>type: note<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Todo\Today<br>type: task<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\Misc<br>type: mail<br>",
                   "FOLDERNAME: \\Nowhere\Lost<br>type: mail<br>",
                   "FOLDERNAME: \\Mailbox - Alex Sample\After<br>type: mail<br>")
        user.Run("create")
        ' The short store line leaves no folder behind.
        Assert.False(Directory.Exists(skipped))
        Assert.Equal({"Mailbox - Alex Sample" & vbTab & user.Store}, user.Profile())
        Assert.Equal({"After 18", "Dates 9", "Log 11", "Memo 12", "Misc 18", "People 10", "Todo 13", "Todo/Today 13"}, user.Folders())
    End Sub

    <Fact>
    Public Sub ADateThatDoesNotParseGivesTheCurrentTimeButNoBirthday()
        Dim user As New User
        user.Create()
        ' The one second of slack covers the seconds-only format, which can read back as earlier
        ' than the moment the run started.
        Dim before As Date = Now.AddSeconds(-1)
        user.Save("journal", "FolderPath: \\Mailbox - Alex Sample\Journal", "DATE: someday")
        Dim sentOn As String = user.Items("Journal").Single().Single(Function(line) line.StartsWith("SentOn: "))
        Assert.InRange(Date.Parse(sentOn.Substring(8)), before, Now)
        ' The 46 breaks put "sometime" in the birthday's place; since it does not parse, Birthday
        ' stays Nothing and Save writes no line for it.
        user.Save("contact", "FolderPath: \\Mailbox - Alex Sample\Contacts", "OTHERFIELD: Dan" & String.Concat(Enumerable.Repeat("<br>", 46)) & "sometime<br>")
        Dim contact As String() = user.Items("Contacts").Single()
        Assert.Contains("FullName: Dan", contact)
        Assert.DoesNotContain(contact, Function(line) line.StartsWith("Birthday"))
    End Sub

    <Fact>
    Public Sub TypeRtfFillsRTFBodyAndAnUnknownTypeBody()
        Dim user As New User
        user.Create()
        user.Save("journal", "FolderPath: \\Mailbox - Alex Sample\Journal", "Body: rich", "TYPE: rtf")
        user.Save("journal", "FolderPath: \\Mailbox - Alex Sample\Journal", "Body: plain", "TYPE: doc")
        ' Both entries go into one folder as 1.item and 2.item, and Items sorts by file name, so
        ' entries(0) is the rtf save.
        Dim entries As String()() = user.Items("Journal")
        User.AssertHolds(entries(0), "RTFBody: rich")
        User.AssertHolds(entries(1), "Body: plain")
    End Sub

    <Fact>
    Public Sub ContactFieldsCountOnlyBeforeAnotherPart()
        Dim user As New User
        user.Create()
        user.Save("contact", "FolderPath: \\Mailbox - Alex Sample\Contacts",
                  "OTHERFIELD: Dan Reader<br><br><br><br><br>Reader<br>Reader Dan<br><br><br><br>dan@home.example<br>dan3@mail.example")
        Dim contact As String() = user.Items("Contacts").Single()
        User.AssertHolds(contact, "FileAs: Reader Dan", "Email2Address: dan@home.example", "Email2DisplayName: dan@home.example")
        Assert.DoesNotContain(contact, Function(line) line.StartsWith("Email3Address"))
    End Sub

    <Fact>
    Public Sub ATaskWithoutDueDateIsDueWhenItStarts()
        Dim user As New User
        user.Create()
        user.Save("task", "FolderPath: \\Mailbox - Alex Sample\Tasks", "STARTDATE: Mar 12 2010 10:15")
        User.AssertHolds(user.Items("Tasks").Single(), "StartDate: 2010-03-12 10:15:00", "DueDate: 2010-03-12 10:15:00")
    End Sub

    <Fact>
    Public Sub NothingIsSavedIntoAMissingFolderOrWithAMissingAttachment()
        Dim user As New User
        user.Create()
        user.Save("notes", "FolderPath: \\Mailbox - Alex Sample\Missing", "SUBJECT: lost")
        user.Save("journal", "FolderPath: \\Mailbox - Alex Sample\Journal", "ATTACHMENT: " & Path.Combine(user.Root, "missing.txt"))
        ' Run still requires exit code 0 for both saves. The missing folder makes
        ' GetFolderFromPath throw, and the missing attachment makes RDOAttachments.Add fail before
        ' Save; the search covers every folder in the store.
        Assert.Empty(Directory.GetFiles(user.Store, "*.item", SearchOption.AllDirectories))
    End Sub
End Class
