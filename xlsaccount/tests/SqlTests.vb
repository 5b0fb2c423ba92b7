Public Class SqlTests
    Implements IClassFixture(Of SqlServerStandIn)
    Private ReadOnly instance As String

    Public Sub New(server As SqlServerStandIn)
        instance = server.Instance
    End Sub

    ''' <summary>
    ''' The other SQL tests rely on these fields, because the company list and the counter are read
    ''' with them.
    ''' </summary>
    Private Function Connected() As xlsaccount.F_XLSAccount
        Dim form = NewForm()
        Answer(Sub() form.Show())
        form.TB_SQL_INSTANCE.Text = instance
        form.TB_SQL_DATABASE.Text = "priempre"
        form.TB_SQL_USERNAME.Text = "sa"
        form.TB_SQL_PASSWORD.Text = "secret"
        Return form
    End Function

    <Fact>
    Public Sub CheckSqlConnectsOrShowsTheClientsError()
        Dim form = Connected()
        form.B_Param.PerformClick()
        Assert.Equal({"Validação da ligação ao sql com sucesso!"}, Answer(Sub() form.B_CheckSql.PerformClick()))

        ' Nothing listens on port 1, so the check shows the SQL client's own error text after the
        ' fixed prefix.
        form.TB_SQL_INSTANCE.Text = "127.0.0.1,1"
        Dim texts = Answer(Sub() form.B_CheckSql.PerformClick())
        Assert.StartsWith("Falha na validação da ligação ao sql com o erro:" & vbCrLf & "Snix_Connect", texts.Single())
    End Sub

    <Fact>
    Public Sub RecalcularNumeradorLoadsTheCompanies()
        Dim form = Connected()
        ' Ticking the box loads the companies without any message, enables the list and selects
        ' the first one.
        Assert.Empty(Answer(Sub() form.CB_RecalculaNumerador.Checked = True))
        Assert.Equal({"DEMO § Empresa de Demonstração", "TESTE § Empresa de Testes"}, form.CB_Empresas.Items.Cast(Of String))
        Assert.True(form.CB_Empresas.Enabled)
        Assert.Equal(0, form.CB_Empresas.SelectedIndex)

        ' Unticking the box clears the list and disables it again.
        form.CB_RecalculaNumerador.Checked = False
        Assert.Empty(form.CB_Empresas.Items)
        Assert.False(form.CB_Empresas.Enabled)
    End Sub

    <Fact>
    Public Sub ProcessRenumbersFromTheErpCounter()
        Dim form = Connected()
        Answer(Sub() form.CB_RecalculaNumerador.Checked = True)
        form.TB_FileNameXLS.Text = Journal(Row(1, "212"), Row(2, "212"))
        form.TB_FolderNameTXT.Text = Directory.CreateDirectory("com").FullName
        Answer(Sub() form.B_Conveter.PerformClick())
        ' For company DEMO and document 212, rows 1 and 2 are renumbered from the ERP counter as
        ' 58 and 59.
        Assert.Equal({"58", "59"}, Written("com").Skip(5).Select(Function(r) r.Substring(49, 10).Trim()))

        form.TB_FileNameXLS.Text = Journal(Row(5, "999"), Row(6, "999"))
        form.TB_FolderNameTXT.Text = Directory.CreateDirectory("sem").FullName
        ' With document 999 unknown, Process warns and numbers the rows from 1 instead of keeping
        ' 5 and 6.
        Assert.Contains(" Não encontrei o documento definido!!!", Answer(Sub() form.B_Conveter.PerformClick()))
        Assert.Equal({"1", "2"}, Written("sem").Skip(5).Select(Function(r) r.Substring(49, 10).Trim()))

        ' Company TESTE makes loading the counter fail: the error is the second message, there is
        ' no success message, and the TXT holds only its header.
        form.CB_Empresas.SelectedIndex = 1
        form.TB_FolderNameTXT.Text = Directory.CreateDirectory("falha").FullName
        Dim texts = Answer(Sub() form.B_Conveter.PerformClick())
        Assert.StartsWith(" **** ERRO: ao carregar o proximo numero do documento no ERP **** - ", texts(1))
        Assert.DoesNotContain("Ficheiro gerado com sucesso!!!", texts)
        Assert.Empty(Written("falha").Skip(5))
    End Sub
End Class
