''' <summary>One test a command: each runs the built program as a user does and reads what landed in the store.</summary>
Public Class CommandTests

    ''' <summary>
    ''' Each test starts from a new User, with its own root, home and copy of the program, so the
    ''' profile and store hold only what that test writes.
    ''' </summary>
    <Fact>
    Public Sub CreateMakesTheStoreAndItsFolders()
        Dim user As New User
        user.Create()
        ' Assert.Equal on arrays also checks count and order, so the profile must hold exactly one
        ' line: the store's name, a tab and the full path that AddPSTStore recorded.
        Assert.Equal({"Mailbox - Alex Sample" & vbTab & user.Store}, user.Profile())
        ' Folders reads every .kind file under the store and sorts the results ordinally, so the
        ' six folders come back in alphabetical order, each with the kind number it was made with.
        Assert.Equal({"Calendar 9", "Contacts 10", "Inbox 6", "Journal 11", "Notes 12", "Tasks 13"}, user.Folders())
    End Sub

    ''' <summary>
    ''' The message is imported first and the mailsaving.txt values are set over it, so the item
    ''' keeps the message's sender, recipient and attachment alongside the values read.
    ''' </summary>
    <Fact>
    Public Sub MailImportsTheMessageThenSetsTheValuesRead()
        Dim user As New User
        user.Create()
        Dim message As String = user.Write("message.eml", "From: Carol Writer <carol@mail.example>", "To: dan@mail.example",
            "Subject: Imported", "MIME-Version: 1.0", "Content-Type: multipart/mixed; boundary=""XX""", "",
            "--XX", "Content-Type: text/plain", "", "Imported body",
            "--XX", "Content-Type: text/plain", "Content-Disposition: attachment; filename=""notes.txt""", "", "from the message", "--XX--")
        ' ATTA joins two paths with a semicolon, and BPATH names a file whose lines become the
        ' body in place of the message's own text.
        user.Save("mail", "FolderPath: \\Mailbox - Alex Sample\Inbox", "SUBJECT: Quarterly report", "TO: frank@mail.example",
                  "CC: grace@mail.example", "BCC: heidi@mail.example", "TYPE: txt", "DATE: Fri, 12 Mar 2010 10:15", "PATH: " & message,
                  "ATTA: " & user.Write("a.txt", "A") & ";" & user.Write("b.txt", "B"),
                  "BPATH: " & user.Write("body.txt", "first line", "second line"))
        ' Traced: the first save into an empty folder is numbered 1, so attachments are copied as
        ' 1-<name>. Escape writes each CRLF as \r\n, and "Fri, 12 Mar 2010 10:15" is written as
        ' "2010-03-12 10:15:00" for both SentOn and ReceivedTime. AssertHolds checks only that
        ' each line is present, so line order does not matter.
        User.AssertHolds(user.Items("Inbox").Single(), "Kind: 0", "Sent: True", "UnRead: True", "Subject: Quarterly report",
                         "SenderName: Carol Writer", "SenderEmailAddress: carol@mail.example", "To: dan@mail.example",
                         "To: frank@mail.example", "CC: grace@mail.example", "BCC: heidi@mail.example",
                         "Body: first line\r\nsecond line\r\n", "SentOn: 2010-03-12 10:15:00", "ReceivedTime: 2010-03-12 10:15:00",
                         "Attachment: 1-notes.txt", "Attachment: 1-a.txt", "Attachment: 1-b.txt")
    End Sub

    <Fact>
    Public Sub ContactSavesTheFieldsOfItsRecord()
        Dim user As New User
        user.Create()
        ' This record continues OTHERFIELD's. Because of its leading <br>, the repeated breaks
        ' place the birthday 46 breaks after the full name, the same place as in the rule tests,
        ' with the suffix and profession after it.
        user.Write("conatctsaving.txt", "<br>dan3@mail.example<br><br>Engineer<br>555-0100" & String.Concat(Enumerable.Repeat("<br>", 22)) &
                   "Elm Street 1<newlinebreak>Flat 2" & String.Concat(Enumerable.Repeat("<br>", 10)) & "4 Jul 1980<br>Jr.<br>Plumber<br>")
        ' In OTHERFIELD, <br> separates the fields and \cama stands for a comma, so "Acme\cama
        ' Inc" is expected back as "Acme, Inc".
        user.Save("contact", "FolderPath: \\Mailbox - Alex Sample\Contacts", "TYPE: txt", "Body: " & user.Write("body.txt", "met at work"),
                  "OTHERFIELD: Dan Reader<br>Dan<br>Q<br>Reader<br>Acme\cama Inc<br><br>Reader\cama Dan<br>dan@mail.example<br>Dan<br>dan2@mail.example<br>Dan at home")
        ' The full name is repeated as ConversationTopic, the <newlinebreak> in the street comes
        ' back as \r\n after Escape, and "4 Jul 1980" becomes a midnight date.
        User.AssertHolds(user.Items("Contacts").Single(), "Kind: 2", "FullName: Dan Reader", "ConversationTopic: Dan Reader",
                         "FirstName: Dan", "MiddleName: Q", "LastName: Reader", "CompanyName: Acme, Inc", "FileAs: Reader, Dan",
                         "Email1Address: dan@mail.example", "Email1DisplayName: Dan", "Email2Address: dan2@mail.example",
                         "Email2DisplayName: Dan at home", "Email3Address: dan3@mail.example", "JobTitle: Engineer",
                         "HomeTelephoneNumber: 555-0100", "HomeAddressStreet: Elm Street 1\r\nFlat 2", "Birthday: 1980-07-04 00:00:00",
                         "Suffix: Jr.", "Profession: Plumber", "Body: met at work\r\n")
    End Sub

    <Fact>
    Public Sub AppointmentSavesItsTimesPlaceAndBody()
        Dim user As New User
        user.Create()
        user.Save("appointment", "FolderPath: \\Mailbox - Alex Sample\Calendar", "SUBJECT: Dentist", "LOCATION: Main Street 5",
                  "STARTDATE: 12 Mar 2010 10:15", "ENDDATE: 12 Mar 2010 11:00", "TYPE: txt", "timezone: UTC",
                  "Body: " & user.Write("body.txt", "bring the card"), "ATTACHMENT: " & user.Write("a.txt", "A"))
        ' The subject is also expected as SenderName, and STARTDATE fills both Start and SentOn.
        User.AssertHolds(user.Items("Calendar").Single(), "Kind: 1", "Subject: Dentist", "SenderName: Dentist",
                         "Location: Main Street 5", "Start: 2010-03-12 10:15:00", "SentOn: 2010-03-12 10:15:00",
                         "End: 2010-03-12 11:00:00", "Body: bring the card\r\n", "Attachment: 1-a.txt", "UnRead: True")
    End Sub

    <Fact>
    Public Sub JournalSavesTheEntry()
        Dim user As New User
        user.Create()
        ' The body is given inline rather than as a file, so it gets no trailing line break; \cama
        ' and <newlinebreak> are expanded as they are for contacts.
        user.Save("journal", "FolderPath: \\Mailbox - Alex Sample\Journal", "SUBJECT: Call with Dan", "FROM: Alex Sample",
                  "DATE: 12 Mar 2010 10:15", "Body: first\cama second<newlinebreak>next line", "TYPE: txt",
                  "ATTACHMENT: " & user.Write("a.txt", "A") & ";" & user.Write("b.txt", "B"))
        User.AssertHolds(user.Items("Journal").Single(), "Kind: 4", "Subject: Call with Dan", "ConversationTopic: Call with Dan",
                         "SenderName: Alex Sample", "SentOn: 2010-03-12 10:15:00", "Body: first, second\r\nnext line",
                         "Attachment: 1-a.txt", "Attachment: 1-b.txt", "UnRead: True")
    End Sub

    <Fact>
    Public Sub NotesSavesTheNote()
        Dim user As New User
        user.Create()
        user.Save("notes", "FolderPath: \\Mailbox - Alex Sample\Notes", "SUBJECT: Shopping", "FROM: Alex Sample",
                  "DATE: 2 Apr 2011 08:30", "Body: <b>milk</b><newlinebreak>bread\cama butter", "TYPE: html")
        ' TYPE html sends the same kind of inline text to HTMLBody instead of Body, with the
        ' markup kept as written.
        User.AssertHolds(user.Items("Notes").Single(), "Kind: 5", "Subject: Shopping", "SenderName: Alex Sample",
                         "SentOn: 2011-04-02 08:30:00", "HTMLBody: <b>milk</b>\r\nbread, butter", "UnRead: True")
    End Sub

    <Fact>
    Public Sub TaskSavesTheTask()
        Dim user As New User
        user.Create()
        user.Save("task", "FolderPath: \\Mailbox - Alex Sample\Tasks", "SUBJECT: File taxes", "FROM: Alex Sample", "OWNER: Alex Sample",
                  "STARTDATE: Mar 12 2010 10:15", "DUEDATE: Apr 15 2010 17:00", "TYPE: txt", "Body: " & user.Write("body.txt", "forms", "receipts"))
        ' Status 0 and ReminderOverrideDefault True are expected even though mailsaving.txt gives
        ' neither; the month-first dates are parsed like the day-first ones.
        User.AssertHolds(user.Items("Tasks").Single(), "Kind: 3", "Subject: File taxes", "SenderName: Alex Sample", "Owner: Alex Sample",
                         "StartDate: 2010-03-12 10:15:00", "DueDate: 2010-04-15 17:00:00", "Status: 0",
                         "ReminderOverrideDefault: True", "Body: forms\r\nreceipts\r\n")
    End Sub

    <Fact>
    Public Sub Button2SavesTheTestMailIntoTheInbox()
        Dim user As New User
        user.Create()
        ' Form1 runs inside the test process rather than through Run, so its profile location is
        ' pointed at the user's home/.config, where runs started with HOME set find it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(user.Root, "home", ".config"))
        Using window As New Form1
            window.Show()
            CType(window.Controls("Button2"), Button).PerformClick()
        End Using
        ' Button2 is expected to save exactly one mail with these values, none of which the test
        ' writes.
        User.AssertHolds(user.Items("Inbox").Single(), "Kind: 0", "Sent: True", "UnRead: True", "Subject: test",
                         "To: recipient@mail.example", "SenderEmailAddress: sender@mail.example", "Body: test mail body",
                         "SentOn: 2004-06-20 00:00:00", "ReceivedTime: 2004-06-20 00:00:00")
    End Sub
End Class
