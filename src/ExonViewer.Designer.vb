Option Strict Off
Option Explicit On
Partial Class ExonViewer
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ExonViewer))
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.btnDone = New System.Windows.Forms.Button
		Me.btnText = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'PictureBox1
		'
		Me.PictureBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.PictureBox1.Location = New System.Drawing.Point(6, 7)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(522, 146)
		Me.PictureBox1.TabIndex = 0
		Me.PictureBox1.TabStop = False
		'
		'btnDone
		'
		Me.btnDone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnDone.Location = New System.Drawing.Point(372, 159)
		Me.btnDone.Name = "btnDone"
		Me.btnDone.TabIndex = 1
		Me.btnDone.Text = "Quit"
		'
		'btnText
		'
		Me.btnText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnText.Location = New System.Drawing.Point(453, 159)
		Me.btnText.Name = "btnText"
		Me.btnText.TabIndex = 2
		Me.btnText.Text = "View"
		'
		'ExonViewer
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(542, 189)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnText, Me.btnDone, Me.PictureBox1})
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(550, 223)
		Me.Name = "ExonViewer"
		Me.Text = "Exon Viewer"
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents btnText As System.Windows.Forms.Button
#End Region 
End Class
