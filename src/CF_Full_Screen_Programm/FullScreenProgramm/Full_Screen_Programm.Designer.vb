Namespace CF_Full_Screen_Programm.FullScreenProgramm
Partial Public Class Full_Screen_Programm

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Full_Screen_Programm
        '
        Me.ClientSize = New System.Drawing.Size(300, 300)
        Me.Name = "Full_Screen_Programm"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
