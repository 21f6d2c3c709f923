Namespace Global.Lanbetia

    ''' <summary>
    ''' Shows the text it is given in a fixed-width font, unwrapped, with scroll bars, so the
    ''' 70-column blocks of sequence stay lined up.
    ''' </summary>
    Public Class ViewText
        Inherits System.Windows.Forms.Form

        Friend WithEvents txtView As System.Windows.Forms.TextBox

        Public Sub New()
            MyBase.New()
            Me.txtView = New System.Windows.Forms.TextBox
            Me.txtView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.txtView.Font = New System.Drawing.Font("Courier New", 9.75!)
            Me.txtView.Multiline = True
            Me.txtView.ReadOnly = True
            Me.txtView.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Me.txtView.WordWrap = False
            Me.ClientSize = New System.Drawing.Size(640, 480)
            Me.Controls.Add(Me.txtView)
            Me.Text = "Sequence"
        End Sub

        Public Sub TextData(ByVal Data As String)
            txtView.Text = Data
            txtView.Select(0, 0)
        End Sub

    End Class

End Namespace
