' Sends one email over SMTP using values set through string properties. Callers fill Server,
' Sender, Receipents, Subject, Body and optionally CC, then call Send. Send checks each required
' value, builds a MailMessage and hands it to an SmtpClient. Problems are shown to the user in a
' message box instead of being thrown, and Send returns False whenever it does not send.
Imports System.Net.Mail

Public Class RPMail
    Private m_server As String
    Private m_sender As String
    Private m_receivers As String
    Private m_body As String
    Private m_subject As String
    Private m_cc As String

    Public Property Server() As String
        Get
            Server = m_server
        End Get
        Set(ByVal Value As String)
            m_server = Value
        End Set
    End Property

    Public Property Sender() As String
        Get
            Sender = m_sender
        End Get
        Set(ByVal Value As String)
            m_sender = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Subject = m_subject
        End Get
        Set(ByVal Value As String)
            m_subject = Value
        End Set
    End Property

    Public Property Receipents() As String
        Get
            Receipents = m_receivers
        End Get
        Set(ByVal Value As String)
            m_receivers = Value
        End Set
    End Property

    Public Property Body() As String
        Get
            Body = m_body
        End Get
        Set(ByVal Value As String)
            m_body = Value
        End Set
    End Property

    Public Property CC() As String
        Get
            CC = m_cc
        End Get
        Set(ByVal Value As String)
            m_cc = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only after the SMTP send completes. Each validation exit leaves the function
    ''' with its default value, False. Because the later checks sit inside the Using block, the
    ''' client and the message are disposed on those exits too.
    ''' </summary>
    Public Function Send() As Boolean
        ' An unset field is Nothing, and VB's = comparison treats Nothing as equal to an empty
        ' string, so both cases stop here.
        If m_server = "" Then
            MsgBox("No SMTP Server specified.")
            Exit Function
        End If
        Try
            Using smtpClient As New SmtpClient(m_server), msgMail As New MailMessage
            If m_receivers = "" Then
                MsgBox("No receivers found in the mail.")
                Exit Function
            End If
            ' Receivers are separated by semicolons and each entry is trimmed, and blank entries
            ' are skipped. For example, "a@x;b@x; ;" splits into four parts but adds only two
            ' addresses.
            Dim addresses = m_receivers.Split(";"c)
            ' for each receiver add it to the message.
            For Each address As String In addresses
                If address.Trim() <> "" Then
                    msgMail.To.Add(address.Trim())
                End If
            Next
            If m_sender = "" Then
                MsgBox("No sender found in the mail.")
                Exit Function
            End If
            ' MailAddress parses the sender here, so a malformed address throws and is reported by
            ' the Catch below, which returns False.
            msgMail.From = New MailAddress(m_sender)

            If m_subject = "" Then
                MsgBox("No subject found for the mail.")
                Exit Function
            End If
            msgMail.Subject = m_subject
            ' Unlike the receivers, CC is passed to the collection as a single string and is not
            ' split on semicolons.
            If m_cc <> "" Then
                msgMail.CC.Add(m_cc)
            End If
            If m_body = "" Then
                MsgBox("No body found for the mail.")
                Exit Function
            End If
            msgMail.Body = m_body
            smtpClient.Send(msgMail)
            End Using
        Catch ex As Exception
            ' Any exception from parsing an address or from the SMTP send is shown to the user and
            ' turned into a False result.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function
End Class
