' Declares the main window of a controller for a print service: the tray icon, menus, the printer
' list with its columns, the service buttons and three timers, plus the form's private state. That
' state includes two loopback UDP endpoints on consecutive ports, a queue of strings and the print
' settings. The constructor builds the controls and then adds the tray icon and the three context
' menus to the component container. Dispose then releases that container before the base form
' cleans up. This option makes string comparisons in this file such as =, <, Like and InStr
' case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports CloudPrintController.JSONTools
Imports CloudPrintController.PrinterTools
Imports CloudPrintController.Main
Imports System.Xml.XPath
Imports System.xml
Imports System.Web.HttpUtility
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports System.Printing
Imports System.Printing.PrintQueue
Imports HtmlAgilityPack
Imports MapiMail

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to this icon's events with Handles clauses. The icon
    ''' is created in the constructor path and released through the container.
    ''' </summary>
    Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' Handle on the Windows service whose state the start, stop, pause and restart controls act
    ''' on.
    ''' </summary>
    Friend WithEvents ServiceController As System.ServiceProcess.ServiceController
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so their handlers can touch controls
    ''' without marshalling.
    ''' </summary>
    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents TrayContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LoginBox As System.Windows.Forms.TextBox
    Friend WithEvents LoginLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PollingIntervalBox As System.Windows.Forms.TextBox
    Friend WithEvents PollingLabel As System.Windows.Forms.Label
    Friend WithEvents NetworkTimeoutBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents PrinterList As System.Windows.Forms.ListView
    Friend WithEvents PrinterName As System.Windows.Forms.ColumnHeader
    Friend WithEvents AcceptConfigButton As System.Windows.Forms.Button
    Friend WithEvents HideButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents Jobs As System.Windows.Forms.ColumnHeader
    Friend WithEvents Pages As System.Windows.Forms.ColumnHeader
    Friend WithEvents Errors As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStatusBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuPause As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RestartButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents StatusPicture As System.Windows.Forms.PictureBox
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents PauseButton As System.Windows.Forms.Button
    Friend WithEvents ServiceStatusLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Second UI-thread timer, declared separately from UpdateTimer so the two can run at different
    ''' intervals.
    ''' </summary>
    Friend WithEvents FastTimer As System.Windows.Forms.Timer
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuShutdown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuPurchase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewVersionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewVersionMenuDownload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PrinterContextMenuSuspend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuResume As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuCancelJob As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents FileMenuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrinterContextMenuJobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuSubmitFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PollNowButton As System.Windows.Forms.Button
    Friend WithEvents FileMenuTrace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuMinimize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuRawPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisplayName As System.Windows.Forms.ColumnHeader
    Friend WithEvents DisplayNameInputBox As System.Windows.Forms.TextBox
    Friend WithEvents HelpMenuEmailTrace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenuProxy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuSharing As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AuthenticateButton As System.Windows.Forms.Button
    Friend WithEvents AuthenticationLabel As System.Windows.Forms.Label
    Friend WithEvents FileMenuOAuth2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuAdminEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Third UI-thread timer, kept apart from the update and fast timers.
    ''' </summary>
    Friend WithEvents AuthFormTimer As System.Windows.Forms.Timer
    Friend WithEvents FileMenuAutoStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuHold As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuHeldJobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuArchivedJobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreatePrinterButton As System.Windows.Forms.Button
    Friend WithEvents CreatePrinterContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CreatePrinterContextMenuEmailPrinter As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Bracketed because Type is a reserved word in Visual Basic; the field is still a plain column
    ''' header.
    ''' </summary>
    Friend WithEvents [Type] As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrinterContextMenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreatePrinterContextMenuDiskPrinter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuSavedJobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuCancelAlarm As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Column header in the printer list, beside Jobs, Pages, Errors, Status and DisplayName.
    ''' </summary>
    Friend WithEvents GoogleId As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileMenuTestPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuTransferLicense As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Starts False, as Boolean fields do by default, until something sets it.
    ''' </summary>
    Private ShuttingDown As Boolean
    Private ServiceIsBusy As Boolean
    Private BusyIcon As Boolean
    ''' <summary>
    ''' Both endpoints use the loopback address, so their traffic never leaves this machine.
    ''' </summary>
    Private IPEndPoint As New IPEndPoint(IPAddress.Loopback, StatusPort)
    ''' <summary>
    ''' One port above the first endpoint, so the pair never collides; for example, StatusPort 9000
    ''' gives 9000 here and 9001 for this endpoint.
    ''' </summary>
    Private IPSendPoint As New IPEndPoint(IPAddress.Loopback, StatusPort + 1)
    ''' <summary>
    ''' Declared without New, so it stays Nothing until a UdpClient is assigned; code using it must
    ''' check that first.
    ''' </summary>
    Private UDPListener As UdpClient
    ''' <summary>
    ''' Created with the form as an unbound client, so it can send without being tied to a local
    ''' port.
    ''' </summary>
    Private UDPSender As New UdpClient
    Private LastServiceCPU As Long
    ''' <summary>
    ''' Declared as Object but initialised to True, so it holds a boxed Boolean when the form is
    ''' constructed.
    ''' </summary>
    Private FormLoad As Object = True
    Private SubmitForm As SubmitForm
    Public JobListForm As JobListForm
    Public SpecialPrinterPropertiesForm As SpecialPrinterPropertiesForm
    Private SharingForm As SharingForm
    ''' <summary>
    ''' Item and subitem references stay Nothing until assigned, and must be checked before use.
    ''' </summary>
    Private DisplayNameLI As ListViewItem
    Private DisplayNameSI As ListViewItem.ListViewSubItem
    Private LIEnabled As Boolean
    Private NewDiskPrinter As Boolean
    Private NewEmailPrinter As Boolean
    Private PrinterLoadInProgress As Boolean
    ''' <summary>
    ''' Constructed with the form, so the queue exists before any code adds to it and is not Nothing
    ''' unless reassigned.
    ''' </summary>
    Private MessageQueue As New BlockingQueue(Of String)
    Private Google As Boolean
    Private Gstatic As Boolean
    Private YouTube As Boolean
    Private ESCInstalled As Boolean

    Private PrintDocument As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so String methods called on it do not throw
    ''' before a value is set.
    ''' </summary>
    Private Printer As String = ""
    Private PaperSize As System.Drawing.Printing.PaperSize
    Private Landscape As Boolean
    Private Margins As System.Drawing.Printing.Margins
    Private TempPrintSample As String
    ''' <summary>
    ''' Defaults to PrintToFile from the System.Drawing.Printing enum rather than PrintToPrinter.
    ''' </summary>
    Private PrintAction As System.Drawing.Printing.PrintAction = System.Drawing.Printing.PrintAction.PrintToFile

    ''' <summary>
    ''' InitializeComponent must run before the Add calls, because it creates the tray icon and the
    ''' context menus that are being added. Adding them here ties their lifetime to the form's
    ''' container, so Dispose releases them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Mono's NotifyIcon(IContainer) and ContextMenuStrip(IContainer) do not join the container
        ' (Windows' do), so they would outlive the form and be finalized, failing, at exit.
        components.Add(TrayIcon) : components.Add(TrayContextMenu) : components.Add(CreatePrinterContextMenu) : components.Add(PrinterContextMenu)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the container throws, so
        ' the base form is always torn down.
        Try
            ' The container is released only on an explicit Dispose (disposing True), not from a
            ' finalizer. The Nothing check covers a form whose InitializeComponent never created
            ' the container.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes the tray icon and the three context menus
                ' added in the constructor.
                components.Dispose()
            End If
        Finally
            ' Runs last, after the form's own components are released, so the base class tears
            ' down the window handle and the child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
