<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainWnd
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainWnd))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip
        Me.BtnDisks = New System.Windows.Forms.ToolStripSplitButton
        Me.mOpenImage = New System.Windows.Forms.ToolStripMenuItem
        Me.mCreateDiskImage = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnStartRaid0 = New System.Windows.Forms.ToolStripButton
        Me.BtnStartRaid5 = New System.Windows.Forms.ToolStripButton
        Me.BtnStartOther = New System.Windows.Forms.ToolStripDropDownButton
        Me.BtnStartRaid10 = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnStartRaid1E = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnStartRaid5E = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnStartRaid6 = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnStop = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnHelp = New System.Windows.Forms.ToolStripButton
        Me.MainPages = New System.Windows.Forms.TabControl
        Me.TabDisks = New System.Windows.Forms.TabPage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ListViewDisks = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Capacity = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.RichTextDisks = New System.Windows.Forms.RichTextBox
        Me.TabProgress = New System.Windows.Forms.TabPage
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ProgressBarConfidence = New System.Windows.Forms.ProgressBar
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelSamplingParity = New System.Windows.Forms.Label
        Me.ProgressBarCalc = New System.Windows.Forms.ProgressBar
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgressBarParity = New System.Windows.Forms.ProgressBar
        Me.ProgressBarSampling2 = New System.Windows.Forms.ProgressBar
        Me.ProgressBarSampling1 = New System.Windows.Forms.ProgressBar
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ProgressBarTotal = New System.Windows.Forms.ProgressBar
        Me.RichTextProgress = New System.Windows.Forms.RichTextBox
        Me.TabResults = New System.Windows.Forms.TabPage
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.BtnSaveLayout = New System.Windows.Forms.Button
        Me.GroupInstructions = New System.Windows.Forms.GroupBox
        Me.BtnCopyInstructions = New System.Windows.Forms.Button
        Me.TabControlInstructions = New System.Windows.Forms.TabControl
        Me.TabInstrGeneral = New System.Windows.Forms.TabPage
        Me.RichTextInstrGeneral = New System.Windows.Forms.RichTextBox
        Me.TabPageInstrFileScavenger = New System.Windows.Forms.TabPage
        Me.RichTextInstrFileScavenger = New System.Windows.Forms.RichTextBox
        Me.TabInstrRStudio = New System.Windows.Forms.TabPage
        Me.RichTextInstrRStudio = New System.Windows.Forms.RichTextBox
        Me.TabPageInstrUfs = New System.Windows.Forms.TabPage
        Me.RichTextInstrUfs = New System.Windows.Forms.RichTextBox
        Me.TabInstrZAR8 = New System.Windows.Forms.TabPage
        Me.RichTextInstrZar8 = New System.Windows.Forms.RichTextBox
        Me.TabInstrZar9 = New System.Windows.Forms.TabPage
        Me.RichTextInstrZar9 = New System.Windows.Forms.RichTextBox
        Me.BtnResWriteToDisk = New System.Windows.Forms.Button
        Me.ContextMenuDisks = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BtnResCreateImage = New System.Windows.Forms.Button
        Me.ContextMenuWriteImage = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mWriteImageRaw = New System.Windows.Forms.ToolStripMenuItem
        Me.mWriteImageVhd = New System.Windows.Forms.ToolStripMenuItem
        Me.mWriteImageVhdx = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnResRunFenmeRio = New System.Windows.Forms.Button
        Me.RichTextResults = New System.Windows.Forms.RichTextBox
        Me.OpenFileDialogImage = New System.Windows.Forms.OpenFileDialog
        Me.TimerProgress = New System.Windows.Forms.Timer(Me.components)
        Me.SaveImageDialog = New System.Windows.Forms.SaveFileDialog
        Me.TimerDelayedStart = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileXml = New System.Windows.Forms.SaveFileDialog
        Me.SaveFileDialogImage = New System.Windows.Forms.SaveFileDialog
        Me.ToolStrip.SuspendLayout()
        Me.MainPages.SuspendLayout()
        Me.TabDisks.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabProgress.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabResults.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.GroupInstructions.SuspendLayout()
        Me.TabControlInstructions.SuspendLayout()
        Me.TabInstrGeneral.SuspendLayout()
        Me.TabPageInstrFileScavenger.SuspendLayout()
        Me.TabInstrRStudio.SuspendLayout()
        Me.TabPageInstrUfs.SuspendLayout()
        Me.TabInstrZAR8.SuspendLayout()
        Me.TabInstrZar9.SuspendLayout()
        Me.ContextMenuWriteImage.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(48, 48)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnDisks, Me.BtnStartRaid0, Me.BtnStartRaid5, Me.BtnStartOther, Me.BtnStop, Me.ToolStripSeparator1, Me.BtnHelp})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(604, 70)
        Me.ToolStrip.TabIndex = 0
        Me.ToolStrip.Text = "Laufwerksleiste"
        '
        'BtnDisks
        '
        Me.BtnDisks.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mOpenImage, Me.mCreateDiskImage})
        Me.BtnDisks.Image = CType(resources.GetObject("BtnDisks.Image"), System.Drawing.Image)
        Me.BtnDisks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnDisks.Name = "BtnDisks"
        Me.BtnDisks.Size = New System.Drawing.Size(64, 67)
        Me.BtnDisks.Text = "Festplatten"
        Me.BtnDisks.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnDisks.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'mOpenImage
        '
        Me.mOpenImage.Name = "mOpenImage"
        Me.mOpenImage.Size = New System.Drawing.Size(168, 22)
        Me.mOpenImage.Text = "&Datei laden ..."
        '
        'mCreateDiskImage
        '
        Me.mCreateDiskImage.Enabled = False
        Me.mCreateDiskImage.Name = "mCreateDiskImage"
        Me.mCreateDiskImage.Size = New System.Drawing.Size(168, 22)
        Me.mCreateDiskImage.Text = "Image e&rstellen..."
        '
        'BtnStartRaid0
        '
        Me.BtnStartRaid0.Enabled = False
        Me.BtnStartRaid0.Image = CType(resources.GetObject("BtnStartRaid0.Image"), System.Drawing.Image)
        Me.BtnStartRaid0.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnStartRaid0.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnStartRaid0.Name = "BtnStartRaid0"
        Me.BtnStartRaid0.Size = New System.Drawing.Size(73, 67)
        Me.BtnStartRaid0.Text = "RAID-&0 Layer starten"
        Me.BtnStartRaid0.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnStartRaid0.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnStartRaid5
        '
        Me.BtnStartRaid5.Enabled = False
        Me.BtnStartRaid5.Image = CType(resources.GetObject("BtnStartRaid5.Image"), System.Drawing.Image)
        Me.BtnStartRaid5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnStartRaid5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnStartRaid5.Name = "BtnStartRaid5"
        Me.BtnStartRaid5.Size = New System.Drawing.Size(73, 67)
        Me.BtnStartRaid5.Text = "RAID-&5 starten"
        Me.BtnStartRaid5.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnStartRaid5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnStartOther
        '
        Me.BtnStartOther.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnStartRaid10, Me.BtnStartRaid1E, Me.BtnStartRaid5E, Me.BtnStartRaid6})
        Me.BtnStartOther.Enabled = False
        Me.BtnStartOther.Image = CType(resources.GetObject("BtnStartOther.Image"), System.Drawing.Image)
        Me.BtnStartOther.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnStartOther.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnStartOther.Name = "BtnStartOther"
        Me.BtnStartOther.Size = New System.Drawing.Size(84, 67)
        Me.BtnStartOther.Text = "und mehr"
        Me.BtnStartOther.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnStartRaid10
        '
        Me.BtnStartRaid10.Name = "BtnStartRaid10"
        Me.BtnStartRaid10.Size = New System.Drawing.Size(206, 22)
        Me.BtnStartRaid10.Text = "RAID-1+&0 starten"
        '
        'BtnStartRaid1E
        '
        Me.BtnStartRaid1E.Name = "BtnStartRaid1E"
        Me.BtnStartRaid1E.Size = New System.Drawing.Size(206, 22)
        Me.BtnStartRaid1E.Text = "RAID-1E starten"
        '
        'BtnStartRaid5E
        '
        Me.BtnStartRaid5E.Name = "BtnStartRaid5E"
        Me.BtnStartRaid5E.Size = New System.Drawing.Size(206, 22)
        Me.BtnStartRaid5E.Text = "RAID-&5E starten"
        '
        'BtnStartRaid6
        '
        Me.BtnStartRaid6.Enabled = False
        Me.BtnStartRaid6.Name = "BtnStartRaid6"
        Me.BtnStartRaid6.Size = New System.Drawing.Size(206, 22)
        Me.BtnStartRaid6.Text = "RAID-&6 starten"
        '
        'BtnStop
        '
        Me.BtnStop.Enabled = False
        Me.BtnStop.Image = CType(resources.GetObject("BtnStop.Image"), System.Drawing.Image)
        Me.BtnStop.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnStop.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnStop.Name = "BtnStop"
        Me.BtnStop.Size = New System.Drawing.Size(52, 67)
        Me.BtnStop.Text = "Stopp"
        Me.BtnStop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnStop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 70)
        '
        'BtnHelp
        '
        Me.BtnHelp.Image = CType(resources.GetObject("BtnHelp.Image"), System.Drawing.Image)
        Me.BtnHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Size = New System.Drawing.Size(52, 67)
        Me.BtnHelp.Text = "Hilfe"
        Me.BtnHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'MainPages
        '
        Me.MainPages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPages.Controls.Add(Me.TabDisks)
        Me.MainPages.Controls.Add(Me.TabProgress)
        Me.MainPages.Controls.Add(Me.TabResults)
        Me.MainPages.Location = New System.Drawing.Point(0, 70)
        Me.MainPages.Name = "MainPages"
        Me.MainPages.SelectedIndex = 0
        Me.MainPages.Size = New System.Drawing.Size(604, 354)
        Me.MainPages.TabIndex = 1
        '
        'TabDisks
        '
        Me.TabDisks.Controls.Add(Me.SplitContainer1)
        Me.TabDisks.Location = New System.Drawing.Point(4, 22)
        Me.TabDisks.Name = "TabDisks"
        Me.TabDisks.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDisks.Size = New System.Drawing.Size(596, 328)
        Me.TabDisks.TabIndex = 0
        Me.TabDisks.Text = "Festplatten"
        Me.TabDisks.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListViewDisks)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.RichTextDisks)
        Me.SplitContainer1.Size = New System.Drawing.Size(590, 322)
        Me.SplitContainer1.SplitterDistance = 372
        Me.SplitContainer1.TabIndex = 0
        '
        'ListViewDisks
        '
        Me.ListViewDisks.CheckBoxes = True
        Me.ListViewDisks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.Capacity, Me.ColumnHeader2})
        Me.ListViewDisks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewDisks.FullRowSelect = True
        Me.ListViewDisks.Location = New System.Drawing.Point(0, 0)
        Me.ListViewDisks.MinimumSize = New System.Drawing.Size(372, 4)
        Me.ListViewDisks.Name = "ListViewDisks"
        Me.ListViewDisks.Size = New System.Drawing.Size(372, 322)
        Me.ListViewDisks.TabIndex = 0
        Me.ListViewDisks.UseCompatibleStateImageBehavior = False
        Me.ListViewDisks.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Datenträger"
        Me.ColumnHeader1.Width = 200
        '
        'Capacity
        '
        Me.Capacity.Text = "Kapazität"
        Me.Capacity.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Frei"
        '
        'RichTextDisks
        '
        Me.RichTextDisks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextDisks.Location = New System.Drawing.Point(0, 0)
        Me.RichTextDisks.Name = "RichTextDisks"
        Me.RichTextDisks.ReadOnly = True
        Me.RichTextDisks.Size = New System.Drawing.Size(214, 322)
        Me.RichTextDisks.TabIndex = 0
        Me.RichTextDisks.Text = "Bitte Datenträger auswählen."
        '
        'TabProgress
        '
        Me.TabProgress.Controls.Add(Me.SplitContainer2)
        Me.TabProgress.Location = New System.Drawing.Point(4, 22)
        Me.TabProgress.Name = "TabProgress"
        Me.TabProgress.Padding = New System.Windows.Forms.Padding(3)
        Me.TabProgress.Size = New System.Drawing.Size(596, 328)
        Me.TabProgress.TabIndex = 1
        Me.TabProgress.Text = "Diagnostics"
        Me.TabProgress.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox3)
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.RichTextProgress)
        Me.SplitContainer2.Size = New System.Drawing.Size(590, 322)
        Me.SplitContainer2.SplitterDistance = 372
        Me.SplitContainer2.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.ProgressBarConfidence)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 74)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(353, 57)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Safety"
        '
        'ProgressBarConfidence
        '
        Me.ProgressBarConfidence.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarConfidence.Location = New System.Drawing.Point(19, 21)
        Me.ProgressBarConfidence.Name = "ProgressBarConfidence"
        Me.ProgressBarConfidence.Size = New System.Drawing.Size(315, 23)
        Me.ProgressBarConfidence.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBarConfidence.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.LabelSamplingParity)
        Me.GroupBox2.Controls.Add(Me.ProgressBarCalc)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.ProgressBarParity)
        Me.GroupBox2.Controls.Add(Me.ProgressBarSampling2)
        Me.GroupBox2.Controls.Add(Me.ProgressBarSampling1)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 141)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(353, 171)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Analyse Sektoren"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Kalkulation"
        '
        'LabelSamplingParity
        '
        Me.LabelSamplingParity.AutoSize = True
        Me.LabelSamplingParity.Location = New System.Drawing.Point(20, 101)
        Me.LabelSamplingParity.Name = "LabelSamplingParity"
        Me.LabelSamplingParity.Size = New System.Drawing.Size(78, 13)
        Me.LabelSamplingParity.TabIndex = 6
        Me.LabelSamplingParity.Text = "Parität &aktualisieren"
        '
        'ProgressBarCalc
        '
        Me.ProgressBarCalc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarCalc.Location = New System.Drawing.Point(136, 133)
        Me.ProgressBarCalc.Name = "ProgressBarCalc"
        Me.ProgressBarCalc.Size = New System.Drawing.Size(198, 23)
        Me.ProgressBarCalc.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Analyse Paare"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "&Lese Sektoren ein"
        '
        'ProgressBarParity
        '
        Me.ProgressBarParity.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarParity.Location = New System.Drawing.Point(136, 96)
        Me.ProgressBarParity.Name = "ProgressBarParity"
        Me.ProgressBarParity.Size = New System.Drawing.Size(198, 23)
        Me.ProgressBarParity.TabIndex = 2
        Me.ProgressBarParity.Visible = False
        '
        'ProgressBarSampling2
        '
        Me.ProgressBarSampling2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarSampling2.Location = New System.Drawing.Point(136, 59)
        Me.ProgressBarSampling2.Name = "ProgressBarSampling2"
        Me.ProgressBarSampling2.Size = New System.Drawing.Size(198, 23)
        Me.ProgressBarSampling2.TabIndex = 1
        '
        'ProgressBarSampling1
        '
        Me.ProgressBarSampling1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarSampling1.Location = New System.Drawing.Point(136, 22)
        Me.ProgressBarSampling1.Name = "ProgressBarSampling1"
        Me.ProgressBarSampling1.Size = New System.Drawing.Size(198, 23)
        Me.ProgressBarSampling1.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.ProgressBarTotal)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(353, 58)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Gesamt"
        '
        'ProgressBarTotal
        '
        Me.ProgressBarTotal.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarTotal.Location = New System.Drawing.Point(19, 22)
        Me.ProgressBarTotal.Maximum = 1000
        Me.ProgressBarTotal.Name = "ProgressBarTotal"
        Me.ProgressBarTotal.Size = New System.Drawing.Size(315, 23)
        Me.ProgressBarTotal.TabIndex = 0
        '
        'RichTextProgress
        '
        Me.RichTextProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextProgress.Location = New System.Drawing.Point(0, 0)
        Me.RichTextProgress.Name = "RichTextProgress"
        Me.RichTextProgress.ReadOnly = True
        Me.RichTextProgress.Size = New System.Drawing.Size(214, 322)
        Me.RichTextProgress.TabIndex = 0
        Me.RichTextProgress.Text = ""
        '
        'TabResults
        '
        Me.TabResults.Controls.Add(Me.SplitContainer3)
        Me.TabResults.Location = New System.Drawing.Point(4, 22)
        Me.TabResults.Name = "TabResults"
        Me.TabResults.Padding = New System.Windows.Forms.Padding(3)
        Me.TabResults.Size = New System.Drawing.Size(596, 328)
        Me.TabResults.TabIndex = 2
        Me.TabResults.Text = "Protokoll"
        Me.TabResults.UseVisualStyleBackColor = True
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.AutoScroll = True
        Me.SplitContainer3.Panel1.Controls.Add(Me.BtnSaveLayout)
        Me.SplitContainer3.Panel1.Controls.Add(Me.GroupInstructions)
        Me.SplitContainer3.Panel1.Controls.Add(Me.BtnResWriteToDisk)
        Me.SplitContainer3.Panel1.Controls.Add(Me.BtnResCreateImage)
        Me.SplitContainer3.Panel1.Controls.Add(Me.BtnResRunFenmeRio)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.RichTextResults)
        Me.SplitContainer3.Size = New System.Drawing.Size(590, 322)
        Me.SplitContainer3.SplitterDistance = 372
        Me.SplitContainer3.TabIndex = 0
        '
        'BtnSaveLayout
        '
        Me.BtnSaveLayout.Location = New System.Drawing.Point(24, 48)
        Me.BtnSaveLayout.Name = "BtnSaveLayout"
        Me.BtnSaveLayout.Size = New System.Drawing.Size(325, 31)
        Me.BtnSaveLayout.TabIndex = 8
        Me.BtnSaveLayout.Text = "Dateisystem-Daten sichern ..."
        Me.BtnSaveLayout.UseVisualStyleBackColor = True
        '
        'GroupInstructions
        '
        Me.GroupInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupInstructions.Controls.Add(Me.BtnCopyInstructions)
        Me.GroupInstructions.Controls.Add(Me.TabControlInstructions)
        Me.GroupInstructions.Location = New System.Drawing.Point(0, 136)
        Me.GroupInstructions.Name = "GroupInstructions"
        Me.GroupInstructions.Size = New System.Drawing.Size(372, 186)
        Me.GroupInstructions.TabIndex = 7
        Me.GroupInstructions.TabStop = False
        Me.GroupInstructions.Text = "Datenstruktur sichern"
        '
        'BtnCopyInstructions
        '
        Me.BtnCopyInstructions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnCopyInstructions.Location = New System.Drawing.Point(7, 157)
        Me.BtnCopyInstructions.Name = "BtnCopyInstructions"
        Me.BtnCopyInstructions.Size = New System.Drawing.Size(176, 23)
        Me.BtnCopyInstructions.TabIndex = 1
        Me.BtnCopyInstructions.Text = "Instruktionen kopieren"
        Me.BtnCopyInstructions.UseVisualStyleBackColor = True
        '
        'TabControlInstructions
        '
        Me.TabControlInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlInstructions.Controls.Add(Me.TabInstrGeneral)
        Me.TabControlInstructions.Controls.Add(Me.TabPageInstrFileScavenger)
        Me.TabControlInstructions.Controls.Add(Me.TabInstrRStudio)
        Me.TabControlInstructions.Controls.Add(Me.TabPageInstrUfs)
        Me.TabControlInstructions.Controls.Add(Me.TabInstrZAR8)
        Me.TabControlInstructions.Controls.Add(Me.TabInstrZar9)
        Me.TabControlInstructions.Location = New System.Drawing.Point(3, 16)
        Me.TabControlInstructions.Name = "TabControlInstructions"
        Me.TabControlInstructions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabControlInstructions.SelectedIndex = 0
        Me.TabControlInstructions.Size = New System.Drawing.Size(366, 138)
        Me.TabControlInstructions.TabIndex = 0
        '
        'TabInstrGeneral
        '
        Me.TabInstrGeneral.Controls.Add(Me.RichTextInstrGeneral)
        Me.TabInstrGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabInstrGeneral.Name = "TabInstrGeneral"
        Me.TabInstrGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInstrGeneral.Size = New System.Drawing.Size(358, 112)
        Me.TabInstrGeneral.TabIndex = 3
        Me.TabInstrGeneral.Text = "Allgemeine Hinweise"
        Me.TabInstrGeneral.UseVisualStyleBackColor = True
        '
        'RichTextInstrGeneral
        '
        Me.RichTextInstrGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrGeneral.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrGeneral.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrGeneral.Name = "RichTextInstrGeneral"
        Me.RichTextInstrGeneral.ReadOnly = True
        Me.RichTextInstrGeneral.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrGeneral.TabIndex = 0
        Me.RichTextInstrGeneral.Text = ""
        '
        'TabPageInstrFileScavenger
        '
        Me.TabPageInstrFileScavenger.Controls.Add(Me.RichTextInstrFileScavenger)
        Me.TabPageInstrFileScavenger.Location = New System.Drawing.Point(4, 22)
        Me.TabPageInstrFileScavenger.Name = "TabPageInstrFileScavenger"
        Me.TabPageInstrFileScavenger.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageInstrFileScavenger.Size = New System.Drawing.Size(358, 112)
        Me.TabPageInstrFileScavenger.TabIndex = 5
        Me.TabPageInstrFileScavenger.Text = "File Scavenger"
        Me.TabPageInstrFileScavenger.UseVisualStyleBackColor = True
        '
        'RichTextInstrFileScavenger
        '
        Me.RichTextInstrFileScavenger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrFileScavenger.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrFileScavenger.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrFileScavenger.Name = "RichTextInstrFileScavenger"
        Me.RichTextInstrFileScavenger.ReadOnly = True
        Me.RichTextInstrFileScavenger.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrFileScavenger.TabIndex = 0
        Me.RichTextInstrFileScavenger.Text = ""
        '
        'TabInstrRStudio
        '
        Me.TabInstrRStudio.Controls.Add(Me.RichTextInstrRStudio)
        Me.TabInstrRStudio.Location = New System.Drawing.Point(4, 22)
        Me.TabInstrRStudio.Name = "TabInstrRStudio"
        Me.TabInstrRStudio.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInstrRStudio.Size = New System.Drawing.Size(358, 112)
        Me.TabInstrRStudio.TabIndex = 0
        Me.TabInstrRStudio.Text = "R-Studio"
        Me.TabInstrRStudio.UseVisualStyleBackColor = True
        '
        'RichTextInstrRStudio
        '
        Me.RichTextInstrRStudio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrRStudio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrRStudio.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrRStudio.Name = "RichTextInstrRStudio"
        Me.RichTextInstrRStudio.ReadOnly = True
        Me.RichTextInstrRStudio.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrRStudio.TabIndex = 0
        Me.RichTextInstrRStudio.Text = ""
        '
        'TabPageInstrUfs
        '
        Me.TabPageInstrUfs.Controls.Add(Me.RichTextInstrUfs)
        Me.TabPageInstrUfs.Location = New System.Drawing.Point(4, 22)
        Me.TabPageInstrUfs.Name = "TabPageInstrUfs"
        Me.TabPageInstrUfs.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageInstrUfs.Size = New System.Drawing.Size(358, 112)
        Me.TabPageInstrUfs.TabIndex = 4
        Me.TabPageInstrUfs.Text = "UFS Explorer"
        Me.TabPageInstrUfs.UseVisualStyleBackColor = True
        '
        'RichTextInstrUfs
        '
        Me.RichTextInstrUfs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrUfs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrUfs.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrUfs.Name = "RichTextInstrUfs"
        Me.RichTextInstrUfs.ReadOnly = True
        Me.RichTextInstrUfs.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrUfs.TabIndex = 0
        Me.RichTextInstrUfs.Text = ""
        '
        'TabInstrZAR8
        '
        Me.TabInstrZAR8.Controls.Add(Me.RichTextInstrZar8)
        Me.TabInstrZAR8.Location = New System.Drawing.Point(4, 22)
        Me.TabInstrZAR8.Name = "TabInstrZAR8"
        Me.TabInstrZAR8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInstrZAR8.Size = New System.Drawing.Size(358, 112)
        Me.TabInstrZAR8.TabIndex = 1
        Me.TabInstrZAR8.Text = "ZAR 8"
        Me.TabInstrZAR8.UseVisualStyleBackColor = True
        '
        'RichTextInstrZar8
        '
        Me.RichTextInstrZar8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrZar8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrZar8.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrZar8.Name = "RichTextInstrZar8"
        Me.RichTextInstrZar8.ReadOnly = True
        Me.RichTextInstrZar8.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrZar8.TabIndex = 0
        Me.RichTextInstrZar8.Text = ""
        '
        'TabInstrZar9
        '
        Me.TabInstrZar9.Controls.Add(Me.RichTextInstrZar9)
        Me.TabInstrZar9.Location = New System.Drawing.Point(4, 22)
        Me.TabInstrZar9.Name = "TabInstrZar9"
        Me.TabInstrZar9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabInstrZar9.Size = New System.Drawing.Size(358, 112)
        Me.TabInstrZar9.TabIndex = 2
        Me.TabInstrZar9.Text = "ZAR 9"
        Me.TabInstrZar9.UseVisualStyleBackColor = True
        '
        'RichTextInstrZar9
        '
        Me.RichTextInstrZar9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextInstrZar9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RichTextInstrZar9.Location = New System.Drawing.Point(3, 3)
        Me.RichTextInstrZar9.Name = "RichTextInstrZar9"
        Me.RichTextInstrZar9.ReadOnly = True
        Me.RichTextInstrZar9.Size = New System.Drawing.Size(352, 106)
        Me.RichTextInstrZar9.TabIndex = 0
        Me.RichTextInstrZar9.Text = ""
        '
        'BtnResWriteToDisk
        '
        Me.BtnResWriteToDisk.ContextMenuStrip = Me.ContextMenuDisks
        Me.BtnResWriteToDisk.Location = New System.Drawing.Point(190, 85)
        Me.BtnResWriteToDisk.Name = "BtnResWriteToDisk"
        Me.BtnResWriteToDisk.Size = New System.Drawing.Size(159, 29)
        Me.BtnResWriteToDisk.TabIndex = 6
        Me.BtnResWriteToDisk.Text = "Auf Festplatte schreiben ..."
        Me.BtnResWriteToDisk.UseVisualStyleBackColor = True
        '
        'ContextMenuDisks
        '
        Me.ContextMenuDisks.Name = "ContextMenuDisks"
        Me.ContextMenuDisks.Size = New System.Drawing.Size(61, 4)
        '
        'BtnResCreateImage
        '
        Me.BtnResCreateImage.ContextMenuStrip = Me.ContextMenuWriteImage
        Me.BtnResCreateImage.Location = New System.Drawing.Point(24, 85)
        Me.BtnResCreateImage.Name = "BtnResCreateImage"
        Me.BtnResCreateImage.Size = New System.Drawing.Size(159, 29)
        Me.BtnResCreateImage.TabIndex = 5
        Me.BtnResCreateImage.Text = "Als Festplattenimage speichern ..."
        Me.BtnResCreateImage.UseVisualStyleBackColor = True
        '
        'ContextMenuWriteImage
        '
        Me.ContextMenuWriteImage.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mWriteImageRaw, Me.mWriteImageVhd, Me.mWriteImageVhdx})
        Me.ContextMenuWriteImage.Name = "ContextMenuWriteImage"
        Me.ContextMenuWriteImage.Size = New System.Drawing.Size(328, 92)
        '
        'mWriteImageRaw
        '
        Me.mWriteImageRaw.Name = "mWriteImageRaw"
        Me.mWriteImageRaw.Size = New System.Drawing.Size(327, 22)
        Me.mWriteImageRaw.Text = "Image als Raw Device"
        '
        'mWriteImageVhd
        '
        Me.mWriteImageVhd.Name = "mWriteImageVhd"
        Me.mWriteImageVhd.Size = New System.Drawing.Size(327, 22)
        Me.mWriteImageVhd.Text = "Image als *.VHD-Image"
        '
        'mWriteImageVhdx
        '
        Me.mWriteImageVhdx.Name = "mWriteImageVhdx"
        Me.mWriteImageVhdx.Size = New System.Drawing.Size(327, 22)
        Me.mWriteImageVhdx.Text = "Image als *.VHDX-Image"
        '
        'BtnResRunFenmeRio
        '
        Me.BtnResRunFenmeRio.Location = New System.Drawing.Point(24, 12)
        Me.BtnResRunFenmeRio.Name = "BtnResRunFenmeRio"
        Me.BtnResRunFenmeRio.Size = New System.Drawing.Size(325, 29)
        Me.BtnResRunFenmeRio.TabIndex = 4
        Me.BtnResRunFenmeRio.Text = "Eingabedatei als Festplatte erstellen ..."
        Me.BtnResRunFenmeRio.UseVisualStyleBackColor = True
        '
        'RichTextResults
        '
        Me.RichTextResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextResults.Location = New System.Drawing.Point(0, 0)
        Me.RichTextResults.Name = "RichTextResults"
        Me.RichTextResults.ReadOnly = True
        Me.RichTextResults.Size = New System.Drawing.Size(214, 322)
        Me.RichTextResults.TabIndex = 0
        Me.RichTextResults.Text = ""
        '
        'OpenFileDialogImage
        '
        Me.OpenFileDialogImage.Filter = "Festplatten|*.*"
        Me.OpenFileDialogImage.FilterIndex = 2
        Me.OpenFileDialogImage.Multiselect = True
        Me.OpenFileDialogImage.ReadOnlyChecked = True
        Me.OpenFileDialogImage.RestoreDirectory = True
        Me.OpenFileDialogImage.Title = "Bitte Startverzeichnis angeben"
        '
        'TimerProgress
        '
        Me.TimerProgress.Enabled = True
        '
        'SaveImageDialog
        '
        Me.SaveImageDialog.DefaultExt = "img"
        Me.SaveImageDialog.Filter = "Festplatten Image|*.img|Alle Dateien|*.*"
        Me.SaveImageDialog.Title = "Neues Festplattenimage"
        '
        'SaveFileXml
        '
        Me.SaveFileXml.FileName = "Festplattenlayout.xml"
        Me.SaveFileXml.Filter = "Festplattenlayout (*.xml)|*.xml"
        '
        'SaveFileDialogImage
        '
        Me.SaveFileDialogImage.DefaultExt = "img"
        Me.SaveFileDialogImage.Filter = "Festplatten Image|*.img"
        Me.SaveFileDialogImage.Title = "Festplattenimage in Datei speichern"
        '
        'MainWnd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(604, 424)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.MainPages)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(620, 460)
        Me.Name = "MainWnd"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZAR + RuStr"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.MainPages.ResumeLayout(False)
        Me.TabDisks.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabProgress.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TabResults.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.GroupInstructions.ResumeLayout(False)
        Me.TabControlInstructions.ResumeLayout(False)
        Me.TabInstrGeneral.ResumeLayout(False)
        Me.TabPageInstrFileScavenger.ResumeLayout(False)
        Me.TabInstrRStudio.ResumeLayout(False)
        Me.TabPageInstrUfs.ResumeLayout(False)
        Me.TabInstrZAR8.ResumeLayout(False)
        Me.TabInstrZar9.ResumeLayout(False)
        Me.ContextMenuWriteImage.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents BtnStartRaid0 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnStartRaid5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnDisks As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mOpenImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mCreateDiskImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MainPages As System.Windows.Forms.TabControl
    Friend WithEvents TabDisks As System.Windows.Forms.TabPage
    Friend WithEvents TabProgress As System.Windows.Forms.TabPage
    Friend WithEvents TabResults As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents RichTextDisks As System.Windows.Forms.RichTextBox
    Friend WithEvents ListViewDisks As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Capacity As System.Windows.Forms.ColumnHeader
    Friend WithEvents OpenFileDialogImage As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBarParity As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBarSampling2 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBarSampling1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBarTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBarConfidence As System.Windows.Forms.ProgressBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelSamplingParity As System.Windows.Forms.Label
    Friend WithEvents ProgressBarCalc As System.Windows.Forms.ProgressBar
    Friend WithEvents TimerProgress As System.Windows.Forms.Timer
    Friend WithEvents RichTextProgress As System.Windows.Forms.RichTextBox
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents RichTextResults As System.Windows.Forms.RichTextBox
    Friend WithEvents BtnResWriteToDisk As System.Windows.Forms.Button
    Friend WithEvents BtnResCreateImage As System.Windows.Forms.Button
    Friend WithEvents BtnResRunFenmeRio As System.Windows.Forms.Button
    Friend WithEvents SaveImageDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents BtnSaveLayout As System.Windows.Forms.Button
    Friend WithEvents GroupInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents TabControlInstructions As System.Windows.Forms.TabControl
    Friend WithEvents TabInstrRStudio As System.Windows.Forms.TabPage
    Friend WithEvents TabInstrZAR8 As System.Windows.Forms.TabPage
    Friend WithEvents TimerDelayedStart As System.Windows.Forms.Timer
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents SaveFileXml As System.Windows.Forms.SaveFileDialog
    Friend WithEvents BtnCopyInstructions As System.Windows.Forms.Button
    Friend WithEvents RichTextInstrRStudio As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextInstrZar8 As System.Windows.Forms.RichTextBox
    Friend WithEvents SaveFileDialogImage As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContextMenuDisks As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents BtnStartOther As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents BtnStartRaid5E As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnStartRaid10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabInstrZar9 As System.Windows.Forms.TabPage
    Friend WithEvents RichTextInstrZar9 As System.Windows.Forms.RichTextBox
    Friend WithEvents TabInstrGeneral As System.Windows.Forms.TabPage
    Friend WithEvents RichTextInstrGeneral As System.Windows.Forms.RichTextBox
    Friend WithEvents TabPageInstrUfs As System.Windows.Forms.TabPage
    Friend WithEvents TabPageInstrFileScavenger As System.Windows.Forms.TabPage
    Friend WithEvents RichTextInstrUfs As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextInstrFileScavenger As System.Windows.Forms.RichTextBox
    Friend WithEvents BtnStartRaid6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnStartRaid1E As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuWriteImage As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mWriteImageRaw As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mWriteImageVhd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mWriteImageVhdx As System.Windows.Forms.ToolStripMenuItem

End Class
