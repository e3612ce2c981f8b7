' Defines the main window: a Windows Form holding its controls, three public registration events,
' and fields for an SMO server connection, selected tree nodes, an XML document and helper forms.
' The constructor builds the controls through InitializeComponent, and Dispose releases the
' component container before the base form cleans up.
Imports System.ComponentModel

Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Resources
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose call, not during finalization, and
        ' only if it was ever created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs on every path, so the form's own resources are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuDisconnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsStatusConnection As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlProperty As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblNodeText As System.Windows.Forms.Label
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents tlFullPath As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblObjectCount As System.Windows.Forms.Label
    Friend WithEvents lblObjectsFullPath As System.Windows.Forms.Label
    Friend WithEvents pgObjectProperties As System.Windows.Forms.PropertyGrid
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox

#Region "Custom Events and Delegates"
    Public Event RegisteredKey As RegisteredKeyEventHandler
    Public Event RegisteredUser As RegisteredUserEventHandler
    Public Event RegisteredVersion As RegisteredVersionEventHandler

#End Region

#Region "Constants"
    Private Const COMPONENT_NAME As String = "frmMain"
#End Region

#Region "Stub Procedures"
    ''' <summary>
    ''' This blocks the calling thread for the given milliseconds, so calling it on the UI thread
    ''' freezes the form.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
#End Region

#Region "Private Class Instances"
    Friend WithEvents oChabiWala As clsChabiWala
    Friend WithEvents m_frmConnect As frmConnect
    Private m_frmSplash As frmSplash
    Private m_frmOptions As frmOptions
    Private m_ProductCode As Integer
    Private m_RegisteredCode As String
    Private m_RegisteredUser As String
    Private m_RegisteredVersion As String
    ''' <summary>
    ''' This is created with the form, so it is never Nothing at first; its untyped items come back
    ''' as Object.
    ''' </summary>
    Private m_SelectedNodes As New ArrayList
    Private m_ServerConnection As ServerConnection
    Private m_Shown As Boolean
    Private m_xmlDocument As New System.Xml.XmlDocument
    Private m_ndxWorkingDatabase As TreeNode
#End Region

#Region "Private Variables"
    Private m_LoadingTreeview As Boolean
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any control field is used, since those fields stay
    ''' Nothing until it assigns them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
