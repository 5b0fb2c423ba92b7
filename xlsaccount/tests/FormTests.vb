''' <summary>
''' Drives the converter form end to end through its buttons, text boxes and panels, and checks the
''' message texts that Answer returns and the TXT that Process writes. Each test calls NewForm
''' first, which moves the working directory to a new temporary folder and optionally writes
''' config.ini there, so relative folder names such as "cabecalho" land inside it. A TXT always
''' starts with five header lines and then holds one fixed-width record per written row. Tests read
''' the records by column offsets: 5 characters of prefix, 4 of day and month, 20 of account, 5 of
''' journal, 10 of journal number, 5 of document and 10 of document number.
''' </summary>
Public Class FormTests
    <Fact>
    Public Sub StartLoadsTheSettingsAndChecksTheLicenceDate()
        ' The config holds sections in brackets and key§value lines; the blank LDATA value makes
        ' Show report an invalid licence date.
        Dim form = NewForm("[SQL]", "SQLINSTANCE§servidor,1433", "SQLDB§priempre", "SQLUSERNAME§sa", "SQLPASSWORD§frperg", "", "[LICENSE]", "LNOME§Cliente", "LDATA§", "LSERIE§ABC")
        Assert.Equal({"A data da licença não é válida!"}, Answer(Sub() form.Show()))
        ' The password box shows "secret" while the file holds a different string, so loading
        ' changes SQLPASSWORD rather than copying it.
        Assert.Equal({"servidor,1433", "priempre", "sa", "secret", "Cliente", "ABC"}, {form.TB_SQL_INSTANCE.Text, form.TB_SQL_DATABASE.Text, form.TB_SQL_USERNAME.Text, form.TB_SQL_PASSWORD.Text, form.TB_LIC_NAME.Text, form.TB_LIC_SERIAL.Text})
    End Sub

    <Fact>
    Public Sub GetModelWritesTheModelThatProcessConverts()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        ' With the folder box still empty, generating the model is refused before anything is
        ' written.
        Assert.Equal({"Tem de seleccionar uma pasta para o modelo válida!!!"}, Answer(Sub() form.B_GerarModelo.PerformClick()))

        form.TB_FolderNameTXT.Text = Environment.CurrentDirectory
        Assert.Equal({"Modelo gerado com sucesso!!!"}, Answer(Sub() form.B_GerarModelo.PerformClick()))
        Dim model = Path.Combine(Environment.CurrentDirectory, "ModelodeDados.xls")
        Using stream = File.OpenRead(model)
            Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheet("Folha1")
            Assert.Equal({"Data", "Conta", "Diário", "Nº Diário", "Documento", "Nº Documento", "Descrição", "Valor", "Natureza"}, sheet.GetRow(0).Cells.Select(Function(c) c.StringCellValue))
            Assert.Equal({"111", "2111"}, {sheet.GetRow(1).GetCell(1).StringCellValue, sheet.GetRow(2).GetCell(1).StringCellValue})
            ' LastRowNum is zero-based, so 2 means the header plus the two sample rows for
            ' accounts 111 and 2111.
            Assert.Equal(2, sheet.LastRowNum)
        End Using

        form.TB_FileNameXLS.Text = model
        Answer(Sub() form.B_Conveter.PerformClick())
        ' Skip(5) drops the five header lines, leaving only records.
        Dim records = Written(Environment.CurrentDirectory).Skip(5).ToArray()
        Dim today = Now.Day.ToString("00") & Now.Month.ToString("00")
        ' The first 29 characters are 5 of prefix, 4 of day and month, and 20 of account; the
        ' model's rows carry today's date, so that is the expected day and month.
        Assert.Equal({"NNNFL" & today & "111", "NNNFL" & today & "2111"}, records.Select(Function(r) r.Substring(0, 29).TrimEnd()))
        ' The nature flag sits at offset 127, after the 109 characters up to the description and
        ' the 18-character amount.
        Assert.Equal({"D", "C"}, records.Select(Function(r) r.Substring(127, 1)))
    End Sub

    <Fact>
    Public Sub ProcessWritesTheFirstThreeRowsWithoutALicence()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        form.TB_FileNameXLS.Text = Journal(Row(1, "212"), Row(2, "212"), Row(3, "212"), Row(4, "212"), Row(5, "212"))
        form.TB_FolderNameTXT.Text = Environment.CurrentDirectory
        ' Without a valid licence, Process warns first and still reports success.
        Assert.Equal({"A data da licença não é válida!", "Ficheiro gerado com sucesso!!!"}, Answer(Sub() form.B_Conveter.PerformClick()))

        Dim lines = Written(Environment.CurrentDirectory)
        Assert.Equal({"CBLLP09.00", "", "", "", ""}, lines.Take(5))
        ' Five rows go in but only three are written, so 5 header lines plus 3 records gives 8.
        Assert.Equal(8, lines.Length)
        ' Row's date of 5 March gives "0503", and 1234.5 is written with two decimals and
        ' right-aligned in 18 characters.
        Assert.StartsWith("NNNFL0503" & "111".PadRight(20) & "21".PadLeft(5) & "-1".PadLeft(10) & "212".PadLeft(5) & "1".PadLeft(10) & "Linha 1".PadRight(50) & "1234.50".PadLeft(18) & "D", lines(5))
        ' Offset 49 is 5+4+20+5+5+10, the start of the 10-character document number.
        Assert.Equal({"1", "2", "3"}, lines.Skip(5).Select(Function(r) r.Substring(49, 10).Trim()))
    End Sub

    <Fact>
    Public Sub ProcessTakesBlankCellsAndAHeaderOnlySheet()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        form.TB_FileNameXLS.Text = Journal()
        form.TB_FolderNameTXT.Text = Directory.CreateDirectory("cabecalho").FullName
        Assert.Equal("Ficheiro gerado com sucesso!!!", Answer(Sub() form.B_Conveter.PerformClick()).Last())
        ' A sheet with only the header still yields a TXT holding just the five header lines.
        Assert.Equal({"CBLLP09.00", "", "", "", ""}, Written("cabecalho"))

        form.TB_FileNameXLS.Text = Journal(Row(1, "212"), {Nothing, Nothing, Nothing, -1, Nothing, 2, Nothing, 10, Nothing})
        form.TB_FolderNameTXT.Text = Directory.CreateDirectory("brancos").FullName
        Assert.Equal("Ficheiro gerado com sucesso!!!", Answer(Sub() form.B_Conveter.PerformClick()).Last())
        Dim lines = Written("brancos")
        Assert.Equal(7, lines.Length)
        ' In the blank row, the missing date becomes "0101", missing texts become padding, and the
        ' missing nature becomes a space. Two records give 7 lines.
        Assert.StartsWith("NNNFL0101" & "".PadRight(20) & "".PadLeft(5) & "-1".PadLeft(10) & "".PadLeft(5) & "2".PadLeft(10) & "".PadRight(50) & "10.00".PadLeft(18) & " ", lines(6))
    End Sub

    <Fact>
    Public Sub ProcessChecksTheFileTheFolderAndTheSheet()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        ' With no XLS chosen, the last message is the file error.
        Assert.Equal("Tem de seleccionar um ficheiro XLS válido!!!", Answer(Sub() form.B_Conveter.PerformClick()).Last())

        form.TB_FileNameXLS.Text = Journal(Row(1, "212"))
        ' The folder "nada" is never created, so the TXT folder check fails.
        form.TB_FolderNameTXT.Text = Path.Combine(Environment.CurrentDirectory, "nada")
        Assert.Equal("Tem de seleccionar uma pasta para o TXT válida!!!", Answer(Sub() form.B_Conveter.PerformClick()).Last())

        form.TB_FolderNameTXT.Text = Environment.CurrentDirectory
        form.TB_Sheet.Text = "Folha2"
        Assert.Contains("Tem de seleccionar uma folha válida!!!", Answer(Sub() form.B_Conveter.PerformClick()))
        ' An unknown sheet name stops Process before any TXT is created.
        Assert.Empty(Directory.GetFiles(Environment.CurrentDirectory, "*.txt"))
    End Sub

    <Fact>
    Public Sub ParametersSavesTheSettingsThatTheNextStartReads()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        form.B_Param.PerformClick()
        ' The parameters button swaps the two panels and cancel swaps them back.
        Assert.True(form.P_Param.Visible And Not form.P_Processamento.Visible)
        form.B_CancelParam.PerformClick()
        Assert.True(form.P_Processamento.Visible And Not form.P_Param.Visible)

        form.B_Param.PerformClick()
        form.TB_SQL_INSTANCE.Text = "servidor"
        form.TB_SQL_DATABASE.Text = "priempre"
        form.TB_SQL_USERNAME.Text = "sa"
        form.TB_SQL_PASSWORD.Text = "secret1"
        form.TB_LIC_NAME.Text = "Cliente"
        form.DTP_LIC_DATE.Value = New Date(2099, 1, 31)
        form.TB_LIC_SERIAL.Text = "ABC"
        Assert.Equal({"Gravado com sucesso!"}, Answer(Sub() form.B_SaveParam.PerformClick()))
        Assert.True(form.P_Processamento.Visible)
        ' Saving writes config.ini in the working folder, and the password is stored changed
        ' rather than as typed.
        Assert.Contains("SQLPASSWORD§frperg6", File.ReadAllLines("config.ini"))

        Dim again As New xlsaccount.F_XLSAccount
        ' A new form started in the same folder reads the saved file, and its last start message
        ' rejects the licence even with a date in 2099.
        Assert.Equal("Validação de Licença: A sua licença não é válida!", Answer(Sub() again.Show()).Last())
        Assert.Equal({"servidor", "priempre", "sa", "secret1", "Cliente", "ABC"}, {again.TB_SQL_INSTANCE.Text, again.TB_SQL_DATABASE.Text, again.TB_SQL_USERNAME.Text, again.TB_SQL_PASSWORD.Text, again.TB_LIC_NAME.Text, again.TB_LIC_SERIAL.Text})
        Assert.Equal(New Date(2099, 1, 31), again.DTP_LIC_DATE.Value.Date)
    End Sub

    <Fact>
    Public Sub TheLicenceCheckRefusesWithoutWmi()
        Dim form = NewForm()
        Answer(Sub() form.Show())
        form.B_Param.PerformClick()
        ' Here the licence check button ends by reporting the licence as not validated.
        Assert.Equal("Licença não validada!", Answer(Sub() form.B_CheckLicense.PerformClick()).Last())
    End Sub
End Class
