''' <summary>
''' Lets the user pick a source (a single file or a folder), a destination folder, which telemetry
''' fields to show and which outputs to produce (KML, CSV, image), and keeps each choice in shared
''' settings variables. Load copies those settings into the controls. The Charge flag stops change
''' handlers from writing back while that happens. Every handler that changes a path, field or
''' output calls ButtonExportValide, so the Export button is enabled only when the whole setup is
''' usable. Clicking Export runs Export() and then each enabled output, optionally opening the
''' result, and closing the form saves all settings.
''' </summary>
Public Class FrmMain

    ''' <summary>
    ''' Stays False until the last step of Load. While it is False, the checkbox and language
    ''' handlers only refresh enabled states and do not copy control values into the settings.
    ''' Without it, setting CheckBoxExportKML at load would read CheckBoxImportPhotoKML before that
    ''' box is restored and overwrite C_ImportPhoto.
    ''' </summary>
    Private Charge As Boolean = False
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SauveToutesVariables()
    End Sub

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' InitProg runs before any of the shared settings below are read.
        InitProg()
        ' Setting the text raises TextPathSource_TextChanged. For an existing file, that handler
        ' clears SourcePath, so the folder test below then fails and a valid stored file wins over
        ' a stored folder.
        If SourceFile <> "" And IO.File.Exists(SourceFile) Then
            Me.TextPathSource.Text = SourceFile
        End If
        If SourcePath <> "" And IO.Directory.Exists(SourcePath) Then
            Me.TextPathSource.Text = SourcePath
        End If
        ' Assigning the text raises TextPathDestination_TextChanged, which stores the same
        ' existing folder back into DestinationPath.
        If IO.Directory.Exists(DestinationPath) Then
            Me.TextPathDestination.Text = DestinationPath
        End If
        ' Each assignment that changes a box raises its CheckedChanged handler. With Charge False,
        ' the handler only enables or disables the dependent controls from the stored flags.
        Me.CheckBoxExportKML.Checked = C_ExportKML
        Me.CheckBoxImportPhotoKML.Checked = C_ImportPhoto
        Me.CheckBoxExportCSV.Checked = C_ExportCSV
        Me.CheckBoxExportGraphique.Checked = C_ExportIMA

        Me.CheckBoxExportKMLAuto.Checked = C_ExportKMLAuto
        Me.CheckBoxExportCSVAuto.Checked = C_ExportCSVAuto
        Me.CheckBoxExportGraphiqueAuto.Checked = C_ExportIMAAuto

        ' A stored string that CDate cannot parse is ignored, and the picker keeps its current
        ' value. A successful assignment raises ValueChanged, which writes the string back.
        Try
            If DecalageTempsImageDate <> "" Then
                DateTimePickerDecalage.Value = CDate(DecalageTempsImageDate)
            End If
        Catch ex As Exception

        End Try
        ' The picker only holds a positive time of day, so the sign is kept by the radio buttons.
        ' Zero selects the increment button.
        If DecalageTempsImage < 0 Then
            RadioButtonDecTemps.Checked = True
        Else
            RadioButtonIncTemps.Checked = True
        End If
        ' The labels are translated before the list is filled. ButtonExportValide must follow
        ' RempliCheckedListBoxAff because it counts the checked items.
        AfficheTrad()
        RempliCheckedListBoxAff()
        ButtonExportValide()
        RempliComboBoxLangue()
        UpDateAvaible()
        Charge = True
    End Sub
    Private Sub ButtonPathSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPathSource.Click
        ' The dialog pre-selects the current source only if it is an existing file. Otherwise it
        ' starts empty.
        If IO.File.Exists(TextPathSource.Text) Then
            OpenFileDialog1.FileName = TextPathSource.Text
        Else
            OpenFileDialog1.FileName = ""
        End If
        Dim Resul As DialogResult = OpenFileDialog1.ShowDialog

        If Resul = Windows.Forms.DialogResult.OK Then
            If IO.File.Exists(OpenFileDialog1.FileName) Then
                TextPathSource.Text = OpenFileDialog1.FileName
                SourceFile = TextPathSource.Text
                SourcePath = ""
            End If
        End If
        ' The button state is rechecked even when the dialog is cancelled.
        ButtonExportValide()

    End Sub
    Private Sub ButtonExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExport.Click
        ' The button is disabled and the wait cursor shown for the whole export. The DoEvents
        ' calls let the form repaint and FInfo appear before the long-running calls block the UI
        ' thread.
        ButtonExport.Enabled = False
        Me.UseWaitCursor = True
        DoEvents()
        FInfo.Show()
        DoEvents()
        If Export() = True Then
            If C_ExportKML Then
                ' The offset in seconds comes from the picker's time of day. For example, 01:30:15
                ' gives 3600 + 1800 + 15 = 5415, which becomes -5415 when the decrement button is
                ' checked. It is computed just before CreationFichierKML, which takes no arguments
                ' and reads the shared value.
                DecalageTempsImage = ((DateTimePickerDecalage.Value.Hour * 3600) + (DateTimePickerDecalage.Value.Minute * 60) + DateTimePickerDecalage.Value.Second)
                If RadioButtonDecTemps.Checked = True Then
                    DecalageTempsImage = -DecalageTempsImage
                End If
                CreationFichierKML()
                If C_ExportKMLAuto = True Then
                    OuvreFichier(FichierKML)
                End If
            End If
            If C_ExportCSV Then
                ExportCSV(GPSTous)
                If C_ExportCSVAuto Then
                    OuvreFichier(FichierCSV)
                End If
            End If
            If C_ExportIMA Then
                ExportImage(GPSTous)
                If C_ExportIMAAuto Then
                    OuvreFichier(FichierImage)
                End If
            End If

        Else
            ' On failure, FInfo is hidden before the modal message box so it does not stay over
            ' it.
            FInfo.PictureBoxInfo.Image = Nothing
            FInfo.Hide()
            MsgBox(Trad("Problème avec le fichier GPX !"), MsgBoxStyle.Critical)
        End If
        ' This cleanup runs on both paths and restores the button and cursor even when no output
        ' was made.
        FInfo.PictureBoxInfo.Image = Nothing
        FInfo.Hide()
        Me.UseWaitCursor = False
        ButtonExport.Enabled = True
        DoEvents()
    End Sub
    Private Sub ButtonExportValide()

        ' All four conditions must hold. For example, an existing source folder, an existing
        ' destination, two checked fields and only CSV selected enable the button. Unchecking
        ' every field disables it. Or and And do not short-circuit, so every Exists call runs each
        ' time.
        ButtonExport.Enabled = ((IO.File.Exists(SourceFile) Or (IO.Directory.Exists(SourcePath)))) And IO.Directory.Exists(DestinationPath) And CheckedListBoxAff.CheckedItems.Count > 0 And (C_ExportKML Or C_ExportCSV Or C_ExportIMA)
    End Sub
    Private Sub RempliCheckedListBoxAff()
        ' Each item starts from its stored flag, so rebuilding after a language change keeps the
        ' selection. Clearing a list with a selected item raises SelectedValueChanged, whose
        ' ReleveOption would reset every flag, so it is not handled during the rebuild.
        RemoveHandler CheckedListBoxAff.SelectedValueChanged, AddressOf CheckedListBoxAff_SelectedValueChanged
        CheckedListBoxAff.Items.Clear()
        CheckedListBoxAff.Items.Add(Trad("Temps de Vol"), S_FlightTime)
        CheckedListBoxAff.Items.Add(Trad("Sat"), S_sat)
        CheckedListBoxAff.Items.Add(Trad("Elevation"), S_ele)
        CheckedListBoxAff.Items.Add(Trad("Altimetre"), S_Altimeter)
        CheckedListBoxAff.Items.Add(Trad("Vitesse Sol"), S_GroundSpeed)
        CheckedListBoxAff.Items.Add(Trad("Vitesse Verticale"), S_VerticalSpeed)
        CheckedListBoxAff.Items.Add(Trad("Vario"), S_Variometer)
        CheckedListBoxAff.Items.Add(Trad("Course"), S_Course)
        CheckedListBoxAff.Items.Add(Trad("Boussole"), S_Compass)
        CheckedListBoxAff.Items.Add(Trad("Voltage"), S_Voltage)
        CheckedListBoxAff.Items.Add(Trad("Courant"), S_Current)
        CheckedListBoxAff.Items.Add(Trad("Capacité"), S_Capacity)
        CheckedListBoxAff.Items.Add(Trad("Qualité RC"), S_RCQuality)
        CheckedListBoxAff.Items.Add(Trad("RSSI"), S_RCRSSI)
        CheckedListBoxAff.Items.Add(Trad("Tangage"), S_NickAngle)
        CheckedListBoxAff.Items.Add(Trad("Roulis"), S_RollAngle)
        CheckedListBoxAff.Items.Add(Trad("Etats NC"), S_NCFlag)
        CheckedListBoxAff.Items.Add(Trad("Cap Cible"), S_TargetBearing)
        CheckedListBoxAff.Items.Add(Trad("Distance Cible"), S_TargetDistance)
        CheckedListBoxAff.Items.Add(Trad("Joysticks RC"), S_RCSticks)
        CheckedListBoxAff.Items.Add(Trad("Joysticks GPS"), S_GPSSticks)
        ' The handler is reattached only after all items exist, so later selection changes read
        ' the full list.
        AddHandler CheckedListBoxAff.SelectedValueChanged, AddressOf CheckedListBoxAff_SelectedValueChanged

    End Sub

    ''' <summary>
    ''' KeyUp and MouseUp run after the toggle, when CheckedItems already holds the new state.
    ''' </summary>
    Private Sub CheckedListBoxAff_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CheckedListBoxAff.KeyUp
        ReleveOption()
    End Sub

    Private Sub CheckedListBoxAff_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CheckedListBoxAff.MouseUp
        ReleveOption()
    End Sub

    Private Sub CheckedListBoxAff_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedListBoxAff.SelectedValueChanged
        ReleveOption()
    End Sub
    ''' <summary>
    ''' Every flag is reset first, so any field not checked ends up False. Checked items are matched
    ''' by their translated text, so the list must be built with the same Trad keys in the current
    ''' language. If two keys translated to the same text, only the first matching Case would be
    ''' set.
    ''' </summary>
    Private Sub ReleveOption()
        S_ele = False : S_sat = False : S_Altimeter = False : S_Variometer = False
        S_Course = False : S_GroundSpeed = False : S_VerticalSpeed = False : S_FlightTime = False
        S_Voltage = False : S_Current = False : S_Capacity = False : S_RCQuality = False : S_RCRSSI = False
        S_Compass = False : S_NickAngle = False : S_RollAngle = False
        S_NCFlag = False : S_TargetBearing = False : S_TargetDistance = False : S_RCSticks = False : S_GPSSticks = False

        If CheckedListBoxAff.CheckedItems.Count <> 0 Then
            For i As Integer = 0 To CheckedListBoxAff.CheckedItems.Count - 1
                Select Case CheckedListBoxAff.CheckedItems.Item(i).ToString
                    Case Trad("Elevation") : S_ele = True
                    Case Trad("Sat") : S_sat = True
                    Case Trad("Altimetre") : S_Altimeter = True
                    Case Trad("Vario") : S_Variometer = True
                    Case Trad("Course") : S_Course = True
                    Case Trad("Vitesse Sol") : S_GroundSpeed = True
                    Case Trad("Vitesse Verticale") : S_VerticalSpeed = True
                    Case Trad("Temps de Vol") : S_FlightTime = True
                    Case Trad("Voltage") : S_Voltage = True
                    Case Trad("Courant") : S_Current = True
                    Case Trad("Capacité") : S_Capacity = True
                    Case Trad("Qualité RC") : S_RCQuality = True
                    Case Trad("RSSI") : S_RCRSSI = True
                    Case Trad("Boussole") : S_Compass = True
                    Case Trad("Tangage") : S_NickAngle = True
                    Case Trad("Roulis") : S_RollAngle = True
                    Case Trad("Etats NC") : S_NCFlag = True
                    Case Trad("Cap Cible") : S_TargetBearing = True
                    Case Trad("Distance Cible") : S_TargetDistance = True
                    Case Trad("Joysticks RC") : S_RCSticks = True
                    Case Trad("Joysticks GPS") : S_GPSSticks = True
                End Select
            Next
        End If
        ' Checking or unchecking fields can change whether at least one field is selected, which
        ' affects the Export button.
        ButtonExportValide()
    End Sub

    ''' <summary>
    ''' Both flags are read because the photo option only counts when KML export is on. The
    ''' image-folder button and the GMT offset are enabled only when both are set.
    ''' </summary>
    Private Sub CheckBoxExportKML_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportKML.CheckedChanged
        If Charge Then
            C_ExportKML = CheckBoxExportKML.Checked
            C_ImportPhoto = CheckBoxImportPhotoKML.Checked
        End If
        CheckBoxExportKMLAuto.Enabled = C_ExportKML
        CheckBoxImportPhotoKML.Enabled = C_ExportKML
        ButtonPathImagesImport.Enabled = C_ExportKML And C_ImportPhoto
        DecalageGMT.Enabled = C_ExportKML And C_ImportPhoto
        ButtonExportValide()
    End Sub

    Private Sub CheckBoxExportCSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportCSV.CheckedChanged
        If Charge Then
            C_ExportCSV = CheckBoxExportCSV.Checked
        End If
        CheckBoxExportCSVAuto.Enabled = C_ExportCSV
        ButtonExportValide()
    End Sub

    Private Sub CheckBoxExportGraphique_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportGraphique.CheckedChanged
        If Charge Then
            C_ExportIMA = CheckBoxExportGraphique.Checked
        End If
        CheckBoxExportGraphiqueAuto.Enabled = C_ExportIMA
        ButtonExportValide()
    End Sub

    ''' <summary>
    ''' The auto-open flags only decide whether OuvreFichier runs after an export, so they do not
    ''' affect the Export button.
    ''' </summary>
    Private Sub CheckBoxExportKMLAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportKMLAuto.CheckedChanged
        If Charge Then
            C_ExportKMLAuto = CheckBoxExportKMLAuto.Checked
        End If
    End Sub
    Private Sub CheckBoxExportCSVAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportCSVAuto.CheckedChanged
        If Charge Then
            C_ExportCSVAuto = CheckBoxExportCSVAuto.Checked
        End If
    End Sub
    Private Sub CheckBoxExportGraphiqueAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportGraphiqueAuto.CheckedChanged
        If Charge Then
            C_ExportIMAAuto = CheckBoxExportGraphiqueAuto.Checked
        End If
    End Sub

    Private Sub CheckBoxImportPhotoKML_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxImportPhotoKML.CheckedChanged
        If Charge Then
            C_ImportPhoto = CheckBoxImportPhotoKML.Checked
        End If
        ' This handler does not call ButtonExportValide, because the photo option is not one of
        ' the Export button's conditions.
        ButtonPathImagesImport.Enabled = C_ExportKML And C_ImportPhoto
        DecalageGMT.Enabled = C_ExportKML And C_ImportPhoto
    End Sub

    Private Sub ButtonPathDestination_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPathDestination.Click
        If IO.Directory.Exists(DestinationPath) Then
            FolderBrowserDialog1.SelectedPath = DestinationPath
        End If
        Dim Resul As DialogResult = FolderBrowserDialog1.ShowDialog

        If Resul = Windows.Forms.DialogResult.OK Then
            If IO.Directory.Exists(FolderBrowserDialog1.SelectedPath) Then
                ' Setting the text also raises TextPathDestination_TextChanged, which stores the
                ' same folder again.
                DestinationPath = FolderBrowserDialog1.SelectedPath
                TextPathDestination.Text = DestinationPath
            End If
        End If
        ButtonExportValide()
    End Sub

    ''' <summary>
    ''' Typed text is classified on every keystroke. An existing file takes precedence over a
    ''' folder, and text that is neither clears both paths, which disables Export.
    ''' </summary>
    Private Sub TextPathSource_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextPathSource.TextChanged
        If IO.File.Exists(TextPathSource.Text) Then
            SourceFile = TextPathSource.Text
            SourcePath = ""
        Else
            If IO.Directory.Exists(TextPathSource.Text) Then
                SourceFile = ""
                SourcePath = TextPathSource.Text
            Else
                SourceFile = ""
                SourcePath = ""
            End If
        End If
        ButtonExportValide()
    End Sub

    Private Sub TextPathDestination_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextPathDestination.TextChanged
        ' A path that does not exist is stored as an empty string, so the Directory.Exists test in
        ' ButtonExportValide fails.
        If IO.Directory.Exists(TextPathDestination.Text) Then
            DestinationPath = TextPathDestination.Text
        Else
            DestinationPath = ""
        End If
        ButtonExportValide()
    End Sub

    ''' <summary>
    ''' The image folder is only stored here. It is not one of the Export button's conditions.
    ''' </summary>
    Private Sub ButtonPathImagesImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPathImagesImport.Click
        If IO.Directory.Exists(SourcePathImages) Then
            FolderBrowserDialog1.SelectedPath = SourcePathImages
        End If
        Dim Resul As DialogResult = FolderBrowserDialog1.ShowDialog

        If Resul = Windows.Forms.DialogResult.OK Then
            If IO.Directory.Exists(FolderBrowserDialog1.SelectedPath) Then
                SourcePathImages = FolderBrowserDialog1.SelectedPath
            End If
        End If
    End Sub

    Private Sub DateTimePickerDecalage_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        DecalageTempsImageDate = CStr(DateTimePickerDecalage.Value)
    End Sub

    Private Sub ComboBoxLangue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxLangue.SelectedIndexChanged
        ' This handler does nothing during Load, where the language text is set from the saved
        ' setting. RempliCheckedListBoxAff rebuilds the items in the new language, and their
        ' checks come from the stored flags.
        If Charge Then
            LangueTrad = ComboBoxLangue.Text
            AfficheTrad()
            AfficheTrad()
            RempliCheckedListBoxAff()
        End If
    End Sub
    Private Sub RempliComboBoxLangue()
        ' The entry named "Dico" is left out of the language choices.
        Dim Lang As String() = TradLangDispo()
        For i As Integer = 0 To Lang.GetUpperBound(0)
            If Lang(i) <> "Dico" Then
                ComboBoxLangue.Items.Add(Lang(i))
            End If
        Next
        ' This runs while Charge is still False, so any selection change it causes does not
        ' reapply the language.
        ComboBoxLangue.Text = LangueTrad
    End Sub
    ''' <summary>
    ''' Only the labels are translated here. The field list items are translated separately in
    ''' RempliCheckedListBoxAff.
    ''' </summary>
    Private Sub AfficheTrad()
        Me.LabelPathSource.Text = Trad("Source")
        Me.ButtonPathSource.Text = Trad("Parcourir") & "..."
        Me.ButtonExport.Text = Trad("Exporter")
        Me.LabelPathDestination.Text = Trad("Destination")
        Me.ButtonPathDestination.Text = Trad("Parcourir") & "..."
        Me.DecalageGMT.Text = Trad("Décalage Photo GMT")
        Me.ButtonPathImagesImport.Text = Trad("Parcourir") & "..."
        Me.CheckBoxExportKML.Text = Trad("Export KML")
        Me.CheckBoxImportPhotoKML.Text = Trad("Insérer Photos")
        Me.CheckBoxExportKMLAuto.Text = Trad("Lance Google Earth Auto")
        Me.CheckBoxExportCSV.Text = Trad("Export CSV")
        Me.CheckBoxExportCSVAuto.Text = Trad("Ouvre CSV Auto")
        Me.CheckBoxExportGraphique.Text = Trad("Export Graphique")
        Me.CheckBoxExportGraphiqueAuto.Text = Trad("Ouvre Image auto")

    End Sub

    Private Sub DateTimePickerDecalage_ValueChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePickerDecalage.ValueChanged
        ' CStr writes the date with the current culture's format, and CDate reads it back at the
        ' next load.
        DecalageTempsImageDate = CStr(DateTimePickerDecalage.Value)
    End Sub
End Class
