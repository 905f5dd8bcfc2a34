' Stand-in for System.Windows.Forms.WebBrowser, whose Document is Nothing under Mono (Mono has no
' HTML engine). Compiled into HL7Reader's root namespace, where it wins over the imported name.
Imports System.Drawing.Printing

''' <summary>
''' A read-only rich text box: Navigate("") starts an empty HtmlDocument, which shows the HTML
''' written to it as formatted text; Print prints that text on the default printer.
''' </summary>
Public Class WebBrowser
    Inherits RichTextBoxEx

    Private m_document As HtmlDocument
    Private m_nFirstCharOnPage As Integer

    Public Sub New()
        Me.ReadOnly = True
        Me.BackColor = Color.White
    End Sub

    ''' <summary>Any address gives a blank page, as "" (about:blank) does.</summary>
    Public Sub Navigate(ByVal url As String)
        ' Mono's RichTextBox drops the bold of inserted RTF while it has no window.
        If Not IsHandleCreated Then CreateHandle()
        Me.Clear()
        Me.BackColor = Color.White
        m_document = New HtmlDocument(Me)
    End Sub

    Public ReadOnly Property Document As HtmlDocument
        Get
            Return m_document
        End Get
    End Property

    ''' <summary>
    ''' Prints the page without a dialog, as WebBrowser.Print does, page by page through FormatRange.
    ''' With no printer installed it prints nothing, and the program goes on.
    ''' </summary>
    Public Sub Print()
        Dim printDoc As New PrintDocument
        AddHandler printDoc.BeginPrint, Sub(sender, e) m_nFirstCharOnPage = 0
        AddHandler printDoc.PrintPage,
            Sub(sender, e)
                m_nFirstCharOnPage = FormatRange(False, e, m_nFirstCharOnPage, TextLength)
                e.HasMorePages = m_nFirstCharOnPage < TextLength
            End Sub
        AddHandler printDoc.EndPrint, Sub(sender, e) FormatRangeDone()
        Try
            printDoc.Print()
        Catch ex As InvalidPrinterException
        End Try
    End Sub
End Class
