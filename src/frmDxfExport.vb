Option Strict Off
Option Explicit On

Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDxfExport
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Builds every control through InitializeComponent right after the base form is constructed,
    ''' so all WithEvents fields are set before any handler can fire.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Managed components, including the tooltip held in the components container, are released
        ' only on an explicit dispose, not during finalization.
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents cbHaltungspfeil As System.Windows.Forms.CheckBox
    Friend WithEvents cbFliessPfeil As System.Windows.Forms.CheckBox
    Friend WithEvents cmdGetDXFDatei As System.Windows.Forms.Button
    Friend WithEvents txtDatei As System.Windows.Forms.TextBox
    Friend WithEvents cmdExportDxf As System.Windows.Forms.Button
    Friend WithEvents lstLE As System.Windows.Forms.ListBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbViewer As System.Windows.Forms.CheckBox
    Friend WithEvents txtViewer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' The dialog is set not to require an existing file or path, so a DXF file that does not exist
    ''' yet can be named as the target.
    ''' </summary>
    Friend WithEvents DlgDXF As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Set up with one decimal place, so the Decimal literals in InitializeComponent mean a step of
    ''' 0.1 and a start value of 0.8, their scale byte being 1.
    ''' </summary>
    Friend WithEvents udTextversatz As System.Windows.Forms.NumericUpDown
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Command1 = New System.Windows.Forms.Button
        Me.cbHaltungspfeil = New System.Windows.Forms.CheckBox
        Me.cbFliessPfeil = New System.Windows.Forms.CheckBox
        Me.cmdGetDXFDatei = New System.Windows.Forms.Button
        Me.txtDatei = New System.Windows.Forms.TextBox
        Me.cmdExportDxf = New System.Windows.Forms.Button
        Me.lstLE = New System.Windows.Forms.ListBox
        Me.cbViewer = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtViewer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.DlgDXF = New System.Windows.Forms.OpenFileDialog
        Me.Label2 = New System.Windows.Forms.Label
        Me.udTextversatz = New System.Windows.Forms.NumericUpDown
        CType(Me.udTextversatz, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Command1
        '
        Me.Command1.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.Command1.Location = New System.Drawing.Point(38, 277)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(410, 33)
        Me.Command1.TabIndex = 0
        Me.Command1.Text = "Ende"
        Me.Command1.UseVisualStyleBackColor = True
        '
        'cbHaltungspfeil
        '
        Me.cbHaltungspfeil.AutoSize = True
        Me.cbHaltungspfeil.Location = New System.Drawing.Point(54, 155)
        Me.cbHaltungspfeil.Name = "cbHaltungspfeil"
        Me.cbHaltungspfeil.Size = New System.Drawing.Size(94, 18)
        Me.cbHaltungspfeil.TabIndex = 1
        Me.cbHaltungspfeil.Text = "Nur Haltungen"
        Me.ToolTip1.SetToolTip(Me.cbHaltungspfeil, "Nur bei der Klasse Haltung Pfeile erstellen")
        Me.cbHaltungspfeil.UseVisualStyleBackColor = True
        '
        'cbFliessPfeil
        '
        Me.cbFliessPfeil.AutoSize = True
        Me.cbFliessPfeil.Location = New System.Drawing.Point(38, 131)
        Me.cbFliessPfeil.Name = "cbFliessPfeil"
        Me.cbFliessPfeil.Size = New System.Drawing.Size(141, 18)
        Me.cbFliessPfeil.TabIndex = 2
        Me.cbFliessPfeil.Text = "Linien mit Richtungspfeil"
        Me.ToolTip1.SetToolTip(Me.cbFliessPfeil, "zur Darstellung der Digitalisierungsrichtung")
        Me.cbFliessPfeil.UseVisualStyleBackColor = True
        '
        'cmdGetDXFDatei
        '
        Me.cmdGetDXFDatei.Location = New System.Drawing.Point(373, 64)
        Me.cmdGetDXFDatei.Name = "cmdGetDXFDatei"
        Me.cmdGetDXFDatei.Size = New System.Drawing.Size(75, 23)
        Me.cmdGetDXFDatei.TabIndex = 3
        Me.cmdGetDXFDatei.Text = "Datei"
        Me.cmdGetDXFDatei.UseVisualStyleBackColor = True
        '
        'txtDatei
        '
        Me.txtDatei.Location = New System.Drawing.Point(38, 64)
        Me.txtDatei.Name = "txtDatei"
        Me.txtDatei.Size = New System.Drawing.Size(329, 20)
        Me.txtDatei.TabIndex = 4
        Me.txtDatei.Text = "c:\dxf.dxf"
        '
        'cmdExportDxf
        '
        Me.cmdExportDxf.Location = New System.Drawing.Point(38, 102)
        Me.cmdExportDxf.Name = "cmdExportDxf"
        Me.cmdExportDxf.Size = New System.Drawing.Size(410, 23)
        Me.cmdExportDxf.TabIndex = 5
        Me.cmdExportDxf.Text = "DXF jetzt erstellen"
        Me.cmdExportDxf.UseVisualStyleBackColor = True
        '
        'lstLE
        '
        Me.lstLE.FormattingEnabled = True
        Me.lstLE.ItemHeight = 14
        Me.lstLE.Location = New System.Drawing.Point(454, 12)
        Me.lstLE.Name = "lstLE"
        Me.lstLE.Size = New System.Drawing.Size(437, 298)
        Me.lstLE.TabIndex = 6
        '
        'cbViewer
        '
        Me.cbViewer.AutoSize = True
        Me.cbViewer.Location = New System.Drawing.Point(38, 212)
        Me.cbViewer.Name = "cbViewer"
        Me.cbViewer.Size = New System.Drawing.Size(188, 18)
        Me.cbViewer.TabIndex = 7
        Me.cbViewer.Text = "anschließend in Viewer anzeigen"
        Me.ToolTip1.SetToolTip(Me.cbViewer, "Nach Erstellung direkt anzeigen mit:")
        Me.cbViewer.UseVisualStyleBackColor = True
        '
        'txtViewer
        '
        Me.txtViewer.Location = New System.Drawing.Point(54, 236)
        Me.txtViewer.Name = "txtViewer"
        Me.txtViewer.Size = New System.Drawing.Size(284, 20)
        Me.txtViewer.TabIndex = 8
        Me.txtViewer.Text = "D:\Programme\Volo View Express\voloview.exe"
        Me.ToolTip1.SetToolTip(Me.txtViewer, "zu startender Viewer")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(38, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 14)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "DXF-Export Version 6.02"
        '
        'DlgDXF
        '
        Me.DlgDXF.CheckFileExists = False
        Me.DlgDXF.CheckPathExists = False
        Me.DlgDXF.DefaultExt = "dxf"
        Me.DlgDXF.FileName = "c:\dxf.dxf"
        Me.DlgDXF.Title = "Wählen Sie den Speicherort für die zu erstellende DXF Datei"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(243, 135)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 14)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Textversatz"
        '
        'udTextversatz
        '
        Me.udTextversatz.DecimalPlaces = 1
        Me.udTextversatz.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udTextversatz.Location = New System.Drawing.Point(313, 133)
        Me.udTextversatz.Name = "udTextversatz"
        Me.udTextversatz.Size = New System.Drawing.Size(76, 20)
        Me.udTextversatz.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.udTextversatz, "Mehrzeiligen Text um diese Höhe versetzen")
        Me.udTextversatz.Value = New Decimal(New Integer() {8, 0, 0, 65536})
        '
        'frmDxfExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(914, 332)
        Me.Controls.Add(Me.udTextversatz)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtViewer)
        Me.Controls.Add(Me.cbViewer)
        Me.Controls.Add(Me.lstLE)
        Me.Controls.Add(Me.cmdExportDxf)
        Me.Controls.Add(Me.txtDatei)
        Me.Controls.Add(Me.cmdGetDXFDatei)
        Me.Controls.Add(Me.cbFliessPfeil)
        Me.Controls.Add(Me.cbHaltungspfeil)
        Me.Controls.Add(Me.Command1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Location = New System.Drawing.Point(158, 422)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDxfExport"
        Me.Text = "DxfExport von Brinefen-Concept, exportiert alle markierten Objekte"
        CType(Me.udTextversatz, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    Dim fs
    ''' <summary>
    ''' DXF colour numbers, kept as strings so they can be written straight out as group values.
    ''' </summary>
    Private Const clRot = "1"
    Private Const clGelb = "2"
    Private Const clHellGruen = "3"
    Private Const clHellBlau = "4"
    Private Const clDunkelblau = "5"
    Private Const clMagenta = "6"
    Private Const clSchwarz = "7"
    Private Const clGrau = "8"
    Private Const clWeiss = "9"

    ''' <summary>
    ''' Line-end characters kept as constants; the writers below end each group line with WriteLine
    ''' rather than with these.
    ''' </summary>
    Private Const Cr As Char = vbCr
    Private Const Lf As Char = vbLf
    Private Const CrLf As String = vbCrLf
    Private Const Exchg As Char = Chr(3)

    ''' <summary>
    ''' Nothing happens on load; defaults such as the output path and the viewer path come from
    ''' InitializeComponent.
    ''' </summary>
    Private Sub frmDxfExport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click

        ' Hiding keeps the form and its entered settings for the next time it is shown.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Must run before any entity is written and be paired with WrtDXFEnd, otherwise the entities
    ''' would stand outside any section.
    ''' </summary>
    Private Function WrtDXFHeader() As Boolean

        ' DXF is written as pairs of lines, a group code then its value; code 0 starts the section
        ' and code 2 names it. f must already be open for writing.
        f.WriteLine("0")
        f.WriteLine("SECTION")
        f.WriteLine("2")
        f.WriteLine("ENTITIES")

    End Function

    Private Function GetTablename(ByVal cTablename As String) As String

        Dim n As Long
        GetTablename = cTablename
        ' InStr counts from 1 and gives 0 when there is no dot; for "x.y" n is 2 and Mid("x.y", 3,
        ' 3) yields "y", since Mid stops at the string's end when the length runs past it.
        n = InStr(1, cTablename, ".")
        If n > 0 Then
            ' Keeps everything after the first dot only, so "a.b.c" becomes "b.c"; a name without
            ' a dot is returned unchanged.
            GetTablename = Mid(cTablename, n + 1, Len(cTablename))
        End If

    End Function

    Private Function WrtDXFEnd() As Boolean

        ' Closes the ENTITIES section opened by WrtDXFHeader, so it must come after the last
        ' entity; EOF ends the file.
        f.WriteLine("0")
        f.WriteLine("ENDSEC")
        f.WriteLine("0")
        f.WriteLine("EOF")

    End Function

End Class
