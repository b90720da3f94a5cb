Partial Class MainForm
    Inherits System.Windows.Forms.Form
    
    Private components as System.ComponentModel.IContainer
    Private labelDatei As System.Windows.Forms.Label
    Private textBoxDatei As System.Windows.Forms.TextBox
    Private buttonDatei As System.Windows.Forms.Button
    Private labelIntervall As System.Windows.Forms.Label
    Private comboBoxIntervall As System.Windows.Forms.ComboBox
    Private labelUeberschrift As System.Windows.Forms.Label
    Private textBoxUeberschrift As System.Windows.Forms.TextBox
    Private buttonProfil As System.Windows.Forms.Button
    Private openFileDialog1 As System.Windows.Forms.OpenFileDialog
    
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
        Me.labelDatei = New System.Windows.Forms.Label
        Me.textBoxDatei = New System.Windows.Forms.TextBox
        Me.buttonDatei = New System.Windows.Forms.Button
        Me.labelIntervall = New System.Windows.Forms.Label
        Me.comboBoxIntervall = New System.Windows.Forms.ComboBox
        Me.labelUeberschrift = New System.Windows.Forms.Label
        Me.textBoxUeberschrift = New System.Windows.Forms.TextBox
        Me.buttonProfil = New System.Windows.Forms.Button
        Me.openFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'labelDatei
        '
        Me.labelDatei.Location = New System.Drawing.Point(12, 15)
        Me.labelDatei.Name = "labelDatei"
        Me.labelDatei.Size = New System.Drawing.Size(110, 20)
        Me.labelDatei.Text = "GPX/Excel-Datei:"
        '
        'textBoxDatei
        '
        Me.textBoxDatei.Location = New System.Drawing.Point(125, 12)
        Me.textBoxDatei.Name = "textBoxDatei"
        Me.textBoxDatei.ReadOnly = True
        Me.textBoxDatei.Size = New System.Drawing.Size(300, 20)
        Me.textBoxDatei.TabIndex = 0
        '
        'buttonDatei
        '
        Me.buttonDatei.Location = New System.Drawing.Point(435, 10)
        Me.buttonDatei.Name = "buttonDatei"
        Me.buttonDatei.Size = New System.Drawing.Size(90, 24)
        Me.buttonDatei.TabIndex = 1
        Me.buttonDatei.Text = "Auswählen..."
        AddHandler Me.buttonDatei.Click, AddressOf Me.ButtonDateiClick
        '
        'labelIntervall
        '
        Me.labelIntervall.Location = New System.Drawing.Point(12, 50)
        Me.labelIntervall.Name = "labelIntervall"
        Me.labelIntervall.Size = New System.Drawing.Size(110, 20)
        Me.labelIntervall.Text = "Intervall (m):"
        '
        'comboBoxIntervall
        '
        Me.comboBoxIntervall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxIntervall.Items.AddRange(New Object() {"100", "200", "500", "1000", "1500"})
        Me.comboBoxIntervall.Location = New System.Drawing.Point(125, 47)
        Me.comboBoxIntervall.Name = "comboBoxIntervall"
        Me.comboBoxIntervall.SelectedIndex = 3
        Me.comboBoxIntervall.Size = New System.Drawing.Size(100, 21)
        Me.comboBoxIntervall.TabIndex = 2
        '
        'labelUeberschrift
        '
        Me.labelUeberschrift.Location = New System.Drawing.Point(12, 85)
        Me.labelUeberschrift.Name = "labelUeberschrift"
        Me.labelUeberschrift.Size = New System.Drawing.Size(110, 20)
        Me.labelUeberschrift.Text = "Überschrift:"
        '
        'textBoxUeberschrift
        '
        Me.textBoxUeberschrift.Location = New System.Drawing.Point(125, 82)
        Me.textBoxUeberschrift.Name = "textBoxUeberschrift"
        Me.textBoxUeberschrift.Size = New System.Drawing.Size(400, 20)
        Me.textBoxUeberschrift.TabIndex = 3
        '
        'buttonProfil
        '
        Me.buttonProfil.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.buttonProfil.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonProfil.Location = New System.Drawing.Point(125, 120)
        Me.buttonProfil.Name = "buttonProfil"
        Me.buttonProfil.Size = New System.Drawing.Size(162, 40)
        Me.buttonProfil.TabIndex = 4
        Me.buttonProfil.Text = "Profil erstellen"
        Me.buttonProfil.UseVisualStyleBackColor = False
        AddHandler Me.buttonProfil.Click, AddressOf Me.ButtonProfilClick
        '
        'openFileDialog1
        '
        Me.openFileDialog1.Filter = "GPX-Datei (*.gpx)|*.gpx;*.GPX|Excel-Tabelle (*.xls, *.xlsx)|*.xls;*.xlsx;*.XLS;*.XLSX"
        Me.openFileDialog1.Title = "Bitte GPX-Datei oder Excel-Tabelle wählen."
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(540, 175)
        Me.Controls.Add(Me.labelDatei)
        Me.Controls.Add(Me.textBoxDatei)
        Me.Controls.Add(Me.buttonDatei)
        Me.Controls.Add(Me.labelIntervall)
        Me.Controls.Add(Me.comboBoxIntervall)
        Me.Controls.Add(Me.labelUeberschrift)
        Me.Controls.Add(Me.textBoxUeberschrift)
        Me.Controls.Add(Me.buttonProfil)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Profil-Ersteller"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    
End Class
