' Button2 logs on to Outlook through a Redemption RDOSession, opens an Inbox by path, stores a
' message there marked sent and unread with fixed fields, then logs off; Button1 just calls
' create.
Imports Redemption

Public Class Form1

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim objnewMessage As Object
        Dim objsession As New RDOSession
        objsession.Logon()
        If objsession.LoggedOn Then
            Dim recfolder As Object = objsession.GetFolderFromPath("\\Mailbox - Alex Sample\Inbox")
            ' Nothing is added when AddressBookName is empty, though the session still logs off.
            If Not recfolder.AddressBookName = "" Then
                objnewMessage = recfolder.Items.Add(0)
                ' Sent is set before the first Save so the item is stored as delivered, not as a
                ' draft.
                objnewMessage.Sent = True
                objnewMessage.UnRead = True
                objnewMessage.Subject = "test"
                objnewMessage.Recipients.Add("recipient@mail.example")
                objnewMessage.Body = "test mail body"
                objnewMessage.SentOn = "20 jun 2004"
                objnewMessage.ReceivedTime = "20 jun 2004"
                objnewMessage.SenderName = "jhjhjhjhj"
                objnewMessage.SenderEmailAddress = "sender@mail.example"
                ' Nothing reaches the folder until Save runs.
                objnewMessage.Save()
            End If
            objsession.Logoff()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call create()
    End Sub
End Class
