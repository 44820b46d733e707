' Stand-in for the Redemption library, the COM library over Outlook's MAPI, which needs Outlook on
' Windows. It keeps a profile's PST stores as folders on disk, with only the members that MailSaving
' calls:
' - the profile, the user's default and only one, is the file Redemption/profile.txt in the user's
'   application-data folder, a line a store: its name, a tab, and the full path of its folder;
' - a store is a folder at the path given for the .pst file, and each mail folder a folder inside
'   it, holding a file ".kind" with the kind number it was made with;
' - an item is the file "<n>.item" in its folder, a line a value, "Name: value", where a backslash,
'   CR and LF are written \\, \r and \n; "Kind: k" first, a line "To: name" a recipient and
'   "Attachment: file" an attachment, copied beside it as "<n>-<file name>".

Namespace Redemption

    Public Class RDOSession
        Private mLoggedOn As Boolean

        Public ReadOnly Property Stores As New RDOStores

        Public ReadOnly Property LoggedOn As Boolean
            Get
                Return mLoggedOn
            End Get
        End Property

        Public Sub Logon()
            mLoggedOn = True
        End Sub

        Public Sub Logoff()
            mLoggedOn = False
        End Sub

        ''' <summary>
        ''' "\\Store\A\B" is folder B in folder A of the store named Store; "\\Store" alone is the
        ''' store's top folder. Throws when the store or a folder is missing.
        ''' </summary>
        Public Function GetFolderFromPath(ByVal folderPath As String) As RDOFolder
            Dim names As String() = folderPath.TrimStart("\"c).Split("\"c)
            Dim store As String() = Profile.Read().Find(Function(s) s(0) = names(0))
            If store Is Nothing Then Throw New DirectoryNotFoundException("No store " & names(0))
            Dim folder As New RDOFolder(names(0), store(1))
            For Each name As String In names.Skip(1)
                Dim location As String = Path.Combine(folder.Location, name)
                If Not Directory.Exists(location) Then Throw New DirectoryNotFoundException("No folder " & folderPath)
                folder = New RDOFolder(name, location)
            Next
            Return folder
        End Function
    End Class

    Public Class RDOSessionClass
        Inherits RDOSession
    End Class

    Friend Module Profile
        Private ReadOnly Property FilePath As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Redemption", "profile.txt")
            End Get
        End Property

        ''' <summary>The profile's stores, each as its name and its folder's full path.</summary>
        Function Read() As List(Of String())
            Dim stores As New List(Of String())
            If File.Exists(FilePath) Then
                For Each line As String In File.ReadAllLines(FilePath)
                    stores.Add(line.Split(ControlChars.Tab))
                Next
            End If
            Return stores
        End Function

        Sub Write(ByVal stores As List(Of String()))
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
            File.WriteAllLines(FilePath, stores.Select(Function(s) String.Join(ControlChars.Tab, s)))
        End Sub
    End Module

    Public Class RDOStores
        Public ReadOnly Property Count As Integer
            Get
                Return Profile.Read().Count
            End Get
        End Property

        ''' <summary>
        ''' Makes the store's folder at storePath, keeping one already there, and adds it to the
        ''' profile under name unless the profile has it already.
        ''' </summary>
        Public Function AddPSTStore(ByVal storePath As String, ByVal format As Integer, ByVal name As String) As RDOStore
            Dim location As String = Path.GetFullPath(storePath)
            Directory.CreateDirectory(location)
            Dim stores As List(Of String()) = Profile.Read()
            If Not stores.Exists(Function(s) s(1) = location) Then
                stores.Add({name, location})
                Profile.Write(stores)
            End If
            Return New RDOStore(location)
        End Function
    End Class

    Public Class RDOStore
        Private ReadOnly mLocation As String

        Friend Sub New(ByVal location As String)
            mLocation = location
        End Sub

        ''' <summary>Renames the store in the profile.</summary>
        Public WriteOnly Property Name As String
            Set(ByVal value As String)
                Dim stores As List(Of String()) = Profile.Read()
                stores.Find(Function(s) s(1) = mLocation)(0) = value
                Profile.Write(stores)
            End Set
        End Property
    End Class

    Public Class RDOFolder
        Friend ReadOnly Location As String

        Friend Sub New(ByVal name As String, ByVal location As String)
            AddressBookName = name
            Me.Location = location
            Items = New RDOItems(location)
            Folders = New RDOFolders(location)
        End Sub

        Public ReadOnly Property AddressBookName As String
        Public ReadOnly Property Items As RDOItems
        Public ReadOnly Property Folders As RDOFolders
    End Class

    Public Class RDOFolders
        Private ReadOnly mLocation As String

        Friend Sub New(ByVal location As String)
            mLocation = location
        End Sub

        ''' <summary>Makes the folder and keeps its kind (6 Inbox, 9 calendar, 10 contacts, ...).</summary>
        Public Function Add(ByVal name As String, ByVal kind As Integer) As RDOFolder
            Dim location As String = Path.Combine(mLocation, name)
            Directory.CreateDirectory(location)
            File.WriteAllText(Path.Combine(location, ".kind"), kind.ToString())
            Return New RDOFolder(name, location)
        End Function
    End Class

    Public Class RDOItems
        Private ReadOnly mLocation As String

        Friend Sub New(ByVal location As String)
            mLocation = location
        End Sub

        ''' <summary>A new item of the kind: 0 mail, 1 appointment, 2 contact, 3 task, 4 journal entry, 5 note.</summary>
        Public Function Add(ByVal kind As Integer) As RDOMail
            Dim item As RDOMail
            Select Case kind
                Case 1 : item = New RDOAppointmentItem
                Case 2 : item = New RDOContactItem
                Case 3 : item = New RDOTaskItem
                Case 4 : item = New RDOJournalItem
                Case 5 : item = New RDONoteItem
                Case Else : item = New RDOMail
            End Select
            item.Kind = kind
            item.FolderLocation = mLocation
            Return item
        End Function
    End Class

    ''' <summary>
    ''' An item: a mail, and the base of the other kinds. A value left Nothing was never set and is
    ''' not saved; dates and numbers are typed, so that strings set through late binding convert.
    ''' </summary>
    Public Class RDOMail
        Friend Kind As Integer
        Friend FolderLocation As String
        Private mNumber As Integer

        Public Property Sent As Boolean?
        Public Property UnRead As Boolean?
        Public Property Subject As String
        Public Property ConversationTopic As String
        Public Property SenderName As String
        Public Property SenderEmailAddress As String
        Public Property CC As String
        Public Property BCC As String
        Public Property Body As String
        Public Property HTMLBody As String
        Public Property RTFBody As String
        Public Property SentOn As Date?
        Public Property ReceivedTime As Date?
        Public ReadOnly Property Recipients As New RDORecipients
        Public ReadOnly Property Attachments As New RDOAttachments

        ''' <summary>Fills the item from the RFC 822 message at messagePath.</summary>
        Public Sub Import(ByVal messagePath As String, ByVal type As Integer)
            Dim message As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(messagePath)
            Subject = message.Subject
            For Each sender As MimeKit.MailboxAddress In message.From.Mailboxes.Take(1)
                SenderName = sender.Name
                SenderEmailAddress = sender.Address
            Next
            For Each recipient As MimeKit.MailboxAddress In message.To.Mailboxes
                Recipients.Add(recipient.Address)
            Next
            Body = message.TextBody
            HTMLBody = message.HtmlBody
            For Each part As MimeKit.MimePart In message.Attachments.OfType(Of MimeKit.MimePart)()
                Using content As New MemoryStream
                    part.Content.DecodeTo(content)
                    Attachments.Files.Add(New KeyValuePair(Of String, Byte())(part.FileName, content.ToArray()))
                End Using
            Next
        End Sub

        ''' <summary>Writes the item into its folder, as a new file the first time.</summary>
        Public Sub Save()
            If mNumber = 0 Then
                mNumber = 1
                While File.Exists(Path.Combine(FolderLocation, mNumber & ".item"))
                    mNumber += 1
                End While
            End If
            Dim lines As New List(Of String) From {"Kind: " & Kind}
            For Each member As Reflection.PropertyInfo In Me.GetType().GetProperties()
                Dim value As Object = member.GetValue(Me)
                If TypeOf value Is Date Then value = CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
                If member.CanWrite AndAlso value IsNot Nothing Then lines.Add(member.Name & ": " & Escape(value))
            Next
            For Each recipient As String In Recipients.Names
                lines.Add("To: " & Escape(recipient))
            Next
            For Each attachment As KeyValuePair(Of String, Byte()) In Attachments.Files
                Dim fileName As String = mNumber & "-" & attachment.Key
                File.WriteAllBytes(Path.Combine(FolderLocation, fileName), attachment.Value)
                lines.Add("Attachment: " & Escape(fileName))
            Next
            File.WriteAllLines(Path.Combine(FolderLocation, mNumber & ".item"), lines)
        End Sub

        Private Shared Function Escape(ByVal value As Object) As String
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture).Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n")
        End Function
    End Class

    Public Class RDORecipients
        Friend ReadOnly Names As New List(Of String)

        Public Sub Add(ByVal name As String)
            Names.Add(name)
        End Sub
    End Class

    Public Class RDOAttachments
        Friend ReadOnly Files As New List(Of KeyValuePair(Of String, Byte()))

        ''' <summary>Takes the file at filePath; fails for a file that does not exist.</summary>
        Public Sub Add(ByVal filePath As String)
            Files.Add(New KeyValuePair(Of String, Byte())(Path.GetFileName(filePath), File.ReadAllBytes(filePath)))
        End Sub
    End Class

    Public Class RDOAppointmentItem
        Inherits RDOMail
        Public Property Location As String
        Public Property Start As Date?
        Public Property [End] As Date?
        Public Property Duration As Integer?
        Public Property BusyStatus As Integer?
    End Class

    Public Class RDOContactItem
        Inherits RDOMail
        Public Property FullName As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property CompanyName As String
        Public Property FileAs As String
        Public Property Email1Address As String
        Public Property Email1DisplayName As String
        Public Property Email2Address As String
        Public Property Email2DisplayName As String
        Public Property Email3Address As String
        Public Property Email3DisplayName As String
        Public Property JobTitle As String
        Public Property HomeTelephoneNumber As String
        Public Property Home2TelephoneNumber As String
        Public Property BusinessTelephoneNumber As String
        Public Property Business2TelephoneNumber As String
        Public Property MobileTelephoneNumber As String
        Public Property OtherTelephoneNumber As String
        Public Property OtherFaxNumber As String
        Public Property BusinessHomePage As String
        Public Property BusinessAddress As String
        Public Property BusinessAddressStreet As String
        Public Property BusinessAddressCity As String
        Public Property BusinessAddressState As String
        Public Property BusinessAddressCountry As String
        Public Property BusinessAddressPostalCode As String
        Public Property BusinessFaxNumber As String
        Public Property PersonalHomePage As String
        Public Property WebPage As String
        Public Property OtherAddressStreet As String
        Public Property OtherAddressState As String
        Public Property OtherAddressCity As String
        Public Property OtherAddressCountry As String
        Public Property Initials As String
        Public Property HomeAddress As String
        Public Property HomeAddressStreet As String
        Public Property HomeAddressState As String
        Public Property HomeAddressCity As String
        Public Property HomeAddressCountry As String
        Public Property HomeAddressPostalCode As String
        Public Property Categories As String
        Public Property Title As String
        Public Property NickName As String
        Public Property OfficeLocation As String
        Public Property Department As String
        Public Property Birthday As Date?
        Public Property Suffix As String
        Public Property Profession As String
    End Class

    Public Class RDOTaskItem
        Inherits RDOMail
        Public Property StartDate As Date?
        Public Property DueDate As Date?
        Public Property ReminderOverrideDefault As Boolean?
        Public Property Owner As String
        Public Property Status As Integer?
    End Class

    Public Class RDOJournalItem
        Inherits RDOMail
    End Class

    Public Class RDONoteItem
        Inherits RDOMail
    End Class

End Namespace
