<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.TextPathSource = New System.Windows.Forms.TextBox
        Me.LabelPathSource = New System.Windows.Forms.Label
        Me.ButtonPathSource = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ButtonExport = New System.Windows.Forms.Button
        Me.CheckBoxExportGraphiqueAuto = New System.Windows.Forms.CheckBox
        Me.CheckBoxExportCSVAuto = New System.Windows.Forms.CheckBox
        Me.CheckBoxExportKMLAuto = New System.Windows.Forms.CheckBox
        Me.CheckBoxExportGraphique = New System.Windows.Forms.CheckBox
        Me.CheckBoxExportCSV = New System.Windows.Forms.CheckBox
        Me.CheckBoxExportKML = New System.Windows.Forms.CheckBox
        Me.CheckedListBoxAff = New System.Windows.Forms.CheckedListBox
        Me.ButtonPathDestination = New System.Windows.Forms.Button
        Me.TextPathDestination = New System.Windows.Forms.TextBox
        Me.LabelPathDestination = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.CheckBoxImportPhotoKML = New System.Windows.Forms.CheckBox
        Me.ButtonPathImagesImport = New System.Windows.Forms.Button
        Me.DecalageGMT = New System.Windows.Forms.GroupBox
        Me.RadioButtonDecTemps = New System.Windows.Forms.RadioButton
        Me.RadioButtonIncTemps = New System.Windows.Forms.RadioButton
        Me.DateTimePickerDecalage = New System.Windows.Forms.DateTimePicker
        Me.ComboBoxLangue = New System.Windows.Forms.ComboBox
        Me.DecalageGMT.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextPathSource
        '
        Me.TextPathSource.Location = New System.Drawing.Point(101, 12)
        Me.TextPathSource.Name = "TextPathSource"
        Me.TextPathSource.Size = New System.Drawing.Size(247, 20)
        Me.TextPathSource.TabIndex = 34
        '
        'LabelPathSource
        '
        Me.LabelPathSource.Location = New System.Drawing.Point(11, 15)
        Me.LabelPathSource.Name = "LabelPathSource"
        Me.LabelPathSource.Size = New System.Drawing.Size(84, 13)
        Me.LabelPathSource.TabIndex = 33
        Me.LabelPathSource.Text = "Source:"
        Me.LabelPathSource.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ButtonPathSource
        '
        Me.ButtonPathSource.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonPathSource.Location = New System.Drawing.Point(354, 11)
        Me.ButtonPathSource.Name = "ButtonPathSource"
        Me.ButtonPathSource.Size = New System.Drawing.Size(102, 20)
        Me.ButtonPathSource.TabIndex = 35
        Me.ButtonPathSource.Text = "Parcourir..."
        Me.ButtonPathSource.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "GPX|*.gpx"
        '
        'ButtonExport
        '
        Me.ButtonExport.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonExport.Enabled = False
        Me.ButtonExport.Location = New System.Drawing.Point(12, 291)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(155, 51)
        Me.ButtonExport.TabIndex = 36
        Me.ButtonExport.Text = "Export"
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'CheckBoxExportGraphiqueAuto
        '
        Me.CheckBoxExportGraphiqueAuto.Enabled = False
        Me.CheckBoxExportGraphiqueAuto.Location = New System.Drawing.Point(31, 258)
        Me.CheckBoxExportGraphiqueAuto.Name = "CheckBoxExportGraphiqueAuto"
        Me.CheckBoxExportGraphiqueAuto.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportGraphiqueAuto.TabIndex = 49
        Me.CheckBoxExportGraphiqueAuto.Text = "Ouvre Image Auto"
        Me.CheckBoxExportGraphiqueAuto.UseVisualStyleBackColor = True
        '
        'CheckBoxExportCSVAuto
        '
        Me.CheckBoxExportCSVAuto.Enabled = False
        Me.CheckBoxExportCSVAuto.Location = New System.Drawing.Point(31, 201)
        Me.CheckBoxExportCSVAuto.Name = "CheckBoxExportCSVAuto"
        Me.CheckBoxExportCSVAuto.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportCSVAuto.TabIndex = 48
        Me.CheckBoxExportCSVAuto.Text = "Ouvre CSV Auto"
        Me.CheckBoxExportCSVAuto.UseVisualStyleBackColor = True
        '
        'CheckBoxExportKMLAuto
        '
        Me.CheckBoxExportKMLAuto.Enabled = False
        Me.CheckBoxExportKMLAuto.Location = New System.Drawing.Point(31, 135)
        Me.CheckBoxExportKMLAuto.Name = "CheckBoxExportKMLAuto"
        Me.CheckBoxExportKMLAuto.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportKMLAuto.TabIndex = 47
        Me.CheckBoxExportKMLAuto.Text = "Lance Google Earth auto"
        Me.CheckBoxExportKMLAuto.UseVisualStyleBackColor = True
        '
        'CheckBoxExportGraphique
        '
        Me.CheckBoxExportGraphique.Location = New System.Drawing.Point(12, 235)
        Me.CheckBoxExportGraphique.Name = "CheckBoxExportGraphique"
        Me.CheckBoxExportGraphique.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportGraphique.TabIndex = 46
        Me.CheckBoxExportGraphique.Text = "Export Graphique"
        Me.CheckBoxExportGraphique.UseVisualStyleBackColor = True
        '
        'CheckBoxExportCSV
        '
        Me.CheckBoxExportCSV.Location = New System.Drawing.Point(12, 178)
        Me.CheckBoxExportCSV.Name = "CheckBoxExportCSV"
        Me.CheckBoxExportCSV.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportCSV.TabIndex = 45
        Me.CheckBoxExportCSV.Text = "Export CSV"
        Me.CheckBoxExportCSV.UseVisualStyleBackColor = True
        '
        'CheckBoxExportKML
        '
        Me.CheckBoxExportKML.Location = New System.Drawing.Point(12, 92)
        Me.CheckBoxExportKML.Name = "CheckBoxExportKML"
        Me.CheckBoxExportKML.Size = New System.Drawing.Size(190, 17)
        Me.CheckBoxExportKML.TabIndex = 44
        Me.CheckBoxExportKML.Text = "Export KML"
        Me.CheckBoxExportKML.UseVisualStyleBackColor = True
        '
        'CheckedListBoxAff
        '
        Me.CheckedListBoxAff.CheckOnClick = True
        Me.CheckedListBoxAff.FormattingEnabled = True
        Me.CheckedListBoxAff.Location = New System.Drawing.Point(462, 11)
        Me.CheckedListBoxAff.Name = "CheckedListBoxAff"
        Me.CheckedListBoxAff.Size = New System.Drawing.Size(175, 304)
        Me.CheckedListBoxAff.TabIndex = 50
        '
        'ButtonPathDestination
        '
        Me.ButtonPathDestination.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonPathDestination.Location = New System.Drawing.Point(354, 38)
        Me.ButtonPathDestination.Name = "ButtonPathDestination"
        Me.ButtonPathDestination.Size = New System.Drawing.Size(102, 20)
        Me.ButtonPathDestination.TabIndex = 53
        Me.ButtonPathDestination.Text = "Parcourir..."
        Me.ButtonPathDestination.UseVisualStyleBackColor = True
        '
        'TextPathDestination
        '
        Me.TextPathDestination.Location = New System.Drawing.Point(101, 38)
        Me.TextPathDestination.Name = "TextPathDestination"
        Me.TextPathDestination.Size = New System.Drawing.Size(247, 20)
        Me.TextPathDestination.TabIndex = 52
        '
        'LabelPathDestination
        '
        Me.LabelPathDestination.Location = New System.Drawing.Point(11, 41)
        Me.LabelPathDestination.Name = "LabelPathDestination"
        Me.LabelPathDestination.Size = New System.Drawing.Size(84, 13)
        Me.LabelPathDestination.TabIndex = 51
        Me.LabelPathDestination.Text = "Destination"
        Me.LabelPathDestination.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CheckBoxImportPhotoKML
        '
        Me.CheckBoxImportPhotoKML.Enabled = False
        Me.CheckBoxImportPhotoKML.Location = New System.Drawing.Point(31, 112)
        Me.CheckBoxImportPhotoKML.Name = "CheckBoxImportPhotoKML"
        Me.CheckBoxImportPhotoKML.Size = New System.Drawing.Size(128, 17)
        Me.CheckBoxImportPhotoKML.TabIndex = 54
        Me.CheckBoxImportPhotoKML.Text = "Insérer Photos"
        Me.CheckBoxImportPhotoKML.UseVisualStyleBackColor = True
        '
        'ButtonPathImagesImport
        '
        Me.ButtonPathImagesImport.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonPathImagesImport.Enabled = False
        Me.ButtonPathImagesImport.Location = New System.Drawing.Point(165, 109)
        Me.ButtonPathImagesImport.Name = "ButtonPathImagesImport"
        Me.ButtonPathImagesImport.Size = New System.Drawing.Size(102, 20)
        Me.ButtonPathImagesImport.TabIndex = 55
        Me.ButtonPathImagesImport.Text = "Parcourir..."
        Me.ButtonPathImagesImport.UseVisualStyleBackColor = True
        '
        'DecalageGMT
        '
        Me.DecalageGMT.Controls.Add(Me.RadioButtonDecTemps)
        Me.DecalageGMT.Controls.Add(Me.RadioButtonIncTemps)
        Me.DecalageGMT.Controls.Add(Me.DateTimePickerDecalage)
        Me.DecalageGMT.Enabled = False
        Me.DecalageGMT.Location = New System.Drawing.Point(292, 92)
        Me.DecalageGMT.Name = "DecalageGMT"
        Me.DecalageGMT.Size = New System.Drawing.Size(155, 83)
        Me.DecalageGMT.TabIndex = 59
        Me.DecalageGMT.TabStop = False
        Me.DecalageGMT.Text = "Décalage GMT Photo"
        '
        'RadioButtonDecTemps
        '
        Me.RadioButtonDecTemps.AutoSize = True
        Me.RadioButtonDecTemps.Checked = True
        Me.RadioButtonDecTemps.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButtonDecTemps.Location = New System.Drawing.Point(19, 19)
        Me.RadioButtonDecTemps.Name = "RadioButtonDecTemps"
        Me.RadioButtonDecTemps.Size = New System.Drawing.Size(37, 24)
        Me.RadioButtonDecTemps.TabIndex = 61
        Me.RadioButtonDecTemps.TabStop = True
        Me.RadioButtonDecTemps.Text = "+"
        Me.RadioButtonDecTemps.UseVisualStyleBackColor = True
        '
        'RadioButtonIncTemps
        '
        Me.RadioButtonIncTemps.AutoSize = True
        Me.RadioButtonIncTemps.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButtonIncTemps.Location = New System.Drawing.Point(19, 49)
        Me.RadioButtonIncTemps.Name = "RadioButtonIncTemps"
        Me.RadioButtonIncTemps.Size = New System.Drawing.Size(33, 24)
        Me.RadioButtonIncTemps.TabIndex = 60
        Me.RadioButtonIncTemps.Text = "-"
        Me.RadioButtonIncTemps.UseVisualStyleBackColor = True
        '
        'DateTimePickerDecalage
        '
        Me.DateTimePickerDecalage.CustomFormat = "HH:mm"
        Me.DateTimePickerDecalage.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePickerDecalage.Location = New System.Drawing.Point(62, 32)
        Me.DateTimePickerDecalage.Name = "DateTimePickerDecalage"
        Me.DateTimePickerDecalage.ShowUpDown = True
        Me.DateTimePickerDecalage.Size = New System.Drawing.Size(76, 20)
        Me.DateTimePickerDecalage.TabIndex = 59
        Me.DateTimePickerDecalage.Value = New Date(2010, 5, 30, 2, 0, 0, 0)
        '
        'ComboBoxLangue
        '
        Me.ComboBoxLangue.FormattingEnabled = True
        Me.ComboBoxLangue.Location = New System.Drawing.Point(463, 321)
        Me.ComboBoxLangue.Name = "ComboBoxLangue"
        Me.ComboBoxLangue.Size = New System.Drawing.Size(175, 21)
        Me.ComboBoxLangue.Sorted = True
        Me.ComboBoxLangue.TabIndex = 60
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(650, 355)
        Me.Controls.Add(Me.ComboBoxLangue)
        Me.Controls.Add(Me.DecalageGMT)
        Me.Controls.Add(Me.ButtonPathImagesImport)
        Me.Controls.Add(Me.CheckBoxImportPhotoKML)
        Me.Controls.Add(Me.ButtonPathDestination)
        Me.Controls.Add(Me.TextPathDestination)
        Me.Controls.Add(Me.LabelPathDestination)
        Me.Controls.Add(Me.CheckedListBoxAff)
        Me.Controls.Add(Me.CheckBoxExportGraphiqueAuto)
        Me.Controls.Add(Me.CheckBoxExportCSVAuto)
        Me.Controls.Add(Me.CheckBoxExportKMLAuto)
        Me.Controls.Add(Me.CheckBoxExportGraphique)
        Me.Controls.Add(Me.CheckBoxExportCSV)
        Me.Controls.Add(Me.CheckBoxExportKML)
        Me.Controls.Add(Me.ButtonExport)
        Me.Controls.Add(Me.ButtonPathSource)
        Me.Controls.Add(Me.TextPathSource)
        Me.Controls.Add(Me.LabelPathSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.Text = "MKGPXExport"
        Me.DecalageGMT.ResumeLayout(False)
        Me.DecalageGMT.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextPathSource As System.Windows.Forms.TextBox
    Friend WithEvents LabelPathSource As System.Windows.Forms.Label
    Friend WithEvents ButtonPathSource As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents CheckBoxExportGraphiqueAuto As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExportCSVAuto As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExportKMLAuto As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExportGraphique As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExportCSV As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExportKML As System.Windows.Forms.CheckBox
    Friend WithEvents CheckedListBoxAff As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButtonPathDestination As System.Windows.Forms.Button
    Friend WithEvents TextPathDestination As System.Windows.Forms.TextBox
    Friend WithEvents LabelPathDestination As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CheckBoxImportPhotoKML As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonPathImagesImport As System.Windows.Forms.Button
    Friend WithEvents DecalageGMT As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonDecTemps As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonIncTemps As System.Windows.Forms.RadioButton
    Friend WithEvents DateTimePickerDecalage As System.Windows.Forms.DateTimePicker
    Friend WithEvents ComboBoxLangue As System.Windows.Forms.ComboBox

End Class
