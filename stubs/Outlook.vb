' Stand-in for Microsoft Outlook (ProgId Outlook.Application), a host program that is not rebuilt:
' only the members the program calls. The mailbox is a folder on disk: the first line of the
' [DIR_MAIL] section of STAT_WIN.INI in the current folder, or MAIL in the current folder without
' it. Each default folder is a subfolder (INBOX, DELETED, SENT), each mail a folder in it holding
' its attachment files and MAIL.TXT: "Subject: ...", "To: address; address", a blank line, the body.
<ComVisible(True), ProgId("Outlook.Application")>
Public Class OutlookApplication
    Public Function GetNamespace(ByVal Type As String) As OutlookNameSpace
        If Type.ToUpper <> "MAPI" Then Throw New ArgumentException(Type)
        Return New OutlookNameSpace
    End Function

    ''' <summary>Type 0 (olMailItem): a new mail, not yet in any folder.</summary>
    Public Function CreateItem(ByVal ItemType As Integer) As OutlookMailItem
        If ItemType <> 0 Then Throw New ArgumentException(CStr(ItemType))
        Return New OutlookMailItem(Nothing)
    End Function

    ''' <summary>The mailbox folder: [DIR_MAIL] of STAT_WIN.INI, else .\MAIL.</summary>
    Friend Shared Function MailDir() As String
        Dim s_Dir As String = "MAIL"
        If File.Exists("STAT_WIN.INI") Then
            Dim a() As String = File.ReadAllLines("STAT_WIN.INI", System.Text.Encoding.Default)
            For i As Integer = 0 To a.Length - 2
                If a(i).Trim.ToUpper = "[DIR_MAIL]" AndAlso a(i + 1).Trim.Length > 0 Then s_Dir = a(i + 1).Trim
            Next
        End If
        Return Path.GetFullPath(s_Dir.Replace("\", Path.DirectorySeparatorChar))
    End Function
End Class

Public Class OutlookNameSpace
    ''' <summary>6 (olFolderInbox) INBOX, 3 (olFolderDeletedItems) DELETED, 5 (olFolderSentMail) SENT.</summary>
    Public Function GetDefaultFolder(ByVal FolderType As Integer) As OutlookFolder
        Dim s_Name As String
        Select Case FolderType
            Case 6 : s_Name = "INBOX"
            Case 3 : s_Name = "DELETED"
            Case 5 : s_Name = "SENT"
            Case Else : Throw New ArgumentException(CStr(FolderType))
        End Select
        Return New OutlookFolder(Path.Combine(OutlookApplication.MailDir(), s_Name))
    End Function
End Class

Public Class OutlookFolder
    Friend ReadOnly Dir As String

    Friend Sub New(ByVal s_Dir As String)
        Dir = s_Dir
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>The mails now in the folder, by folder name.</summary>
    Public ReadOnly Property Items As OutlookItems
        Get
            Dim a() As String = Directory.GetDirectories(Dir)
            Array.Sort(a, StringComparer.Ordinal)
            Return New OutlookItems(a.Select(Function(d) New OutlookMailItem(d)).ToList())
        End Get
    End Property
End Class

Public Class OutlookItems
    Private ReadOnly Mails As List(Of OutlookMailItem)

    Friend Sub New(ByVal a_Mails As List(Of OutlookMailItem))
        Mails = a_Mails
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Mails.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As OutlookMailItem
        Get
            Return Mails(Index - 1)
        End Get
    End Property
End Class

''' <summary>A mail: read from its folder, or new (Dir Nothing) until Send writes it into SENT.</summary>
Public Class OutlookMailItem
    Private Dir As String
    Public Property Subject As String = ""
    Public Property [To] As String = ""
    Public Property HTMLBody As String = ""
    Public ReadOnly Property Attachments As OutlookAttachments

    Friend Sub New(ByVal s_Dir As String)
        Dir = s_Dir
        Attachments = New OutlookAttachments
        If Dir Is Nothing Then Return
        Dim s_Info As String = Path.Combine(Dir, "MAIL.TXT")
        If File.Exists(s_Info) Then
            Dim a() As String = File.ReadAllLines(s_Info, System.Text.Encoding.Default)
            Dim i As Integer = 0
            Do While i < a.Length AndAlso a(i).Length > 0
                Dim k As Integer = a(i).IndexOf(":")
                If k > 0 Then
                    Select Case a(i).Substring(0, k).Trim.ToUpper
                        Case "SUBJECT" : Subject = a(i).Substring(k + 1).Trim
                        Case "TO" : [To] = a(i).Substring(k + 1).Trim
                    End Select
                End If
                i += 1
            Loop
            If i < a.Length Then HTMLBody = String.Join(vbCrLf, a.Skip(i + 1))
        End If
        Dim a_Files() As String = Directory.GetFiles(Dir)
        Array.Sort(a_Files, StringComparer.Ordinal)
        For Each f In a_Files
            If Path.GetFileName(f) <> "MAIL.TXT" Then Attachments.Add(f)
        Next
    End Sub

    ''' <summary>The addresses of the To line, split at ";".</summary>
    Public ReadOnly Property Recipients As OutlookRecipients
        Get
            Return New OutlookRecipients([To].Split(";"c).Select(Function(s) s.Trim).Where(Function(s) s.Length > 0).ToList())
        End Get
    End Property

    ''' <summary>Moves the mail's folder into the given folder.</summary>
    Public Function Move(ByVal DestFldr As OutlookFolder) As OutlookMailItem
        Dim s_New As String = Path.Combine(DestFldr.Dir, Path.GetFileName(Dir))
        Directory.Move(Dir, s_New)
        Dir = s_New
        Return Me
    End Function

    ''' <summary>Writes the mail (MAIL.TXT with subject, addresses and body, and the attached
    ''' files) as a new folder in SENT.</summary>
    Public Sub Send()
        If Recipients.Count = 0 Then Throw New InvalidOperationException("Нет адресата")
        Dim s_Sent As String = New OutlookNameSpace().GetDefaultFolder(5).Dir
        Dim s_Name As String = Now.ToString("yyyyMMdd_HHmmss")
        Dim n As Integer = 1
        Do While Directory.Exists(Path.Combine(s_Sent, s_Name & "_" & n))
            n += 1
        Loop
        Dir = Path.Combine(s_Sent, s_Name & "_" & n)
        Directory.CreateDirectory(Dir)
        File.WriteAllText(Path.Combine(Dir, "MAIL.TXT"), "Subject: " & Subject & vbCrLf & "To: " & [To] & vbCrLf & vbCrLf & HTMLBody, System.Text.Encoding.Default)
        For i As Integer = 1 To Attachments.Count
            Attachments(i).SaveAsFile(Path.Combine(Dir, Attachments(i).FileName))
        Next
    End Sub
End Class

Public Class OutlookRecipients
    Private ReadOnly Addresses As List(Of String)

    Friend Sub New(ByVal a As List(Of String))
        Addresses = a
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Addresses.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As OutlookRecipient
        Get
            Return New OutlookRecipient With {.Address = Addresses(Index - 1)}
        End Get
    End Property
End Class

Public Class OutlookRecipient
    Public Property Address As String
End Class

Public Class OutlookAttachments
    Private ReadOnly Files As New List(Of OutlookAttachment)

    Public ReadOnly Property Count As Integer
        Get
            Return Files.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As OutlookAttachment
        Get
            Return Files(Index - 1)
        End Get
    End Property

    ''' <summary>Attaches a file by value (its path is kept until the mail is sent).</summary>
    Public Function Add(ByVal Source As Object) As OutlookAttachment
        Dim o As New OutlookAttachment(CStr(Source))
        Files.Add(o)
        Return o
    End Function
End Class

Public Class OutlookAttachment
    Private ReadOnly Source As String

    Friend Sub New(ByVal s_Source As String)
        Source = s_Source
    End Sub

    Public ReadOnly Property FileName As String
        Get
            Return Path.GetFileName(Source.Replace("\", Path.DirectorySeparatorChar))
        End Get
    End Property

    ''' <summary>1 (olByValue): a copy of a file.</summary>
    Public ReadOnly Property Type As Integer
        Get
            Return 1
        End Get
    End Property

    Public Sub SaveAsFile(ByVal Path As String)
        File.Copy(Source.Replace("\", IO.Path.DirectorySeparatorChar), Path.Replace("\", IO.Path.DirectorySeparatorChar), True)
    End Sub
End Class
