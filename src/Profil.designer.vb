Partial Class Profil
    Inherits System.Windows.Forms.Form
    
    Private components as System.ComponentModel.IContainer
    Private pictureBox1 As System.Windows.Forms.PictureBox
    Private saveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Private button1 As System.Windows.Forms.Button
    
    '''<summary>
    '''Cleans up all resources used by the form.
    '''</summary>
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Profil))
        Me.button1 = New System.Windows.Forms.Button
        Me.saveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.pictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'button1
        '
        Me.button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.button1.Location = New System.Drawing.Point(11, 161)
        Me.button1.Margin = New System.Windows.Forms.Padding(2)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(162, 52)
        Me.button1.TabIndex = 0
        Me.button1.Text = "Als JPEG Speichern"
        Me.button1.UseVisualStyleBackColor = False
        AddHandler Me.button1.Click, AddressOf Me.Button1Click
        '
        'pictureBox1
        '
        Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
        Me.pictureBox1.Location = New System.Drawing.Point(11, 11)
        Me.pictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.Size = New System.Drawing.Size(7, 10)
        Me.pictureBox1.TabIndex = 1
        Me.pictureBox1.TabStop = False
        '
        'Profil
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(954, 742)
        Me.Controls.Add(Me.pictureBox1)
        Me.Controls.Add(Me.button1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Profil"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Profil-Ersteller          (c) Max Mustermann 2008"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        AddHandler Me.Activated, AddressOf Me.ProfilActivated
        AddHandler Me.Closed, AddressOf Me.Profilclose
        AddHandler Load, AddressOf Me.ProfilLoad
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    
End Class
