Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mimRNASequence As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents miGenomicSequence As System.Windows.Forms.MenuItem
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents txtGene As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents mimRNA As System.Windows.Forms.MenuItem
    Friend WithEvents miAbout As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents miInstructions As System.Windows.Forms.MenuItem
    Friend WithEvents mi1 As System.Windows.Forms.MenuItem
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents lsbOrfs As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtcDNA As System.Windows.Forms.TextBox
    Friend WithEvents btnAnnotateOrf As System.Windows.Forms.Button
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents miGenomicDNA As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mi1 = New System.Windows.Forms.MenuItem
        Me.mimRNASequence = New System.Windows.Forms.MenuItem
        Me.miGenomicSequence = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mimRNA = New System.Windows.Forms.MenuItem
        Me.miGenomicDNA = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.miAbout = New System.Windows.Forms.MenuItem
        Me.miInstructions = New System.Windows.Forms.MenuItem
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnView = New System.Windows.Forms.Button
        Me.lsbOrfs = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtcDNA = New System.Windows.Forms.TextBox
        Me.btnAnnotateOrf = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtGene = New System.Windows.Forms.TextBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.btnFind = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mi1, Me.MenuItem4, Me.MenuItem7})
        '
        'mi1
        '
        Me.mi1.Index = 0
        Me.mi1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mimRNASequence, Me.miGenomicSequence})
        Me.mi1.Text = "Import"
        '
        'mimRNASequence
        '
        Me.mimRNASequence.Index = 0
        Me.mimRNASequence.Text = "mRNA sequence"
        '
        'miGenomicSequence
        '
        Me.miGenomicSequence.Index = 1
        Me.miGenomicSequence.Text = "Genomic sequence"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mimRNA, Me.miGenomicDNA})
        Me.MenuItem4.Text = "Invert"
        '
        'mimRNA
        '
        Me.mimRNA.Index = 0
        Me.mimRNA.Text = "mRNA sequence"
        '
        'miGenomicDNA
        '
        Me.miGenomicDNA.Index = 1
        Me.miGenomicDNA.Text = "Genomic DNA"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 2
        Me.MenuItem7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miAbout, Me.miInstructions})
        Me.MenuItem7.Text = "Help"
        '
        'miAbout
        '
        Me.miAbout.Index = 0
        Me.miAbout.Text = "About"
        '
        'miInstructions
        '
        Me.miInstructions.Index = 1
        Me.miInstructions.Text = "Instructions"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnView, Me.lsbOrfs, Me.Label2, Me.txtcDNA, Me.btnAnnotateOrf, Me.Label1})
        Me.GroupBox1.Location = New System.Drawing.Point(0, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(462, 209)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "mRNA"
        '
        'btnView
        '
        Me.btnView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnView.Enabled = False
        Me.btnView.Location = New System.Drawing.Point(375, 175)
        Me.btnView.Name = "btnView"
        Me.btnView.TabIndex = 5
        Me.btnView.Text = "View"
        '
        'lsbOrfs
        '
        Me.lsbOrfs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lsbOrfs.Location = New System.Drawing.Point(135, 177)
        Me.lsbOrfs.Name = "lsbOrfs"
        Me.lsbOrfs.Size = New System.Drawing.Size(225, 21)
        Me.lsbOrfs.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 180)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(117, 19)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Open reading frames"
        '
        'txtcDNA
        '
        Me.txtcDNA.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtcDNA.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.txtcDNA.Location = New System.Drawing.Point(16, 38)
        Me.txtcDNA.Multiline = True
        Me.txtcDNA.Name = "txtcDNA"
        Me.txtcDNA.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtcDNA.Size = New System.Drawing.Size(434, 133)
        Me.txtcDNA.TabIndex = 2
        Me.txtcDNA.Text = ""
        '
        'btnAnnotateOrf
        '
        Me.btnAnnotateOrf.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAnnotateOrf.Location = New System.Drawing.Point(375, 13)
        Me.btnAnnotateOrf.Name = "btnAnnotateOrf"
        Me.btnAnnotateOrf.TabIndex = 1
        Me.btnAnnotateOrf.Text = "ORF"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(315, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Copy and paste your mRNA sequence to the text box below"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtGene})
        Me.GroupBox2.Location = New System.Drawing.Point(0, 224)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(454, 232)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Genomic DNA"
        '
        'txtGene
        '
        Me.txtGene.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGene.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.txtGene.Location = New System.Drawing.Point(16, 19)
        Me.txtGene.MaxLength = 0
        Me.txtGene.Multiline = True
        Me.txtGene.Name = "txtGene"
        Me.txtGene.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtGene.Size = New System.Drawing.Size(426, 207)
        Me.txtGene.TabIndex = 3
        Me.txtGene.Text = ""
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(15, 466)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.TabIndex = 2
        Me.btnClear.Text = "Clear"
        '
        'btnFind
        '
        Me.btnFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFind.Enabled = False
        Me.btnFind.Location = New System.Drawing.Point(367, 467)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(74, 23)
        Me.btnFind.TabIndex = 3
        Me.btnFind.Text = "Find"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(462, 503)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnFind, Me.btnClear, Me.GroupBox2, Me.GroupBox1})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(470, 537)
        Me.Name = "Form1"
        Me.Text = "Exon finder (from www.sequencetools.example)"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
