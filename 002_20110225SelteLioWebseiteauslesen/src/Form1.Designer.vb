<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents Chart3 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Chart4 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents ListView3 As System.Windows.Forms.ListView
    Friend WithEvents ListView4 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader30 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader31 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader32 As System.Windows.Forms.ColumnHeader

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components) With {.Interval = 600000}
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components) With {.Interval = 3000}
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components) With {.Interval = 10000}
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components) With {.Interval = 900000}
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components) With {.Name = "ContextMenuStrip1"}
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components) With {.Text = "PV Anlagenvergleich", .ContextMenuStrip = Me.ContextMenuStrip1, .Icon = System.Drawing.SystemIcons.Application}

        ' Kopfzeile
        Me.Label1 = New Label() With {.Name = "Label1", .Location = New Point(8, 12), .Size = New Size(160, 20)}
        Me.Button7 = New Button() With {.Name = "Button7", .Text = "Aktualisieren", .Location = New Point(170, 8), .Size = New Size(100, 25)}
        Me.Button1 = New Button() With {.Name = "Button1", .Text = "Startseite", .Location = New Point(275, 8), .Size = New Size(80, 25)}
        Me.Button4 = New Button() With {.Name = "Button4", .Text = "Abmelden", .Location = New Point(360, 8), .Size = New Size(80, 25)}
        Me.Button2 = New Button() With {.Name = "Button2", .Text = "Hilfe", .Location = New Point(445, 8), .Size = New Size(60, 25)}
        Me.Label2 = New Label() With {.Name = "Label2", .Text = "Monat", .Location = New Point(515, 12), .Size = New Size(45, 20)}
        Me.TextBox4 = New TextBox() With {.Name = "TextBox4", .Location = New Point(560, 9), .Size = New Size(30, 20)}
        Me.Label4 = New Label() With {.Name = "Label4", .Text = "Jahr", .Location = New Point(595, 12), .Size = New Size(35, 20)}
        Me.TextBox5 = New TextBox() With {.Name = "TextBox5", .Location = New Point(630, 9), .Size = New Size(45, 20)}
        Me.Label6 = New Label() With {.Name = "Label6", .Text = "Letzter Download:", .Location = New Point(685, 12), .Size = New Size(110, 20)}
        Me.Label11 = New Label() With {.Name = "Label11", .Location = New Point(795, 12), .Size = New Size(140, 20)}
        Me.TabControl1 = New TabControl() With {.Name = "TabControl1", .Location = New Point(0, 40), .Size = New Size(1000, 680), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.TabPage1 = New TabPage("Tagesgrafik") With {.Name = "TabPage1"}
        Me.TabPage2 = New TabPage("Tagesvergleich") With {.Name = "TabPage2"}
        Me.TabPage3 = New TabPage("Monatsgrafik") With {.Name = "TabPage3"}
        Me.TabPage4 = New TabPage("Monatsertrag") With {.Name = "TabPage4"}
        Me.TabPage5 = New TabPage("Einstellungen") With {.Name = "TabPage5"}
        Me.TabPage6 = New TabPage("Browser") With {.Name = "TabPage6"}
        Me.TabPage7 = New TabPage("Minutenwerte") With {.Name = "TabPage7"}
        Me.TabPage8 = New TabPage("Zeitraum") With {.Name = "TabPage8"}
        Me.TabControl1.TabPages.AddRange(New TabPage() {Me.TabPage1, Me.TabPage2, Me.TabPage3, Me.TabPage4, Me.TabPage5, Me.TabPage6, Me.TabPage7, Me.TabPage8})

        ' Tabellen und Diagramme der ersten vier Seiten
        Me.ListView1 = New ListView() With {.Name = "ListView1", .Location = New Point(5, 5), .Size = New Size(440, 640), .View = View.Details}
        Me.ListView2 = New ListView() With {.Name = "ListView2", .Location = New Point(5, 5), .Size = New Size(400, 640), .View = View.Details}
        Me.ListView3 = New ListView() With {.Name = "ListView3", .Location = New Point(5, 5), .Size = New Size(440, 640), .View = View.Details}
        Me.ListView4 = New ListView() With {.Name = "ListView4", .Location = New Point(5, 5), .Size = New Size(400, 640), .View = View.Details}
        Me.ListView1.Columns.AddRange(New ColumnHeader() {New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader()})
        Me.ListView2.Columns.AddRange(New ColumnHeader() {New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader()})
        Me.ListView3.Columns.AddRange(New ColumnHeader() {New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader(), New ColumnHeader()})
        Me.ColumnHeader30 = New ColumnHeader()
        Me.ColumnHeader31 = New ColumnHeader()
        Me.ColumnHeader32 = New ColumnHeader()
        Me.ColumnHeader33 = New ColumnHeader()
        Me.ColumnHeader34 = New ColumnHeader()
        Me.ColumnHeader35 = New ColumnHeader()
        Me.ColumnHeader36 = New ColumnHeader()
        Me.ColumnHeader37 = New ColumnHeader()
        Me.ColumnHeader38 = New ColumnHeader()
        Me.ListView4.Columns.AddRange(New ColumnHeader() {Me.ColumnHeader30, Me.ColumnHeader31, Me.ColumnHeader32, Me.ColumnHeader33, Me.ColumnHeader34, Me.ColumnHeader35, Me.ColumnHeader36, Me.ColumnHeader37, Me.ColumnHeader38})
        Me.Chart1 = New DataVisualization.Charting.Chart() With {.Name = "Chart1", .Location = New Point(450, 5), .Size = New Size(540, 640)}
        Me.Chart2 = New DataVisualization.Charting.Chart() With {.Name = "Chart2", .Location = New Point(410, 5), .Size = New Size(580, 640)}
        Me.Chart3 = New DataVisualization.Charting.Chart() With {.Name = "Chart3", .Location = New Point(450, 5), .Size = New Size(540, 640)}
        Me.Chart4 = New DataVisualization.Charting.Chart() With {.Name = "Chart4", .Location = New Point(410, 5), .Size = New Size(580, 640)}
        Me.Chart5 = New DataVisualization.Charting.Chart() With {.Name = "Chart5", .Location = New Point(5, 40), .Size = New Size(985, 605)}
        Me.Chart6 = New DataVisualization.Charting.Chart() With {.Name = "Chart6", .Location = New Point(5, 70), .Size = New Size(985, 575)}
        For Each c As DataVisualization.Charting.Chart In New DataVisualization.Charting.Chart() {Me.Chart1, Me.Chart2, Me.Chart3, Me.Chart4, Me.Chart5, Me.Chart6}
            c.ChartAreas.Add(New DataVisualization.Charting.ChartArea() With {.Name = "ChartArea1"})
        Next
        Me.TabPage1.Controls.AddRange(New Control() {Me.ListView1, Me.Chart1})
        Me.TabPage2.Controls.AddRange(New Control() {Me.ListView2, Me.Chart2})
        Me.TabPage3.Controls.AddRange(New Control() {Me.ListView3, Me.Chart3})
        Me.TabPage4.Controls.AddRange(New Control() {Me.ListView4, Me.Chart4})

        ' Einstellungen
        Me.Label13 = New Label() With {.Name = "Label13", .Text = "Speicherort", .Location = New Point(10, 13), .Size = New Size(90, 20)}
        Me.TextBox3 = New TextBox() With {.Name = "TextBox3", .Location = New Point(100, 10), .Size = New Size(300, 20)}
        Me.CheckBox1 = New CheckBox() With {.Name = "CheckBox1", .Text = "automatisch aktualisieren", .Location = New Point(10, 40), .Size = New Size(300, 20)}
        Me.CheckBox2 = New CheckBox() With {.Name = "CheckBox2", .Text = "Minutenwerte nur bei vollständigen Daten laden", .Location = New Point(10, 62), .Size = New Size(300, 20)}
        Me.CheckBox3 = New CheckBox() With {.Name = "CheckBox3", .Text = "Upload Home nach Sonnenertrag beim Beenden", .Location = New Point(10, 84), .Size = New Size(300, 20)}
        Me.CheckBox4 = New CheckBox() With {.Name = "CheckBox4", .Text = "Minimiert starten", .Location = New Point(10, 106), .Size = New Size(300, 20)}
        Me.GroupBox2 = New GroupBox() With {.Name = "GroupBox2", .Text = "Photon Logger", .Location = New Point(10, 135), .Size = New Size(600, 175)}
        Me.Label14 = New Label() With {.Name = "Label14", .Text = "Standort", .Location = New Point(10, 22), .Size = New Size(80, 20)}
        Me.RadioButton1 = New RadioButton() With {.Name = "RadioButton1", .Text = "Home", .Location = New Point(100, 20), .Size = New Size(80, 20)}
        Me.RadioButton2 = New RadioButton() With {.Name = "RadioButton2", .Text = "Pellarex", .Location = New Point(185, 20), .Size = New Size(80, 20)}
        Me.RadioButton3 = New RadioButton() With {.Name = "RadioButton3", .Text = "unbekannt", .Location = New Point(270, 20), .Size = New Size(90, 20)}
        Me.Label15 = New Label() With {.Name = "Label15", .Text = "Ablesedatum", .Location = New Point(100, 48), .Size = New Size(150, 20)}
        Me.Label16 = New Label() With {.Name = "Label16", .Text = "Zählerstand", .Location = New Point(260, 48), .Size = New Size(150, 20)}
        Me.Label17 = New Label() With {.Name = "Label17", .Text = "Home", .Location = New Point(10, 73), .Size = New Size(80, 20)}
        Me.Label18 = New Label() With {.Name = "Label18", .Text = "Pellarex", .Location = New Point(10, 98), .Size = New Size(80, 20)}
        Me.TextBox6 = New TextBox() With {.Name = "TextBox6", .Location = New Point(100, 70), .Size = New Size(150, 20)}
        Me.TextBox8 = New TextBox() With {.Name = "TextBox8", .Location = New Point(260, 70), .Size = New Size(100, 20)}
        Me.TextBox7 = New TextBox() With {.Name = "TextBox7", .Location = New Point(100, 95), .Size = New Size(150, 20)}
        Me.TextBox9 = New TextBox() With {.Name = "TextBox9", .Location = New Point(260, 95), .Size = New Size(100, 20)}
        Me.Button13 = New Button() With {.Name = "Button13", .Text = "Zählerstände übernehmen", .Location = New Point(370, 93), .Size = New Size(180, 25)}
        Me.Label21 = New Label() With {.Name = "Label21", .Text = "Intervall (s)", .Location = New Point(10, 128), .Size = New Size(80, 20)}
        Me.TextBox10 = New TextBox() With {.Name = "TextBox10", .Location = New Point(100, 125), .Size = New Size(50, 20)}
        Me.Button12 = New Button() With {.Name = "Button12", .Text = "Logger-Seite", .Location = New Point(370, 123), .Size = New Size(180, 25)}
        Me.GroupBox2.Controls.AddRange(New Control() {Me.Label14, Me.RadioButton1, Me.RadioButton2, Me.RadioButton3, Me.Label15, Me.Label16, Me.Label17, Me.Label18, Me.TextBox6, Me.TextBox8, Me.TextBox7, Me.TextBox9, Me.Button13, Me.Label21, Me.TextBox10, Me.Button12})
        Me.Label19 = New Label() With {.Name = "Label19", .Text = "Ertrag heute (kWh):", .Location = New Point(10, 323), .Size = New Size(150, 20)}
        Me.Label20 = New Label() With {.Name = "Label20", .Location = New Point(160, 323), .Size = New Size(600, 20)}
        Me.Label22 = New Label() With {.Name = "Label22", .Text = "Leistung (W):", .Location = New Point(10, 348), .Size = New Size(150, 20)}
        Me.Label23 = New Label() With {.Name = "Label23", .Location = New Point(160, 348), .Size = New Size(100, 20)}
        Me.Label24 = New Label() With {.Name = "Label24", .Text = "kWh/kWp heute:", .Location = New Point(10, 373), .Size = New Size(150, 20)}
        Me.Label25 = New Label() With {.Name = "Label25", .Location = New Point(160, 373), .Size = New Size(100, 20)}
        Me.Label27 = New Label() With {.Name = "Label27", .Text = "Zählerstand (kWh):", .Location = New Point(10, 398), .Size = New Size(150, 20)}
        Me.Label28 = New Label() With {.Name = "Label28", .Location = New Point(160, 398), .Size = New Size(100, 20)}
        Me.Label8 = New Label() With {.Name = "Label8", .Text = "Version 1.19", .Location = New Point(10, 430), .Size = New Size(150, 20)}
        Me.Label9 = New Label() With {.Name = "Label9", .Location = New Point(160, 430), .Size = New Size(150, 20)}
        Me.Label12 = New Label() With {.Name = "Label12", .Location = New Point(320, 430), .Size = New Size(150, 20)}
        Me.Label29 = New Label() With {.Name = "Label29", .Location = New Point(480, 430), .Size = New Size(150, 20)}
        Me.TabPage5.Controls.AddRange(New Control() {Me.Label13, Me.TextBox3, Me.CheckBox1, Me.CheckBox2, Me.CheckBox3, Me.CheckBox4, Me.GroupBox2, Me.Label19, Me.Label20, Me.Label22, Me.Label23, Me.Label24, Me.Label25, Me.Label27, Me.Label28, Me.Label8, Me.Label9, Me.Label12, Me.Label29})

        ' Browser
        Me.TextBox1 = New TextBox() With {.Name = "TextBox1", .Location = New Point(5, 5), .Size = New Size(985, 20)}
        Me.TextBox2 = New TextBox() With {.Name = "TextBox2", .Location = New Point(5, 30), .Size = New Size(985, 80), .Multiline = True, .ScrollBars = ScrollBars.Vertical}
        Me.WebBrowser1 = New WebBrowser() With {.Name = "WebBrowser1", .Location = New Point(5, 115), .Size = New Size(985, 530)}
        Me.TabPage6.Controls.AddRange(New Control() {Me.TextBox1, Me.TextBox2, Me.WebBrowser1})

        ' Minutenwerte
        Me.Button3 = New Button() With {.Name = "Button3", .Text = "Minutenwerte laden", .Location = New Point(5, 8), .Size = New Size(140, 25)}
        Me.Label26 = New Label() With {.Name = "Label26", .Text = "Tag", .Location = New Point(160, 12), .Size = New Size(30, 20)}
        Me.Button10 = New Button() With {.Name = "Button10", .Text = "<", .Location = New Point(195, 8), .Size = New Size(30, 25)}
        Me.TextBox11 = New TextBox() With {.Name = "TextBox11", .Location = New Point(230, 10), .Size = New Size(40, 20)}
        Me.Button11 = New Button() With {.Name = "Button11", .Text = ">", .Location = New Point(275, 8), .Size = New Size(30, 25)}
        Me.TabPage7.Controls.AddRange(New Control() {Me.Button3, Me.Label26, Me.Button10, Me.TextBox11, Me.Button11, Me.Chart5})

        ' Zeitraum
        Me.RadioButton4 = New RadioButton() With {.Name = "RadioButton4", .Text = "Home", .Location = New Point(5, 8), .Size = New Size(80, 20)}
        Me.RadioButton5 = New RadioButton() With {.Name = "RadioButton5", .Text = "Pellarex", .Location = New Point(90, 8), .Size = New Size(80, 20)}
        Me.RadioButton6 = New RadioButton() With {.Name = "RadioButton6", .Text = "TV Vital", .Location = New Point(175, 8), .Size = New Size(80, 20)}
        Me.DateTimePicker1 = New DateTimePicker() With {.Name = "DateTimePicker1", .Location = New Point(5, 38), .Size = New Size(200, 20)}
        Me.DateTimePicker2 = New DateTimePicker() With {.Name = "DateTimePicker2", .Location = New Point(215, 38), .Size = New Size(200, 20)}
        Me.DateTimePicker3 = New DateTimePicker() With {.Name = "DateTimePicker3", .Location = New Point(425, 38), .Size = New Size(200, 20), .Visible = False}
        Me.Button14 = New Button() With {.Name = "Button14", .Text = "Anzeigen", .Location = New Point(635, 35), .Size = New Size(90, 25)}
        Me.Label30 = New Label() With {.Name = "Label30", .Location = New Point(735, 40), .Size = New Size(250, 20)}
        Me.TabPage8.Controls.AddRange(New Control() {Me.RadioButton4, Me.RadioButton5, Me.RadioButton6, Me.DateTimePicker1, Me.DateTimePicker2, Me.DateTimePicker3, Me.Button14, Me.Label30, Me.Chart6})

        Me.ClientSize = New Size(1000, 720)
        Me.Controls.AddRange(New Control() {Me.Label1, Me.Button7, Me.Button1, Me.Button4, Me.Button2, Me.Label2, Me.TextBox4, Me.Label4, Me.TextBox5, Me.Label6, Me.Label11, Me.TabControl1})
        Me.Name = "Form1"
        Me.Text = "PV Anlagenvergleich"
    End Sub

End Class
