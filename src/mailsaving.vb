' Creates message stores, folders and items through the Redemption RDO library, driven by text
' files in the application's startup folder. main takes its action from the last word of the
' command line. create reads saving.txt to add PST stores and folder trees. The mail, contact,
' appointment, journal, notes and task functions each read key-prefixed lines from mailsaving.txt,
' plus any body or extra files named there, and pass the values to a matching save function that
' opens its own RDO session, adds one item to the folder at a \\store\folder path, fills its
' fields and saves it. createstore and createfolder share the module field MailBoxName, and most
' errors are discarded.
Imports System.Globalization
Module mailsaving
    ''' <summary>
    ''' Path of the folder most recently reached. createstore sets it to the new store's name, and
    ''' createfolder resets it to "\\" plus the store segment and then extends it one segment at a
    ''' time while walking a folder path.
    ''' </summary>
    Private MailBoxName As String
    ''' <summary>
    ''' Module-level session. createfolder replaces it on each call, and the other functions that
    ''' open a session declare a local of the same name, which hides this field inside them.
    ''' </summary>
    Private rdoSession As Redemption.RDOSession = New Redemption.RDOSessionClass
    ''' <summary>
    ''' Folder kind that createfolder uses when it is given an empty type.
    ''' </summary>
    Private tempFolderType As String
    ''' <summary>
    ''' Entry point: dispatches on one word taken from the command-line arguments.
    ''' </summary>
    Sub main()
        Dim context As String = ""
        Dim comm As String = Command()
        ' Command() returns only the arguments. An empty argument string splits into one empty
        ' element, so context stays "" and the Else branch runs mail.
        Dim v As String() = Strings.Split(comm, " ")
        ' Every token overwrites context, so only the last space-separated word counts; for
        ' arguments "x task" the action is task.
        For i As Integer = 0 To UBound(v)
            context = v(i)
        Next
        ' The words are compared exactly, and any unrecognised word falls through to mail as well.
        If context = "create" Then
            create()
        ElseIf context = "mail" Then
            mail()
        ElseIf context = "contact" Then
            contact()
        ElseIf context = "appointment" Then
            appointment()
        ElseIf context = "journal" Then
            journal()
        ElseIf context = "notes" Then
            notes()
        ElseIf context = "task" Then
            task()
        ElseIf context = "form" Then
            ' Runs the Form1 window on the message loop instead of doing a file-driven save.
            Application.Run(New Form1)
        Else
            mail()
        End If
    End Sub
    ''' <summary>
    ''' Reads saving.txt line by line. PSTFILENAME lines create stores and FOLDERNAME lines create
    ''' folder trees, in file order. A folder inside a new store therefore needs the store's line
    ''' first. A folder line that throws is skipped and reading goes on. Always returns "".
    ''' </summary>
    Function create()
        Try
            ' The configuration file is looked up next to the executable, not in the current
            ' directory.
            Dim configpath As String = Application.StartupPath & "\saving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                Dim folderpath As String
                Dim foldertype As String
                Dim storename As String
                Dim storepath As String
                Dim line As String
                Dim array As String()
                Dim storeresult As String
                ' Peek returns -1 at end of stream, so the loop reads every line once, top to
                ' bottom. A store line must therefore come before the folder lines that use that
                ' store.
                While sr.Peek <> -1
                    line = sr.ReadLine
                    ' Only lines that begin with the exact prefix are used; all other lines are
                    ' ignored.
                    If Strings.Left(line, 12) = "PSTFILENAME:" Then
                        array = Strings.Split(line, "<br>")
                        ' UBound greater than 1 means at least three "<br>"-separated segments; a
                        ' line with fewer is skipped without error.
                        If UBound(array) > 1 Then
                            ' The start index is the prefix position plus 13, one past the
                            ' 12-character prefix, so one separator character after the colon is
                            ' skipped as well. For "PSTFILENAME: C:\a.pst" InStr gives 1 and Mid
                            ' starts at 14, giving "C:\a.pst".
                            storepath = Trim(Mid(array(0), InStr(array(0), "PSTFILENAME:") + 13))
                            ' When the second segment does not contain the prefix, InStr gives 0
                            ' and Mid starts at position 13 of that segment, so its first 12
                            ' characters are not part of the name.
                            storename = Trim(Mid(array(1), InStr(array(1), "PSTFILENAME:") + 13))
                            ' Besides creating the store, createstore leaves the store name in
                            ' MailBoxName, which createfolder overwrites once a path reaches its
                            ' third segment.
                            storeresult = createstore(storename, storepath)
                        End If
                    ElseIf Strings.Left(line, 11) = "FOLDERNAME:" Then
                        array = Strings.Split(line, "<br>")
                        If UBound(array) > 1 Then
                            ' Same scheme as the store line: 11-character prefix plus one skipped
                            ' character, hence the +12.
                            folderpath = Trim(Mid(array(0), InStr(array(0), "FOLDERNAME:") + 12))
                            ' The "type:" value starts six characters after the key, skipping the
                            ' 5-character key and one separator. When the key is absent, Mid
                            ' starts at 6 of the segment.
                            foldertype = Trim(Mid(array(1), InStr(array(1), "type:") + 6))
                            Try
                                createfolder(folderpath, foldertype)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End While
                sr.Close()
            End If
        Catch ex As Exception
        End Try
        create = ""
    End Function
    ''' <summary>
    ''' Walks a "\\store\a\b" path and adds each missing folder under its parent, opening and
    ''' closing its own logon for the whole walk. It returns "" whether or not any folder was made.
    ''' </summary>
    Function createfolder(ByVal folderpath As String, ByVal ItemType As String) As String
        ' An empty type falls back to the module default, and the name-based checks below still
        ' take priority over it.
        If ItemType = "" Then ItemType = tempFolderType
        ' The new session is stored in the module field, so after this call the field holds the
        ' session used for the last folder walk.
        rdoSession = CreateObject("Redemption.RDOSession")
        rdoSession.Logon()
        If rdoSession.LoggedOn Then
            Dim n As Integer = 0
            Dim j As Integer = 0
            Dim parentfolder As Redemption.RDOFolder
            Dim newfolder As Redemption.RDOFolder
            Dim folderpathstring As String
            Dim foldername As String
            ' Splitting "\\Store\Top\Sub" on "\" gives "", "", "Store", "Top", "Sub". Segments 1
            ' and 2 are skipped, 3 is the store, and 4 onward are folders. A path with fewer than
            ' four segments adds nothing.
            For Each i As String In folderpath.Split("\"c)
                n = n + 1
                ' Resets the shared path to the store root, so whatever createstore or an earlier
                ' walk left in MailBoxName does not leak into this path.
                If n = 3 Then MailBoxName = "\\" & i
                If n > 3 Then
                    ' The parent is looked up before MailBoxName is extended. For segment "Sub"
                    ' the parent is "\\Store\Top" and the new full path becomes "\\Store\Top\Sub".
                    parentfolder = rdoSession.GetFolderFromPath(MailBoxName)
                    MailBoxName = MailBoxName & "\" & i
                    folderpathstring = MailBoxName
                    foldername = i
                    Try
                        ' Existence is tested by the lookup itself: a successful lookup marks the
                        ' folder as present, and an exception from it marks the folder as missing.
                        newfolder = rdoSession.GetFolderFromPath(folderpathstring)
                        j = 1
                        Console.WriteLine("Already created folder successfully")
                    Catch ex As Exception
                        j = 0
                    End Try
                    ' Only missing folders are added. The name test comes before the type in each
                    ' branch, so a folder named "Calendar" gets the calendar kind whatever
                    ' ItemType is, and "Inbox" is recognised only by name.
                    If j = 0 Then
                        Try
                            'olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderJournal = 11, olFolderNotes = 12, olFolderTasks = 13, olFolderDrafts = 16, olFolderJunk = 23 
                            If foldername = "Inbox" Then
                                parentfolder.Folders.Add(foldername, 6)
                            ElseIf foldername = "Calendar" Or ItemType = "calendar" Then
                                parentfolder.Folders.Add(foldername, 9)
                            ElseIf foldername = "Contacts" Or ItemType = "contact" Then
                                parentfolder.Folders.Add(foldername, 10)
                            ElseIf foldername = "Journal" Or ItemType = "journal" Then
                                parentfolder.Folders.Add(foldername, 11)
                            ElseIf foldername = "Notes" Or ItemType = "note" Then
                                parentfolder.Folders.Add(foldername, 12)
                            ElseIf foldername = "Tasks" Or ItemType = "task" Then
                                parentfolder.Folders.Add(foldername, 13)
                            Else
                                ' Any folder whose name and type match none of the branches above
                                ' gets this default kind.
                                parentfolder.Folders.Add(foldername, 18)
                            End If
                            ' Reached only when Add did not throw. An Add failure, for example
                            ' from a sibling created meanwhile, prints the "already created" text
                            ' instead.
                            Console.WriteLine("create folder successfully" & MailBoxName)
                        Catch ex As Exception
                            Console.WriteLine("Already created folder successfully")
                        End Try
                    End If
                End If
            Next
            ' An exception outside the inner Try blocks skips this logoff and reaches create,
            ' which discards it and goes on with the next line of saving.txt.
            rdoSession.Logoff()
        End If
        createfolder = ""
    End Function
    ''' <summary>
    ''' Logs on, adds a PST store at storepath and names it storename. Failures are reported in
    ''' message boxes rather than thrown, so create always continues to its next line.
    ''' </summary>
    Function createstore(ByVal storename As String, ByVal storepath As String) As String
        Try
            ' This local session hides the module field, so the store is made in a separate logon
            ' from any folder walk.
            Dim rdoSession As Redemption.RDOSession = CreateObject("Redemption.RDOSession")
            Dim Store As Redemption.RDOStore
            rdoSession.Logon()
            If rdoSession.LoggedOn Then
                ' The returned store object is renamed right after creation, so its display name
                ' is storename whatever name the library assigned on creation.
                Store = rdoSession.Stores.AddPSTStore(storepath, 2, storename)
                Store.Name = storename
                ' Leaves the store name in the shared MailBoxName. createfolder overwrites it with
                ' "\\" plus the store segment of its own path.
                MailBoxName = storename
                ' The Return "" at the end of the function replaces this assignment, so the caller
                ' receives "" on success too.
                createstore = storename
                rdoSession.Logoff()
            Else
                MsgBox("Unable to create Outlook session! Please check MS Outlook is installed on your computer.." & vbCrLf + "(Recommended MS Outlook 2003 (32-bit) or Outlook 2007 (32-bit) supported version.", MsgBoxStyle.OkOnly, "Outlook COM Lib")
            End If
        Catch ex As Exception
            ' The error text is matched by substring to choose the message shown: no access, an
            ' automation failure, or the raw description.
            If InStr(Err.Description, "MAPI_E_NO_ACCESS") Then
                MsgBox("Outlook profile is not configure please configure at list 1 pop email account.", MsgBoxStyle.OkOnly, "Outlook COM Lib")
            ElseIf InStr(Err.Description, "Automation error") Then
                MsgBox("Unable to create Outlook session! Please check MS Outlook is installed on your computer.." & vbCrLf + "(Recommended MS Outlook 2003 (32-bit) or Outlook 2007 (32-bit) supported version.", MsgBoxStyle.OkOnly, "Outlook COM Lib")
            Else
                MsgBox(Err.Description)
            End If

            ' Runs after whichever branch above was taken, so every failure shows two message
            ' boxes, the second one holding the raw error text.
            MsgBox(Err.Description)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Finds the executable's folder in the registry, shows its file description and returns the
    ''' first two characters of its file version. It returns the number 0 when the registry value is
    ''' missing.
    ''' </summary>
    Function GetOutlookVersion()
        Dim emailAppVersion As Object = 0
        Dim emailAppPath As String
        ' GetValue returns Nothing when the key or the "Path" value is absent, which skips the
        ' version lookup entirely.
        emailAppPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE", "Path", Nothing)
        If emailAppPath IsNot Nothing Then
            Dim emailApp As FileVersionInfo
            ' The registered folder is joined with a backslash and the file name, so a value that
            ' already ends in "\" yields a doubled separator, which Windows path handling accepts.
            emailApp = FileVersionInfo.GetVersionInfo(emailAppPath & "\outlook.exe")
            MsgBox(emailApp.FileDescription)

            ' Left keeps two characters of the dotted version string, so the result is text such
            ' as the major number, not a parsed number.
            emailAppVersion = Left(emailApp.FileVersion, 2)
        End If
        Return emailAppVersion
    End Function
    ''' <summary>
    ''' Reads journal fields from mailsaving.txt and passes them to JournalSave. It returns "" in
    ''' every case.
    ''' </summary>
    Function journal()
        Dim configpath As String
        Dim line As String
        Dim MailboxFolderPath As String
        Dim Subject As String
        Dim SenderName As String
        Dim SentDate As String
        Dim Body As String
        Dim emailtype As String
        Dim attachments As String

        MailboxFolderPath = ""
        Body = ""
        Subject = ""
        SenderName = ""
        SentDate = ""
        emailtype = ""
        attachments = ""
        Try
            ' All item readers share this one file, so it holds the fields of a single item at a
            ' time.
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                While sr.Peek <> -1
                    line = sr.ReadLine
                    ' For "FolderPath: \\Store\Journal" InStr gives 1 and Mid starts at 12, right
                    ' after the 11-character key, and Trim removes the leading space. When a key
                    ' repeats, the last line wins.
                    If Strings.Left(line, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line, InStr(line, "FolderPath:") + 11))
                    ElseIf Strings.Left(line, 5) = "Body:" Then
                        Body = Trim(Mid(line, InStr(line, "Body:") + 5))
                    ElseIf Strings.Left(line, 8) = "SUBJECT:" Then
                        Subject = Trim(Mid(line, InStr(line, "SUBJECT:") + 8))
                    ElseIf Strings.Left(line, 5) = "FROM:" Then
                        SenderName = Trim(Mid(line, InStr(line, "FROM:") + 5))
                    ElseIf Strings.Left(line, 5) = "DATE:" Then
                        SentDate = Trim(Mid(line, InStr(line, "DATE:") + 5))
                    ElseIf Strings.Left(line, 11) = "ATTACHMENT:" Then
                        attachments = Trim(Mid(line, InStr(line, "ATTACHMENT:") + 11))
                    ElseIf Strings.Left(line, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line, InStr(line, "TYPE:") + 5))
                    End If
                    ' Runs after every line, not only after the Body line; once the markers are
                    ' replaced, repeating it changes nothing.
                    Body = Strings.Replace(Body, "<newlinebreak>", vbCrLf)
                End While
                ' Commas arrive encoded as "\cama" and are restored only after reading ends.
                Body = Strings.Replace(Body, "\cama", ",")
                sr.Close()
            End If
            ' Called even when the file is missing, with every value empty, so JournalSave still
            ' logs on and resolves an empty folder path.
            JournalSave(MailboxFolderPath, Subject, SenderName, SentDate, Body, attachments, "", emailtype)
        Catch ex As Exception
            journal = ""
        End Try
        journal = ""
    End Function
    ''' <summary>
    ''' Adds one journal item to the folder at MailboxFolderPath and fills the subject, sender,
    ''' date, recipient, body and attachments from the non-empty arguments. It returns "", and
    ''' errors are discarded.
    ''' </summary>
    Function JournalSave(ByVal MailboxFolderPath As String, ByVal Subject As String, ByVal SenderName As String, ByVal SentDate As String, ByVal Body As String, ByVal attachment As String, ByVal szTo As String, ByVal emailtype As String)
        Try
            Dim NewMailItem As Object
            ' A fresh session for each save. This one does not check LoggedOn before resolving the
            ' folder, unlike the other save functions.
            Dim rdoSession As Redemption.RDOSession = CreateObject("Redemption.RDOSession")
            Dim rdoMailbox As Object
            rdoSession.Logon()
            rdoMailbox = rdoSession.GetFolderFromPath(MailboxFolderPath)
            ' The item is created only when the folder's AddressBookName is non-empty; otherwise
            ' nothing is saved and the session is still logged off.
            If Not (rdoMailbox.AddressBookName = "") Then
                NewMailItem = rdoMailbox.Items.Add(4)
                If Subject <> "" Then
                    NewMailItem.Subject = Subject
                    ' Subject and ConversationTopic are set together, so threading follows the
                    ' subject text.
                    NewMailItem.ConversationTopic = Subject
                End If
                If SenderName <> "" Then
                    NewMailItem.SenderName = SenderName
                End If
                If SentDate <> "" Then
                    ' Month abbreviations are replaced anywhere in the string with two-digit
                    ' numbers, so "dd Mar yyyy hh:mm" becomes "dd 03 yyyy hh:mm" before parsing.
                    SentDate = Strings.Replace(SentDate, "Jan", "01")
                    SentDate = Strings.Replace(SentDate, "Feb", "02")
                    SentDate = Strings.Replace(SentDate, "Mar", "03")
                    SentDate = Strings.Replace(SentDate, "Apr", "04")
                    SentDate = Strings.Replace(SentDate, "May", "05")
                    SentDate = Strings.Replace(SentDate, "Jun", "06")
                    SentDate = Strings.Replace(SentDate, "Jul", "07")
                    SentDate = Strings.Replace(SentDate, "Aug", "08")
                    SentDate = Strings.Replace(SentDate, "Sep", "09")
                    SentDate = Strings.Replace(SentDate, "Oct", "10")
                    SentDate = Strings.Replace(SentDate, "Nov", "11")
                    SentDate = Strings.Replace(SentDate, "Dec", "12")
                    Try
                        ' The en-GB culture reads numeric dates day first, so "05 03 yyyy" means
                        ' the fifth of March rather than the third of May.
                        Dim sentDateValue As DateTime = DateTime.Parse(SentDate, CultureInfo.CreateSpecificCulture("en-GB"))
                        ' The parsed value is turned back into text in the machine's current
                        ' culture before it is assigned, so that culture decides how the item
                        ' property receives it.
                        SentDate = sentDateValue.ToString()
                        NewMailItem.SentOn = SentDate
                    Catch ex As Exception
                        ' Any text that the en-GB parse rejects gives the item the current time
                        ' instead of leaving it unset.
                        NewMailItem.SentOn = Now
                    End Try
                End If
                If szTo <> "" Then
                    ' journal always passes an empty szTo, so from that caller no recipient is
                    ' added.
                    NewMailItem.Recipients.Add(szTo)
                End If
                If Body <> "" Then
                    ' TYPE chooses the body property: "html" sets HTMLBody, "rtf" sets RTFBody,
                    ' and "txt" or anything else sets plain Body.
                    If emailtype = "txt" Then
                        NewMailItem.Body = Body
                    ElseIf emailtype = "html" Then
                        NewMailItem.HTMLBody = Body
                    ElseIf emailtype = "rtf" Then
                        NewMailItem.RTFBody = Body
                    Else
                        NewMailItem.Body = Body
                    End If
                End If
                Dim p As Integer
                Dim i As Integer
                Dim l As Integer
                Dim sAttach As String
                Dim sfiles As String
                ' Splits the ";"-separated list by hand. For "a.txt;b.doc" (l = 11) the first pass
                ' finds ";" at 6 and adds "a.txt", then i = 7 finds none, adds "b.doc" and sets i
                ' = 11, which ends the loop.
                i = 1
                sfiles = attachment
                If sfiles <> "" Then
                    l = Len(sfiles)
                    While i < l
                        ' InStr returns 0 when no further separator exists. If p treats 0 as
                        ' False, which selects the take-the-rest branch.
                        p = InStr(i, sfiles, ";")
                        If p Then
                            sAttach = Mid(sfiles, i, p - i)
                            i = p + 1
                            NewMailItem.Attachments.Add(sAttach)
                        Else
                            sAttach = Mid(sfiles, i)
                            i = l
                            NewMailItem.Attachments.Add(sAttach)
                        End If
                    End While
                End If
                ' Saved items are marked unread.
                NewMailItem.UnRead = True
                NewMailItem.Save()
                NewMailItem = Nothing
            End If
            ' Inside the Try, so an exception anywhere above skips the logoff and returns ""
            ' through the Catch.
            rdoSession.Logoff()
        Catch ex As Exception
            JournalSave = ""
        End Try
        JournalSave = ""
    End Function
    ''' <summary>
    ''' Reads note fields from mailsaving.txt and passes them to NotesSave. Attachment lines are not
    ''' read here, and it returns "" in every case.
    ''' </summary>
    Function notes()
        Dim configpath As String
        Dim MailboxFolderPath As String
        Dim line As String
        Dim Subject As String
        Dim SenderName As String
        Dim SentDate As String
        Dim Body As String
        Dim emailtype As String
        MailboxFolderPath = ""
        Body = ""
        Subject = ""
        SenderName = ""
        SentDate = ""
        emailtype = ""
        Try
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                While sr.Peek <> -1
                    line = sr.ReadLine
                    If Strings.Left(line, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line, InStr(line, "FolderPath:") + 11))
                    ElseIf Strings.Left(line, 5) = "Body:" Then
                        Body = Trim(Mid(line, InStr(line, "Body:") + 5))
                    ElseIf Strings.Left(line, 8) = "SUBJECT:" Then
                        Subject = Trim(Mid(line, InStr(line, "SUBJECT:") + 8))
                    ElseIf Strings.Left(line, 5) = "FROM:" Then
                        SenderName = Trim(Mid(line, InStr(line, "FROM:") + 5))
                    ElseIf Strings.Left(line, 5) = "DATE:" Then
                        SentDate = Trim(Mid(line, InStr(line, "DATE:") + 5))
                    ElseIf Strings.Left(line, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line, InStr(line, "TYPE:") + 5))
                    End If
                End While
                ' Unlike journal, the line-break markers are replaced once after reading, with the
                ' same result.
                Body = Strings.Replace(Body, "<newlinebreak>", vbCrLf)
                Body = Strings.Replace(Body, "\cama", ",")
                sr.Close()
            End If
            ' Like journal, this call runs even when mailsaving.txt is missing, passing empty
            ' values.
            NotesSave(MailboxFolderPath, Subject, SenderName, SentDate, Body, emailtype)
        Catch ex As Exception
            notes = ""
        End Try
        notes = ""
    End Function
    ''' <summary>
    ''' Adds one note item with subject, sender, date and body to the folder at MailboxFolderPath.
    ''' It returns "", and errors are discarded.
    ''' </summary>
    Function NotesSave(ByVal MailboxFolderPath As String, ByVal Subject As String, ByVal SenderName As String, ByVal SentDate As String, ByVal Body As String, ByVal emailtype As String)
        Try
            Dim NewNoteItem As Object
            Dim rdoSession As Redemption.RDOSession = CreateObject("Redemption.RDOSession")
            Dim rdoMailbox1 As Redemption.RDOFolder
            rdoSession.Logon()
            ' Without a logon nothing is added, and Logoff still runs.
            If (rdoSession.LoggedOn) Then
                rdoMailbox1 = rdoSession.GetFolderFromPath(MailboxFolderPath)
                ' The empty Then branch means a folder with an empty AddressBookName gets no item,
                ' which matches the Not test in JournalSave.
                If rdoMailbox1.AddressBookName = "" Then

                Else

                    NewNoteItem = rdoMailbox1.Items.Add(5)
                    If Subject <> "" Then
                        NewNoteItem.Subject = Subject
                        NewNoteItem.ConversationTopic = Subject
                    End If
                    If SenderName <> "" Then
                        NewNoteItem.SenderName = SenderName
                    End If
                    ' Same date handling as JournalSave: months become two-digit numbers, the text
                    ' is parsed day first with en-GB, and the current time is used on failure.
                    If SentDate <> "" Then
                        SentDate = Strings.Replace(SentDate, "Jan", "01")
                        SentDate = Strings.Replace(SentDate, "Feb", "02")
                        SentDate = Strings.Replace(SentDate, "Mar", "03")
                        SentDate = Strings.Replace(SentDate, "Apr", "04")
                        SentDate = Strings.Replace(SentDate, "May", "05")
                        SentDate = Strings.Replace(SentDate, "Jun", "06")
                        SentDate = Strings.Replace(SentDate, "Jul", "07")
                        SentDate = Strings.Replace(SentDate, "Aug", "08")
                        SentDate = Strings.Replace(SentDate, "Sep", "09")
                        SentDate = Strings.Replace(SentDate, "Oct", "10")
                        SentDate = Strings.Replace(SentDate, "Nov", "11")
                        SentDate = Strings.Replace(SentDate, "Dec", "12")
                        Try
                            Dim sentDateValue As DateTime = DateTime.Parse(SentDate, CultureInfo.CreateSpecificCulture("en-GB"))
                            SentDate = sentDateValue.ToString()
                            NewNoteItem.SentOn = SentDate
                        Catch ex As Exception
                            NewNoteItem.SentOn = Now
                        End Try
                    End If
                    If Body <> "" Then
                        If emailtype = "txt" Then
                            NewNoteItem.Body = Body
                        ElseIf emailtype = "html" Then
                            NewNoteItem.HTMLBody = Body
                        ElseIf emailtype = "rtf" Then
                            NewNoteItem.RTFBody = Body
                        Else
                            NewNoteItem.Body = Body
                        End If

                    End If
                    ' Marked unread before saving, like every other item this module creates.
                    NewNoteItem.UnRead = True
                    NewNoteItem.Save()
                    NewNoteItem = Nothing
                End If
            End If
            rdoSession.Logoff()
        Catch ex As Exception
            NotesSave = ""
        End Try
        NotesSave = ""
    End Function
    ''' <summary>
    ''' Reads task fields from mailsaving.txt, loads the body from the file that the Body line
    ''' names, and passes everything to TasksSave. It returns "" in every case.
    ''' </summary>
    Function task()
        Dim configpath As String
        Dim line1 As String
        Dim MailboxFolderPath As String
        Dim Subject As String
        Dim SenderName As String
        Dim StartDate As String
        Dim DueDate As String
        Dim Owner As String
        Dim Body As String
        Dim Bodypath As String
        Dim emailtype As String
        MailboxFolderPath = ""
        DueDate = ""
        Bodypath = ""
        Body = ""
        Subject = ""
        SenderName = ""
        StartDate = ""
        Owner = ""
        emailtype = ""
        Try
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                While sr.Peek <> -1
                    line1 = sr.ReadLine
                    If Strings.Left(line1, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line1, InStr(line1, "FolderPath:") + 11))
                    ElseIf Strings.Left(line1, 5) = "Body:" Then
                        ' For tasks the Body line holds a file path, not the text; the text is
                        ' read from that file after the key lines are parsed.
                        Bodypath = Trim(Mid(line1, InStr(line1, "Body:") + 5))
                    ElseIf Strings.Left(line1, 8) = "SUBJECT:" Then
                        Subject = Trim(Mid(line1, InStr(line1, "SUBJECT:") + 8))
                    ElseIf Strings.Left(line1, 5) = "FROM:" Then
                        SenderName = Trim(Mid(line1, InStr(line1, "FROM:") + 5))
                    ElseIf Strings.Left(line1, 10) = "STARTDATE:" Then
                        StartDate = Trim(Mid(line1, InStr(line1, "STARTDATE:") + 10))
                    ElseIf Strings.Left(line1, 8) = "DUEDATE:" Then
                        DueDate = Trim(Mid(line1, InStr(line1, "DUEDATE:") + 8))
                    ElseIf Strings.Left(line1, 6) = "OWNER:" Then
                        Owner = Trim(Mid(line1, InStr(line1, "OWNER:") + 6))
                    ElseIf Strings.Left(line1, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line1, InStr(line1, "TYPE:") + 5))
                    End If
                    ' Checked after every line. Once StartDate is set, an empty DueDate copies it,
                    ' and a later DUEDATE line still overwrites it, so without a DUEDATE line the
                    ' due date equals the start date.
                    If DueDate = "" Then
                        DueDate = StartDate
                    End If
                End While
                sr.Close()
            End If
            ' Each line of the body file is appended with CRLF, so the body always ends with a
            ' line break. A missing file leaves the body empty.
            If Bodypath <> "" Then
                If IO.File.Exists(Bodypath) Then
                    Dim sr1 As IO.StreamReader = New IO.StreamReader(Bodypath)
                    While sr1.Peek <> -1
                        Body = Body & sr1.ReadLine & vbCrLf
                    End While
                    sr1.Close()
                End If
            End If
            ' Status and Categories are passed empty, so TasksSave applies its default status.
            TasksSave(MailboxFolderPath, Subject, SenderName, StartDate, DueDate, Owner, Body, "", "", emailtype)
        Catch ex As Exception
            task = ""
        End Try
        task = ""
    End Function
    ''' <summary>
    ''' Adds one task item to the folder at MailboxFolderPath, filling the subject, sender, start
    ''' and due dates, owner, body and status. It returns "", and errors are discarded.
    ''' </summary>
    Function TasksSave(ByVal MailboxFolderPath As String, ByVal Subject As String, ByVal SenderName As String, ByVal StartDate As String, ByVal DueDate As String, ByVal Owner As String, ByVal Body As String, ByVal Status As String, ByVal Categories As String, ByVal emailtype As String)
        Try
            Dim NewTaskItem As Object
            Dim rdoSession As Redemption.RDOSession
            rdoSession = CreateObject("Redemption.RDOSession")
            Dim rdoMailbox1 As Redemption.RDOFolder
            rdoSession.Logon()
            If (rdoSession.LoggedOn) Then
                rdoMailbox1 = rdoSession.GetFolderFromPath(MailboxFolderPath)
                If rdoMailbox1.AddressBookName = "" Then

                Else

                    NewTaskItem = rdoMailbox1.Items.Add(3)
                    If Subject <> "" Then
                        NewTaskItem.Subject = Subject
                        NewTaskItem.ConversationTopic = Subject
                    End If
                    If SenderName <> "" Then
                        NewTaskItem.SenderName = SenderName
                    End If
                    If StartDate <> "" Then
                        ' Tasks replace months with number plus "/" and parse with en-US, month
                        ' first, so "Mar 05 yyyy" becomes "03/ 05 yyyy". The other item types use
                        ' bare numbers and en-GB.
                        StartDate = Strings.Replace(StartDate, "Jan", "01/")
                        StartDate = Strings.Replace(StartDate, "Feb", "02/")
                        StartDate = Strings.Replace(StartDate, "Mar", "03/")
                        StartDate = Strings.Replace(StartDate, "Apr", "04/")
                        StartDate = Strings.Replace(StartDate, "May", "05/")
                        StartDate = Strings.Replace(StartDate, "Jun", "06/")
                        StartDate = Strings.Replace(StartDate, "Jul", "07/")
                        StartDate = Strings.Replace(StartDate, "Aug", "08/")
                        StartDate = Strings.Replace(StartDate, "Sep", "09/")
                        StartDate = Strings.Replace(StartDate, "Oct", "10/")
                        StartDate = Strings.Replace(StartDate, "Nov", "11/")
                        StartDate = Strings.Replace(StartDate, "Dec", "12/")
                        Try
                            ' A parse failure sets the start to the current time rather than
                            ' leaving it empty.
                            Dim startDateValue As DateTime = DateTime.Parse(StartDate, CultureInfo.CreateSpecificCulture("en-US"))
                            StartDate = startDateValue.ToString()
                            NewTaskItem.StartDate = StartDate
                        Catch ex As Exception
                            NewTaskItem.StartDate = Now
                        End Try
                    End If
                    ' Set for every task, whatever dates were given.
                    NewTaskItem.ReminderOverrideDefault = True
                    If Owner <> "" Then
                        NewTaskItem.Owner = Owner
                    End If
                    ' Same month-to-"MM/" replacement and en-US parse as the start date, with the
                    ' current time on failure.
                    If DueDate <> "" Then
                        DueDate = Strings.Replace(DueDate, "Jan", "01/")
                        DueDate = Strings.Replace(DueDate, "Feb", "02/")
                        DueDate = Strings.Replace(DueDate, "Mar", "03/")
                        DueDate = Strings.Replace(DueDate, "Apr", "04/")
                        DueDate = Strings.Replace(DueDate, "May", "05/")
                        DueDate = Strings.Replace(DueDate, "Jun", "06/")
                        DueDate = Strings.Replace(DueDate, "Jul", "07/")
                        DueDate = Strings.Replace(DueDate, "Aug", "08/")
                        DueDate = Strings.Replace(DueDate, "Sep", "09/")
                        DueDate = Strings.Replace(DueDate, "Oct", "10/")
                        DueDate = Strings.Replace(DueDate, "Nov", "11/")
                        DueDate = Strings.Replace(DueDate, "Dec", "12/")
                        Try
                            Dim dueDateValue As DateTime = DateTime.Parse(DueDate, CultureInfo.CreateSpecificCulture("en-US"))
                            DueDate = dueDateValue.ToString()
                            NewTaskItem.DueDate = DueDate
                        Catch ex As Exception
                            NewTaskItem.DueDate = Now
                        End Try
                    End If

                    If Body <> "" Then
                        If emailtype = "txt" Then
                            NewTaskItem.Body = Body
                        ElseIf emailtype = "html" Then
                            NewTaskItem.HTMLBody = Body
                        ElseIf emailtype = "rtf" Then
                            NewTaskItem.RTFBody = Body
                        Else
                            NewTaskItem.Body = Body
                        End If

                    End If
                    ' Known status words map to fixed numeric codes; the comparisons are exact.
                    If Status = "Not Started" Then
                        NewTaskItem.Status = 0
                    ElseIf Status = "Deferred" Then
                        NewTaskItem.Status = 4
                    ElseIf Status = "In Progress" Then
                        NewTaskItem.Status = 1
                    ElseIf Status = "Complete" Then
                        NewTaskItem.Status = 2
                    ElseIf Status = "Waiting" Then
                        NewTaskItem.Status = 3
                    Else
                        ' Empty or unknown text, including the empty value that task always
                        ' passes, gets the same code as "Not Started".
                        NewTaskItem.Status = 0
                    End If
                    NewTaskItem.UnRead = True
                    NewTaskItem.Save()
                    NewTaskItem = Nothing
                End If
            End If
            rdoSession.Logoff()
        Catch ex As Exception
            TasksSave = ""
        End Try
        TasksSave = ""
    End Function
    ''' <summary>
    ''' Reads appointment fields from mailsaving.txt, loads the body file, and saves only when a
    ''' folder path was found. It returns "true" in every case.
    ''' </summary>
    Function appointment()
        Dim configpath As String
        Dim line1 As String
        Dim MailboxFolderPath As String
        Dim Subject As String
        Dim Location As String
        Dim Start As String
        Dim enddate As String
        Dim Body As String
        Dim Bodypath As String
        Dim emailtype As String
        Dim attachments As String
        Dim timezone As String


        line1 = ""
        MailboxFolderPath = ""
        Bodypath = ""
        Body = ""
        Subject = ""
        Location = ""
        Start = ""
        enddate = ""
        attachments = ""
        emailtype = ""
        timezone = ""
        Try
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                While sr.Peek <> -1
                    line1 = sr.ReadLine
                    If Strings.Left(line1, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line1, InStr(line1, "FolderPath:") + 11))
                    ElseIf Strings.Left(line1, 5) = "Body:" Then
                        Bodypath = Trim(Mid(line1, InStr(line1, "Body:") + 5))
                    ElseIf Strings.Left(line1, 8) = "SUBJECT:" Then
                        Subject = Trim(Mid(line1, InStr(line1, "SUBJECT:") + 8))
                    ElseIf Strings.Left(line1, 9) = "LOCATION:" Then
                        Location = Trim(Mid(line1, InStr(line1, "LOCATION:") + 9))
                    ElseIf Strings.Left(line1, 10) = "STARTDATE:" Then
                        Start = Trim(Mid(line1, InStr(line1, "STARTDATE:") + 10))
                    ElseIf Strings.Left(line1, 8) = "ENDDATE:" Then
                        enddate = Trim(Mid(line1, InStr(line1, "ENDDATE:") + 8))
                    ElseIf Strings.Left(line1, 11) = "ATTACHMENT:" Then
                        attachments = Trim(Mid(line1, InStr(line1, "ATTACHMENT:") + 11))
                    ElseIf Strings.Left(line1, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line1, InStr(line1, "TYPE:") + 5))
                    ElseIf Strings.Left(line1, 9) = "timezone:" Then
                        timezone = Trim(Mid(line1, InStr(line1, "timezone:") + 9))
                    End If
                End While
                sr.Close()
            End If
            If Bodypath <> "" Then
                If IO.File.Exists(Bodypath) Then
                    Dim sr1 As IO.StreamReader = New IO.StreamReader(Bodypath)
                    While sr1.Peek <> -1
                        Body = Body & sr1.ReadLine & vbCrLf
                    End While
                    sr1.Close()
                End If
            End If
            ' Unlike journal, notes and task, nothing is saved when no FolderPath line was read.
            If MailboxFolderPath <> "" Then
                ' Duration, BusyStatus and Categories are passed empty, so AppointmentSave skips
                ' them.
                AppointmentSave(MailboxFolderPath, Subject, Location, Start, enddate, "", "", "", Body, attachments, emailtype, timezone)
            End If
        Catch ex As Exception
            appointment = "true"
        End Try
        appointment = "true"
    End Function
    ''' <summary>
    ''' Adds one appointment to the folder at MailboxFolderPath, setting subject, location,
    ''' attachments, start and end, optional duration and busy status, and body. It returns "ddd",
    ''' and errors are discarded.
    ''' </summary>
    Function AppointmentSave(ByVal MailboxFolderPath As String, ByVal Subject As String, ByVal Location As String, ByVal Start As String, ByVal enddate As String, ByVal Duration As String, ByVal BusyStatus As String, ByVal Categories As String, ByVal Body As String, ByVal attachment As String, ByVal emailtype As String, ByVal timezone As String)
        Try
            Dim NewApptItem As Object
            Dim rdoSession As Redemption.RDOSession = CreateObject("Redemption.RDOSession")
            Dim rdoMailbox1 As Object
            Dim p As Integer
            Dim pos As Integer
            Dim sAttach As String
            Dim l As Integer
            Dim sfiles As String
            p = 1
            rdoSession.Logon()
            If (rdoSession.LoggedOn) Then
                rdoMailbox1 = rdoSession.GetFolderFromPath(MailboxFolderPath)
                If Not (rdoMailbox1.AddressBookName = "") Then
                    NewApptItem = rdoMailbox1.Items.Add(1)
                    If Subject <> "" Then
                        NewApptItem.Subject = Subject
                        NewApptItem.ConversationTopic = Subject
                        ' The subject is also written as the sender name, so an appointment
                        ' without a subject gets neither.
                        NewApptItem.SenderName = Subject
                    End If
                    If Location <> "" Then
                        NewApptItem.Location = Location
                    End If
                    ' Same ";" splitting as in JournalSave, here with p as the cursor and pos as
                    ' the separator position.
                    sfiles = attachment
                    If sfiles <> "" Then
                        l = Len(sfiles)
                        While p < l
                            pos = InStr(p, sfiles, ";")
                            If pos Then
                                sAttach = Mid(sfiles, p, pos - p)
                                p = pos + 1
                                NewApptItem.Attachments.Add(sAttach)
                            Else
                                sAttach = Mid(sfiles, p)
                                p = l
                                NewApptItem.Attachments.Add(sAttach)
                            End If
                        End While
                    End If
                    If Start <> "" Then
                        Start = Strings.Replace(Start, "Jan", "01")
                        Start = Strings.Replace(Start, "Feb", "02")
                        Start = Strings.Replace(Start, "Mar", "03")
                        Start = Strings.Replace(Start, "Apr", "04")
                        Start = Strings.Replace(Start, "May", "05")
                        Start = Strings.Replace(Start, "Jun", "06")
                        Start = Strings.Replace(Start, "Jul", "07")
                        Start = Strings.Replace(Start, "Aug", "08")
                        Start = Strings.Replace(Start, "Sep", "09")
                        Start = Strings.Replace(Start, "Oct", "10")
                        Start = Strings.Replace(Start, "Nov", "11")
                        Start = Strings.Replace(Start, "Dec", "12")
                        Try
                            ' Parsed day first with en-GB after two-digit month replacement; the
                            ' current time replaces unparseable text.
                            Dim startValue As DateTime = DateTime.Parse(Start, CultureInfo.CreateSpecificCulture("en-GB"))
                            Start = startValue.ToString()
                            NewApptItem.Start = Start
                            ' The start value is also used as the sent time.
                            NewApptItem.SentOn = Start
                        Catch ex As Exception
                            NewApptItem.Start = Now
                            NewApptItem.SentOn = Now
                        End Try
                    End If
                    If enddate <> "" Then
                        enddate = Strings.Replace(enddate, "Jan", "01")
                        enddate = Strings.Replace(enddate, "Feb", "02")
                        enddate = Strings.Replace(enddate, "Mar", "03")
                        enddate = Strings.Replace(enddate, "Apr", "04")
                        enddate = Strings.Replace(enddate, "May", "05")
                        enddate = Strings.Replace(enddate, "Jun", "06")
                        enddate = Strings.Replace(enddate, "Jul", "07")
                        enddate = Strings.Replace(enddate, "Aug", "08")
                        enddate = Strings.Replace(enddate, "Sep", "09")
                        enddate = Strings.Replace(enddate, "Oct", "10")
                        enddate = Strings.Replace(enddate, "Nov", "11")
                        enddate = Strings.Replace(enddate, "Dec", "12")
                        Try
                            Dim endValue As DateTime = DateTime.Parse(enddate, CultureInfo.CreateSpecificCulture("en-GB"))
                            enddate = endValue.ToString()
                            NewApptItem.End = enddate
                        Catch ex As Exception
                            NewApptItem.End = Now
                        End Try
                    End If
                    ' Skipped when empty, which is always the case for calls from appointment.
                    If Duration <> "" Then
                        NewApptItem.Duration = Duration
                    End If
                    If BusyStatus <> "" Then
                        ' Exact text matches map to status codes, and any other non-empty text
                        ' gets the same code as "Busy".
                        If BusyStatus = "Free" Then
                            NewApptItem.BusyStatus = 0
                        ElseIf BusyStatus = "Tentative" Then
                            NewApptItem.BusyStatus = 1
                        ElseIf BusyStatus = "Busy" Then
                            NewApptItem.BusyStatus = 2
                        ElseIf BusyStatus = "Out of Office" Then
                            NewApptItem.BusyStatus = 3
                        Else
                            NewApptItem.BusyStatus = 2
                        End If
                    End If
                    ' The body is assigned even when empty, using the same TYPE rule as the other
                    ' items.
                    If emailtype = "txt" Then
                        NewApptItem.Body = Body
                    ElseIf emailtype = "html" Then
                        NewApptItem.HTMLBody = Body
                    ElseIf emailtype = "rtf" Then
                        NewApptItem.RTFBody = Body
                    Else
                        NewApptItem.Body = Body
                    End If
                    NewApptItem.UnRead = True
                    NewApptItem.Save()
                    NewApptItem = Nothing
                End If
            End If
            rdoSession.Logoff()
        Catch ex As Exception
            AppointmentSave = "ddd"
        End Try
        ' The Catch assigns the same value, so callers cannot tell a failed save from a successful
        ' one.
        AppointmentSave = "ddd"
    End Function
    ''' <summary>
    ''' Builds contact data from mailsaving.txt and conatctsaving.txt, loads the body file, and
    ''' passes everything to SaveEDBContact. It returns "true" in every case.
    ''' </summary>
    Function contact()
        Dim configpath As String
        Dim MailboxFolderPath As String
        Dim Bodypath As String
        Dim Body As String
        Dim OtherField As String
        Dim emailtype As String
        MailboxFolderPath = ""
        Bodypath = ""
        Body = ""
        OtherField = ""
        emailtype = ""
        Try
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                Dim line2 As String
                While sr.Peek <> -1
                    line2 = sr.ReadLine
                    If Strings.Left(line2, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line2, InStr(line2, "FolderPath:") + 11))
                    ElseIf Strings.Left(line2, 5) = "Body:" Then
                        Bodypath = Trim(Mid(line2, InStr(line2, "Body:") + 5))
                    ElseIf Strings.Left(line2, 11) = "OTHERFIELD:" Then
                        OtherField = Trim(Mid(line2, InStr(line2, "OTHERFIELD:") + 11))
                    ElseIf Strings.Left(line2, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line2, InStr(line2, "TYPE:") + 5))
                    End If
                    ' Runs after every line; only the OTHERFIELD value is affected.
                    OtherField = Strings.Replace(OtherField, "<newlinebreak>", vbCrLf)
                End While
                sr.Close()
            End If
            ' Each line of this second file is appended to OtherField with CRLF, so a contact's
            ' fields can come from either file or both.
            configpath = Application.StartupPath & "\conatctsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr2 As IO.StreamReader = New IO.StreamReader(configpath)
                While sr2.Peek <> -1
                    ' The appended CRLF becomes part of the last "<br>" field, because
                    ' SaveEDBContact splits only on "<br>".
                    OtherField = OtherField & sr2.ReadLine & vbCrLf
                    OtherField = Strings.Replace(OtherField, "<newlinebreak>", vbCrLf)
                End While
                sr2.Close()
            End If
            ' Same body-file reading as task and appointment.
            If Bodypath <> "" Then
                If IO.File.Exists(Bodypath) Then
                    Dim sr3 As IO.StreamReader = New IO.StreamReader(Bodypath)
                    While sr3.Peek <> -1
                        Body = Body & sr3.ReadLine & vbCrLf
                    End While
                    sr3.Close()
                End If
            End If
            ' Called whether or not either file existed, so an empty folder path is still
            ' resolved.
            SaveEDBContact(MailboxFolderPath, Body, OtherField, emailtype)
        Catch ex As Exception
            contact = "true"
        End Try
        contact = "true"
    End Function
    ''' <summary>
    ''' Splits OtherField into positional fields and copies each non-empty one to a fixed contact
    ''' property, then sets the body and saves the contact. It returns "true", and errors are
    ''' discarded.
    ''' </summary>
    Function SaveEDBContact(ByVal MailboxFolderPath As String, ByVal Body As String, ByVal OtherField As String, ByVal emailtype As String)
        Try
            Dim rdoMailbox1 As Redemption.RDOFolder
            Dim NewContactItem As Object
            Dim contactstr As String
            Dim contactArray As Object
            Dim rdoSession As Redemption.RDOSession = CreateObject("Redemption.RDOSession")
            Dim contactarrayNum As Integer
            Dim fullname As String
            rdoSession.Logon()

            If rdoSession.LoggedOn Then
                rdoMailbox1 = rdoSession.GetFolderFromPath(MailboxFolderPath)
                If rdoMailbox1.AddressBookName = "" Then

                Else
                    NewContactItem = rdoMailbox1.Items.Add(2)
                    ' Commas in the data arrive as "\cama" and are restored before splitting, so a
                    ' comma never acts as a separator here.
                    OtherField = Strings.Replace(OtherField, "\cama", ",")
                    ' Fields are separated by "<br>", and the position alone decides which
                    ' property each value fills.
                    contactArray = Strings.Split(OtherField, "<br>")
                    contactarrayNum = UBound(contactArray)
                    ' Field k is read only when UBound exceeds k, so another "<br>" must follow
                    ' it. "A<br>B" sets FullName to A, but FirstName stays unset because B is the
                    ' last segment.
                    If contactarrayNum > 0 Then
                        If Not contactArray(0) = "" Then
                            fullname = contactArray(0)
                            ' A full name that consists only of the pair "ÿþ" is cleared to empty.
                            ' Longer names are not touched.
                            If Len(fullname) = 2 Then fullname = Strings.Replace(fullname, "ÿþ", "")
                            NewContactItem.FullName = fullname
                            NewContactItem.ConversationTopic = fullname
                        End If
                    End If
                    If contactarrayNum > 1 Then
                        If Not contactArray(1) = "" Then
                            NewContactItem.FirstName = contactArray(1)
                        End If
                    End If
                    If contactarrayNum > 2 Then
                        If Not contactArray(2) = "" Then
                            NewContactItem.MiddleName = contactArray(2)
                        End If
                    End If
                    If contactarrayNum > 3 Then
                        If Not contactArray(3) = "" Then
                            NewContactItem.LastName = contactArray(3)
                        End If
                    End If
                    If contactarrayNum > 4 Then
                        If Not contactArray(4) = "" Then
                            NewContactItem.CompanyName = contactArray(4)
                        End If
                    End If
                    If contactarrayNum > 5 Then
                        If Not contactArray(5) = "" Then
                            ' Fields 5 and 6 both write FileAs; when both are non-empty, field 6
                            ' wins because it is applied later.
                            NewContactItem.FileAs = contactArray(5)
                        End If
                    End If
                    If contactarrayNum > 6 Then
                        If Not contactArray(6) = "" Then
                            NewContactItem.FileAs = contactArray(6)
                        End If
                    End If
                    If contactarrayNum > 7 Then
                        If Not contactArray(7) = "" Then
                            NewContactItem.Email1Address = contactArray(7)
                        End If
                    End If
                    If contactarrayNum > 8 Then
                        If Not contactArray(8) = "" Then
                            NewContactItem.Email1DisplayName = contactArray(8)
                        End If
                    End If
                    If contactarrayNum > 9 Then
                        If Not contactArray(9) = "" Then
                            NewContactItem.Email2Address = contactArray(9)
                        End If
                    End If
                    If contactarrayNum > 10 Then
                        If Not contactArray(10) = "" Then
                            NewContactItem.Email2DisplayName = contactArray(10)
                            ' When field 9 is empty, the display name from field 10 is also used
                            ' as the second email address.
                            If contactArray(9) = "" Then
                                NewContactItem.Email2Address = contactArray(10)
                            End If
                        End If
                    End If
                    If contactarrayNum > 11 Then
                        If Not contactArray(11) = "" Then
                            NewContactItem.Email3Address = contactArray(11)
                        End If
                    End If
                    If contactarrayNum > 12 Then
                        If Not contactArray(12) = "" Then
                            NewContactItem.Email3DisplayName = contactArray(12)
                        End If
                    End If
                    If contactarrayNum > 13 Then
                        If Not contactArray(13) = "" Then
                            NewContactItem.JobTitle = contactArray(13)
                        End If
                    End If
                    If contactarrayNum > 14 Then
                        If Not contactArray(14) = "" Then
                            NewContactItem.HomeTelephoneNumber = contactArray(14)
                        End If
                    End If
                    If contactarrayNum > 15 Then
                        If Not contactArray(15) = "" Then
                            NewContactItem.Home2TelephoneNumber = contactArray(15)
                        End If
                    End If
                    If contactarrayNum > 16 Then
                        If Not contactArray(16) = "" Then
                            NewContactItem.BusinessTelephoneNumber = contactArray(16)
                        End If
                    End If
                    If contactarrayNum > 17 Then
                        If Not contactArray(17) = "" Then
                            NewContactItem.Business2TelephoneNumber = contactArray(17)
                        End If
                    End If
                    If contactarrayNum > 18 Then
                        If Not contactArray(18) = "" Then
                            NewContactItem.MobileTelephoneNumber = contactArray(18)
                        End If
                    End If
                    If contactarrayNum > 19 Then
                        If Not contactArray(19) = "" Then
                            NewContactItem.OtherTelephoneNumber = contactArray(19)
                        End If
                    End If
                    If contactarrayNum > 20 Then
                        If Not contactArray(20) = "" Then
                            NewContactItem.OtherFaxNumber = contactArray(20)
                        End If
                    End If
                    If contactarrayNum > 21 Then
                        If Not contactArray(21) = "" Then
                            NewContactItem.BusinessHomePage = contactArray(21)
                        End If
                    End If
                    If contactarrayNum > 22 Then
                        If Not contactArray(22) = "" Then
                            NewContactItem.BusinessAddress = contactArray(22)
                        End If
                    End If
                    If contactarrayNum > 23 Then
                        If Not contactArray(23) = "" Then
                            NewContactItem.BusinessAddressStreet = contactArray(23)
                        End If
                    End If
                    If contactarrayNum > 24 Then
                        If Not contactArray(24) = "" Then
                            NewContactItem.BusinessAddressCity = contactArray(24)
                        End If
                    End If
                    If contactarrayNum > 25 Then
                        If Not contactArray(25) = "" Then
                            NewContactItem.BusinessAddressState = contactArray(25)
                        End If
                    End If
                    If contactarrayNum > 26 Then
                        If Not contactArray(26) = "" Then
                            NewContactItem.BusinessAddressCountry = contactArray(26)
                        End If
                    End If
                    If contactarrayNum > 27 Then
                        If Not contactArray(27) = "" Then
                            NewContactItem.BusinessAddressPostalCode = contactArray(27)
                        End If
                    End If
                    If contactarrayNum > 28 Then
                        If Not contactArray(28) = "" Then
                            NewContactItem.BusinessFaxNumber = contactArray(28)
                        End If
                    End If
                    If contactarrayNum > 29 Then
                        If Not contactArray(29) = "" Then
                            ' One value fills both the personal home page and the web page
                            ' properties.
                            NewContactItem.PersonalHomePage = contactArray(29)
                            NewContactItem.WebPage = contactArray(29)
                        End If
                    End If
                    If contactarrayNum > 30 Then
                        If Not contactArray(30) = "" Then
                            NewContactItem.OtherAddressStreet = contactArray(30)
                        End If
                    End If
                    If contactarrayNum > 31 Then
                        If Not contactArray(31) = "" Then
                            NewContactItem.OtherAddressState = contactArray(31)
                        End If
                    End If
                    If contactarrayNum > 32 Then
                        If Not contactArray(32) = "" Then
                            NewContactItem.OtherAddressCity = contactArray(32)
                        End If
                    End If
                    If contactarrayNum > 33 Then
                        If Not contactArray(33) = "" Then
                            NewContactItem.OtherAddressCountry = contactArray(33)
                        End If
                    End If
                    If contactarrayNum > 34 Then
                        If Not contactArray(34) = "" Then
                            NewContactItem.Initials = contactArray(34)
                        End If
                    End If
                    If contactarrayNum > 35 Then
                        If Not contactArray(35) = "" Then
                            NewContactItem.HomeAddress = contactArray(35)
                        End If
                    End If
                    If contactarrayNum > 36 Then
                        If Not contactArray(36) = "" Then
                            NewContactItem.HomeAddressStreet = contactArray(36)
                        End If
                    End If
                    If contactarrayNum > 37 Then
                        If Not contactArray(37) = "" Then
                            NewContactItem.HomeAddressState = contactArray(37)
                        End If
                    End If
                    If contactarrayNum > 38 Then
                        If Not contactArray(38) = "" Then
                            NewContactItem.HomeAddressCity = contactArray(38)
                        End If
                    End If
                    If contactarrayNum > 39 Then
                        If Not contactArray(39) = "" Then
                            NewContactItem.HomeAddressCountry = contactArray(39)
                        End If
                    End If
                    If contactarrayNum > 40 Then
                        If Not contactArray(40) = "" Then
                            NewContactItem.HomeAddressPostalCode = contactArray(40)
                        End If
                    End If
                    If contactarrayNum > 41 Then
                        If Not contactArray(41) = "" Then
                            NewContactItem.Categories = contactArray(41)
                        End If
                    End If
                    If contactarrayNum > 42 Then
                        If Not contactArray(42) = "" Then
                            NewContactItem.Title = contactArray(42)
                        End If
                    End If
                    If contactarrayNum > 43 Then
                        If Not contactArray(43) = "" Then
                            NewContactItem.NickName = contactArray(43)
                        End If
                    End If
                    If contactarrayNum > 44 Then
                        If Not contactArray(44) = "" Then
                            NewContactItem.OfficeLocation = contactArray(44)
                        End If
                    End If
                    If contactarrayNum > 45 Then
                        If Not contactArray(45) = "" Then
                            NewContactItem.Department = contactArray(45)
                        End If
                    End If
                    If contactarrayNum > 46 Then
                        If Not contactArray(46) = "" Then
                            ' The birthday uses the same month-to-number replacement and day-first
                            ' en-GB parse as the other dates.
                            contactstr = contactArray(46)
                            If contactstr <> "" Then
                                contactstr = Strings.Replace(contactstr, "Jan", "01")
                                contactstr = Strings.Replace(contactstr, "Feb", "02")
                                contactstr = Strings.Replace(contactstr, "Mar", "03")
                                contactstr = Strings.Replace(contactstr, "Apr", "04")
                                contactstr = Strings.Replace(contactstr, "May", "05")
                                contactstr = Strings.Replace(contactstr, "Jun", "06")
                                contactstr = Strings.Replace(contactstr, "Jul", "07")
                                contactstr = Strings.Replace(contactstr, "Aug", "08")
                                contactstr = Strings.Replace(contactstr, "Sep", "09")
                                contactstr = Strings.Replace(contactstr, "Oct", "10")
                                contactstr = Strings.Replace(contactstr, "Nov", "11")
                                contactstr = Strings.Replace(contactstr, "Dec", "12")
                                ' Unlike the other dates, a failed parse leaves the birthday unset
                                ' instead of using the current time.
                                Try
                                    Dim contactdate As DateTime = DateTime.Parse(contactstr, CultureInfo.CreateSpecificCulture("en-GB"))
                                    contactstr = contactdate.ToString()
                                    NewContactItem.Birthday = contactstr
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                    If contactarrayNum > 47 Then
                        If Not contactArray(47) = "" Then
                            NewContactItem.Suffix = contactArray(47)
                        End If
                    End If
                    If contactarrayNum > 48 Then
                        If Not contactArray(48) = "" Then
                            NewContactItem.Profession = contactArray(48)
                        End If
                    End If
                    ' The same TYPE rule as the other items, and the body is assigned even when
                    ' empty.
                    If emailtype = "txt" Then
                        NewContactItem.Body = Body
                    ElseIf emailtype = "html" Then
                        NewContactItem.HTMLBody = Body
                    ElseIf emailtype = "rtf" Then
                        NewContactItem.RTFBody = Body
                    Else
                        NewContactItem.Body = Body
                    End If
                    NewContactItem.UnRead = True
                    NewContactItem.Save()
                    NewContactItem = Nothing
                    ' Both references are cleared before Logoff.
                    rdoMailbox1 = Nothing
                End If
            End If
            rdoSession.Logoff()
        Catch ex As Exception
            SaveEDBContact = "true"
        End Try
        SaveEDBContact = "true"
    End Function
    ''' <summary>
    ''' Reads mail fields from mailsaving.txt, loads the body from the BPATH file, and saves through
    ''' emailsaving. It shows any error in a message box and returns "save" in every case.
    ''' </summary>
    Function mail()
        Dim configpath As String
        Dim MailboxFolderPath As String
        Dim Subject As String
        Dim to1 As String
        Dim cc As String
        Dim bcc As String
        Dim body As String
        Dim bpath As String
        Dim emailtype As String
        Dim attachment As String
        Dim emaildate As String
        Dim line As String
        MailboxFolderPath = ""
        bpath = ""
        body = ""
        Subject = ""
        to1 = ""
        cc = ""
        bcc = ""
        emailtype = ""
        attachment = ""
        emaildate = ""
        Dim importfrom As String
        importfrom = ""
        Try
            configpath = Application.StartupPath & "\mailsaving.txt"
            If IO.File.Exists(configpath) Then
                Dim sr As IO.StreamReader = New IO.StreamReader(configpath)
                While sr.Peek <> -1
                    line = sr.ReadLine
                    ' Keys are matched at the line start. "TO:", "CC:" and "BCC:" cannot be
                    ' confused because Left compares the whole prefix.
                    If Strings.Left(line, 11) = "FolderPath:" Then
                        MailboxFolderPath = Trim(Mid(line, InStr(line, "FolderPath:") + 11))
                    ElseIf Strings.Left(line, 8) = "SUBJECT:" Then
                        Subject = Trim(Mid(line, InStr(line, "SUBJECT:") + 8))
                    ElseIf Strings.Left(line, 3) = "TO:" Then
                        to1 = Trim(Mid(line, InStr(line, "TO:") + 3))
                    ElseIf Strings.Left(line, 3) = "CC:" Then
                        cc = Trim(Mid(line, InStr(line, "CC:") + 3))
                    ElseIf Strings.Left(line, 4) = "BCC:" Then
                        bcc = Trim(Mid(line, InStr(line, "BCC:") + 4))
                    ElseIf Strings.Left(line, 5) = "TYPE:" Then
                        emailtype = Trim(Mid(line, InStr(line, "TYPE:") + 5))
                    ElseIf Strings.Left(line, 5) = "ATTA:" Then
                        attachment = Trim(Mid(line, InStr(line, "ATTA:") + 5))
                    ElseIf Strings.Left(line, 5) = "DATE:" Then
                        emaildate = Trim(Mid(line, InStr(line, "DATE:") + 5))
                    ElseIf Strings.Left(line, 5) = "PATH:" Then
                        ' PATH names the file that emailsaving imports into the new message;
                        ' BPATH, checked next, names the file whose lines become the body.
                        importfrom = Trim(Mid(line, InStr(line, "PATH:") + 5))
                    ElseIf Strings.Left(line, 6) = "BPATH:" Then
                        bpath = Trim(Mid(line, InStr(line, "BPATH:") + 6))
                    End If
                End While
                sr.Close()
                ' File.Exists returns False for an empty path, so without a BPATH line the body
                ' stays empty.
                If IO.File.Exists(bpath) Then
                    Dim bpath1 As IO.StreamReader = New IO.StreamReader(bpath)
                    While bpath1.Peek <> -1
                        body = body & bpath1.ReadLine & vbCrLf
                    End While
                    bpath1.Close()
                End If

                ' Inside the File.Exists test, so no message is created when mailsaving.txt is
                ' missing, unlike journal and notes.
                emailsaving(MailboxFolderPath, Subject, to1, cc, bcc, emailtype, attachment, emaildate, importfrom, body)
            End If
        Catch ex As Exception
            ' This is the only reader that shows its error, and it still returns the same value
            ' afterwards.
            MsgBox(ex.Message)
            mail = "save"
        End Try
        mail = "save"
    End Function
    ''' <summary>
    ''' Creates a message from the file at importfrom, then sets subject, recipients, body and
    ''' dates from the values read, and adds attachments. Returns "true" in every case.
    ''' </summary>
    Function emailsaving(ByVal MailboxFolderPath As String, ByVal Subject As String, ByVal emailto As String, ByVal cc As String, ByVal bcc As String, ByVal emailtype As String, ByVal attachment As String, ByVal emaildate As String, ByVal importfrom As String, ByVal body As String) As String
        Dim rdoMailbox1 As Redemption.RDOFolder
        ' The object created here is replaced by the CreateObject result before it is used.
        Dim rdoSession As Redemption.RDOSession = New Redemption.RDOSessionClass
        Dim NewMailItem As Redemption.RDOMail
        Try
            rdoSession = CreateObject("Redemption.RDOSession")
            rdoSession.Logon()
            If rdoSession.LoggedOn Then
                rdoMailbox1 = rdoSession.GetFolderFromPath(MailboxFolderPath)
                If rdoMailbox1.AddressBookName = "" Then

                Else
                    ' Created only when the folder's AddressBookName is non-empty, as in the other
                    ' save functions.
                    NewMailItem = rdoMailbox1.Items.Add(0)
                    ' Sent and UnRead are set before Import, and the file loaded by Import may set
                    ' its own values over them.
                    NewMailItem.Sent = True
                    NewMailItem.UnRead = True
                    ' The import runs first, so every property assigned after it replaces what the
                    ' imported file supplied.
                    NewMailItem.Import(importfrom, 1024)
                    ' Subject and body are assigned after Import whether they are empty or not, so
                    ' the values read from mailsaving.txt are what gets saved.
                    NewMailItem.Subject = Subject
                    NewMailItem.ConversationTopic = Subject
                    If cc <> "" Then
                        NewMailItem.CC = cc
                    End If
                    If bcc <> "" Then
                        NewMailItem.BCC = bcc
                    End If
                    If emailto <> "" Then
                        ' Only one recipient string is added; CC and BCC are set directly as text
                        ' properties.
                        NewMailItem.Recipients.Add(emailto)
                    End If
                    ' TYPE selects HTMLBody, RTFBody or plain Body, as in the other items.
                    If emailtype = "txt" Then
                        NewMailItem.Body = body
                    ElseIf emailtype = "html" Then
                        NewMailItem.HTMLBody = body
                    ElseIf emailtype = "rtf" Then
                        NewMailItem.RTFBody = body
                    Else
                        NewMailItem.Body = body
                    End If
                    Dim i As Integer
                    Dim p As Integer
                    Dim sAttach As String
                    Dim sfiles As String
                    Dim l As Integer
                    ' Same ";" splitting as JournalSave: "a.txt;b.doc" adds "a.txt" and then
                    ' "b.doc".
                    i = 1
                    sfiles = attachment
                    If sfiles <> "" Then
                        l = Len(sfiles)
                        While i < l
                            p = InStr(i, sfiles, ";")
                            If p Then
                                sAttach = Mid(sfiles, i, p - i)
                                i = p + 1
                                NewMailItem.Attachments.Add(sAttach)
                            Else
                                sAttach = Mid(sfiles, i)
                                i = l
                                NewMailItem.Attachments.Add(sAttach)
                            End If
                        End While
                    End If
                    ' Months become numbers without a leading zero here, so "dd Mar yyyy" becomes
                    ' "dd 3 yyyy", which the day-first en-GB parse reads as day dd of March.
                    If emaildate <> "" Then
                        emaildate = Strings.Replace(emaildate, "Jan", "1")
                        emaildate = Strings.Replace(emaildate, "Feb", "2")
                        emaildate = Strings.Replace(emaildate, "Mar", "3")
                        emaildate = Strings.Replace(emaildate, "Apr", "4")
                        emaildate = Strings.Replace(emaildate, "May", "5")
                        emaildate = Strings.Replace(emaildate, "Jun", "6")
                        emaildate = Strings.Replace(emaildate, "Jul", "7")
                        emaildate = Strings.Replace(emaildate, "Aug", "8")
                        emaildate = Strings.Replace(emaildate, "Sep", "9")
                        emaildate = Strings.Replace(emaildate, "Oct", "10")
                        emaildate = Strings.Replace(emaildate, "Nov", "11")
                        emaildate = Strings.Replace(emaildate, "Dec", "12")
                        Try
                            ' The parsed date sets both the sent and received times, so the
                            ' message sorts by that date.
                            emaildate = DateTime.Parse(emaildate, CultureInfo.CreateSpecificCulture("en-GB")).ToString()
                            NewMailItem.SentOn = emaildate
                            NewMailItem.ReceivedTime = emaildate
                        Catch ex As Exception
                            NewMailItem.SentOn = Now
                            NewMailItem.ReceivedTime = Now
                        End Try
                    Else
                        ' With no DATE line, both times are set to the moment of saving.
                        NewMailItem.SentOn = Now
                        NewMailItem.ReceivedTime = Now
                    End If
                    NewMailItem.Save()
                End If
            End If
            ' Skipped when an exception occurs; the Catch still yields "true".
            rdoSession.Logoff()
        Catch ex As Exception
            emailsaving = "true"
        End Try
        emailsaving = "true"
    End Function
End Module
