' Holds the Workbench form's shared state (import and report identifiers, a message table with its
' view, previous-selection tracking and a background worker), builds its controls on construction
' and releases its component container on disposal.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports OleDb
Imports Entities
Imports HL7Reader.ViewNavigator
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public importid As Long
    Public reporttype As Integer
    ''' <summary>
    ''' Field initializers run before the constructor body, so this box already exists when
    ''' InitializeComponent runs.
    ''' </summary>
    Private myRichTextBoxEx As New RichTextBoxEx()
    Dim lnkHandler As EventHandler
    Public previndex As Integer
    Private prevmsgid As Integer
    Public currControl As Control
    Public dtMessages As DataTable
    Public dvMessages As DataView
    Public Source As String
    Public StartMsgID As Integer
    Dim splitterpos As Integer
    Dim currPath As Integer
    ''' <summary>
    ''' WithEvents lets handler methods bind to this worker's events through Handles clauses.
    ''' </summary>
    Private WithEvents bw As New System.ComponentModel.BackgroundWorker
    Private m_nFirstCharOnPage As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A false disposing means finalizer cleanup, so managed components are left alone;
        ' components stays Nothing until assigned.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
