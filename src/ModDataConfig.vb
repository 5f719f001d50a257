' Keeps named settings as Nom/Value string pairs in a DataSet table that is saved to Configs.XML,
' with its schema in ConfigsS.XML, under PathConfig. The table is loaded lazily: each entry point
' checks ConfigChargee and calls ChargerConfig on first use. LoadConfig and SaveConfig turn typed
' values to and from strings, and ModifConfig, AjouterConfig and RetrouveConfig handle the rows.
' Changes stay in memory until SauveConfig writes the file.
Imports System.XML
Imports System.Data
Imports System.IO
Imports System.Drawing.Color
Imports System.Drawing

Module ModDataConfig
    Private DateSauvegardeConfig As Date
    Private LesData As DataSet
    Private Const FileSTR As String = "Configs"
    Private Const ExtConf As String = ".XML"
    Private ConfigChargee As Boolean
    Private Sub ChargerConfig()
        ' The flag is set before loading because SauveConfig, called at the end of this method,
        ' checks it and would otherwise call back into ChargerConfig.
        ConfigChargee = True
        Dim dataFileConfig As String = PathConfig & "\" & FileSTR & ExtConf
        If Not Directory.Exists(PathConfig) Then
            'regarde si le rep exist
            Directory.CreateDirectory(PathConfig)
        End If
        ' On a reload, the previous DataSet is released before a new empty one replaces it.
        If LesData IsNot Nothing Then LesData.Dispose()
        LesData = New DataSet(FileSTR)
        ' Loading needs both the data file and the schema file ConfigsS.XML. If either is missing,
        ' or the schema cannot be read, an empty table is built and saved over the data file.
        If File.Exists(dataFileConfig) And File.Exists(PathConfig & "\" & FileSTR & "S" & ExtConf) Then
            ' Any read error is ignored here. The check below then rebuilds the table if the
            ' Configs table was not loaded.
            Try
                LesData.ReadXmlSchema(PathConfig & "\" & FileSTR & "S" & ExtConf)
                LesData.ReadXml(dataFileConfig)
            Catch ex As Exception
            End Try
        End If
        ' The table is created with two string columns, its schema is written, and the empty data
        ' file is saved, so the next load finds both files.
        If LesData.Tables(FileSTR) Is Nothing Then
            LesData.Tables.Add(FileSTR)
            With LesData.Tables(FileSTR)
                .Columns.Add("Nom", GetType(String))
                .Columns.Add("Value", GetType(String))
            End With

            Try
                LesData.WriteXmlSchema(PathConfig & "\" & FileSTR & "S" & ExtConf)
            Catch ex As Exception
            End Try
            SauveConfig()
        End If
        DateSauvegardeConfig = File.GetLastWriteTime(PathConfig & "\" & FileSTR & ExtConf)
    End Sub
    ''' <summary>
    ''' Writes only the rows, not the schema. If a write fails, the user sees a message box and
    ''' nothing is thrown.
    ''' </summary>
    Public Sub SauveConfig()
        If Not ConfigChargee Then ChargerConfig()
        Dim dataFileConfig As String = PathConfig & "\" & FileSTR & ExtConf
        Try
            LesData.WriteXml(dataFileConfig)
            DateSauvegardeConfig = File.GetLastWriteTime(PathConfig & "\" & FileSTR & ExtConf)
        Catch ex As Exception
            MsgBox("Impossible d'écrire le fichier de Config", MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Only the first row whose Nom matches is updated. A name not yet present is appended.
    ''' </summary>
    Private Sub ModifConfig(ByVal Nom As String, ByVal Value As String)
        If Not ConfigChargee Then ChargerConfig()
        Dim Rows() As DataRow
        Dim SelectCrit As String
        Dim Tbl As DataTable
        ' Nom goes into the filter expression as a quoted literal.
        SelectCrit = "Nom = '" & Nom & "'"
        Tbl = LesData.Tables(FileSTR)
        Rows = Tbl.Select(SelectCrit, "")
        If Rows.GetUpperBound(0) > -1 Then
            Rows(0).Item("Nom") = Nom
            Rows(0).Item("Value") = Value
        Else
            'pas encore dans la base , ajoute
            AjouterConfig(Nom, Value)
        End If

    End Sub
    Private Sub AjouterConfig(ByVal Nom As String, ByVal Value As String)
        If Not ConfigChargee Then ChargerConfig()
        Dim ARow As DataRow
        ARow = LesData.Tables(FileSTR).NewRow()
        ARow.Item("Nom") = Nom
        ARow.Item("Value") = Value
        LesData.Tables(FileSTR).Rows.Add(ARow)
    End Sub
    ''' <summary>
    ''' Returns "" when no row matches. Callers cannot tell that apart from a stored empty value.
    ''' </summary>
    Private Function RetrouveConfig(ByVal Nom As String) As String
        If Not ConfigChargee Then ChargerConfig()
        Dim Rows() As DataRow
        Dim SelectCrit As String
        Dim Tbl As DataTable
        Dim i As String = ""
        SelectCrit = "Nom = '" & Nom & "'"
        Tbl = LesData.Tables(FileSTR)
        Rows = Tbl.Select(SelectCrit, "")
        If Rows.GetUpperBound(0) > -1 Then
            i = CStr(Rows(0).Item("Value"))
        End If
        Return i
    End Function
    ''' <summary>
    ''' Variable holds the default and must not be Nothing, because its runtime type picks the case.
    ''' If the stored string is non-empty, it is converted and returned. Otherwise the default is
    ''' written to the table as a string.
    ''' </summary>
    Public Function LoadConfig(ByRef Variable As Object, ByVal Nom As String) As Object

        Dim Typo As String = Variable.GetType.ToString

        Select Case Typo
            Case "System.String"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = RetrouveConfig(Nom)
                Else
                    ModifConfig(Nom, CStr(Variable))
                End If
            ' The stored text is assigned as a String, not converted back to a DateTime.
            Case "System.DateTime"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = RetrouveConfig(Nom)
                Else
                    ModifConfig(Nom, CStr(Variable))
                End If
            Case "System.Boolean"
                If RetrouveConfig(Nom) <> "" Then
                    ' Any stored text other than exactly "True" gives False.
                    Variable = RetrouveConfig(Nom) = "True"
                Else
                    ModifConfig(Nom, Variable.ToString)
                End If
            Case "System.Double"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = CDbl2(RetrouveConfig(Nom))
                Else
                    ModifConfig(Nom, Variable.ToString)
                End If
            Case "System.Int16"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = CInt(RetrouveConfig(Nom))
                Else
                    ModifConfig(Nom, Variable.ToString)
                End If
            Case "System.Int32"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = CInt(RetrouveConfig(Nom))
                Else
                    ModifConfig(Nom, Variable.ToString)
                End If
            Case "System.Int64"
                If RetrouveConfig(Nom) <> "" Then
                    Variable = CLng(RetrouveConfig(Nom))
                Else
                    ModifConfig(Nom, Variable.ToString)
                End If
            ' Colours are stored as "R,G,B". For example, "255,128,0" splits into three parts and
            ' becomes the opaque colour FromArgb(255,128,0). Alpha is not kept.
            Case "System.Drawing.Color"
                If RetrouveConfig(Nom) <> "" Then
                    Dim strSplit As String = RetrouveConfig(Nom)
                    Dim strWords As String() = GetWords(strSplit)
                    Variable = Color.FromArgb(CInt(strWords(0)), CInt(strWords(1)), CInt(strWords(2)))
                Else
                    ModifConfig(Nom, Variable.R.ToString & "," & Variable.G.ToString & "," & Variable.B.ToString)
                End If
        End Select
        ' Types not listed above fall through, so the value is returned unchanged and nothing is
        ' stored.
        Return Variable
    End Function
    ''' <summary>
    ''' Uses the same string formats as LoadConfig, so a saved value reads back the same way. It
    ''' only updates memory until SauveConfig runs.
    ''' </summary>
    Public Sub SaveConfig(ByVal Variable As Object, ByVal Nom As String)
        Dim Typo As String = Variable.GetType.ToString
        Select Case Typo
            Case "System.Drawing.Color"
                ModifConfig(Nom, Variable.R.ToString & "," & Variable.G.ToString & "," & Variable.B.ToString)
            Case Else
                ModifConfig(Nom, Variable.ToString)
        End Select
    End Sub
    Private Function GetWords(ByVal sentence As String) As String()
        Return sentence.Split(","c)
    End Function
End Module
