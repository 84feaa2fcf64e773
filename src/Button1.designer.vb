Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Button1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Update = New System.Windows.Forms.PictureBox()
        Me.Home = New System.Windows.Forms.PictureBox()
        Me.MinMax = New System.Windows.Forms.PictureBox()
        Me.Close = New System.Windows.Forms.PictureBox()
        Me.Keyboard = New System.Windows.Forms.PictureBox()
        CType(Me.Update, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Home, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MinMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Close, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Keyboard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer
        '
        Me.Timer.Interval = 5000
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'Update
        '
        Me.Update.Location = New System.Drawing.Point(2, 3)
        Me.Update.Name = "Update"
        Me.Update.Size = New System.Drawing.Size(43, 35)
        Me.Update.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Update.TabIndex = 3
        Me.Update.TabStop = False
        '
        'Home
        '
        Me.Home.Location = New System.Drawing.Point(56, 3)
        Me.Home.Name = "Home"
        Me.Home.Size = New System.Drawing.Size(43, 35)
        Me.Home.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Home.TabIndex = 2
        Me.Home.TabStop = False
        '
        'MinMax
        '
        Me.MinMax.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MinMax.Location = New System.Drawing.Point(109, 3)
        Me.MinMax.Name = "MinMax"
        Me.MinMax.Size = New System.Drawing.Size(39, 35)
        Me.MinMax.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MinMax.TabIndex = 1
        Me.MinMax.TabStop = False
        '
        'Close
        '
        Me.Close.Location = New System.Drawing.Point(162, 3)
        Me.Close.Name = "Close"
        Me.Close.Size = New System.Drawing.Size(43, 35)
        Me.Close.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Close.TabIndex = 0
        Me.Close.TabStop = False
        '
        'Keyboard
        '
        Me.Keyboard.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Keyboard.Location = New System.Drawing.Point(211, 3)
        Me.Keyboard.Name = "Keyboard"
        Me.Keyboard.Size = New System.Drawing.Size(39, 35)
        Me.Keyboard.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Keyboard.TabIndex = 4
        Me.Keyboard.TabStop = False
        '
        'Button1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(548, 50)
        Me.Controls.Add(Me.Keyboard)
        Me.Controls.Add(Me.Update)
        Me.Controls.Add(Me.Home)
        Me.Controls.Add(Me.MinMax)
        Me.Controls.Add(Me.Close)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(700, 10)
        Me.Name = "Button1"
        Me.Opacity = 0.1R
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.Update, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Home, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MinMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Close, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Keyboard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Close As System.Windows.Forms.PictureBox
    Friend WithEvents MinMax As System.Windows.Forms.PictureBox
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Home As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Update As System.Windows.Forms.PictureBox
    Friend WithEvents Keyboard As System.Windows.Forms.PictureBox
End Class
