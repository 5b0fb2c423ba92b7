' Converts a worksheet of accounting entries into a fixed-width text file with one record per data
' row, and manages the settings behind that conversion. The Load handler fills the parameter text
' boxes from config.ini, builds the SQL connection string from them and checks the license. The
' convert button then reads the chosen sheet through the form's Excel instance, writes a header
' and one padded line per row, and stops after three data rows unless the license validates. With
' renumbering checked, a query for the selected company gives an offset that shifts every row's
' document number. A model workbook with the nine expected columns can also be generated.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient

Public Class F_XLSAccount
    ''' <summary>
    ''' One Excel instance serves the whole form; it quits and is released when the form closes.
    ''' </summary>
    Public xlApp As New Excel.ApplicationClass
    ''' <summary>
    ''' Shared helper, used here to read config.ini keys, show messages tagged "E", "I" or "A",
    ''' validate the license and pass the SQL password through rot13.
    ''' </summary>
    Public Common As New Common.Funcoes
    ''' <summary>
    ''' Captured once when the form is built. Config reads pass this path, but the existence check
    ''' in CarregaParametros and the file written by GravaParametros use the current directory at
    ''' call time.
    ''' </summary>
    Public app_path As String = System.Environment.CurrentDirectory
    ''' <summary>
    ''' Starts empty and is filled by loadconnstrsql. Before opening, checksql,
    ''' daproximonumerodocumento and carregalistadeempresas each replace Connection with a new
    ''' SqlConnection built from this string.
    ''' </summary>
    Public ConnectionString As String = ""
    Public Connection As New SqlConnection(ConnectionString)
    ''' <summary>
    ''' Each precondition is checked in nesting order: license, workbook file, output folder, sheet
    ''' name, then sheet existence. Any exception raised inside, including one rethrown from the
    ''' database lookup, ends in the single error message of the outer handler.
    ''' </summary>
    Private Sub B_Conveter_Click(sender As Object, e As EventArgs) Handles B_Conveter.Click
        Try
            ' Stays False unless the license date parses, is not past, and IsValidLicense accepts
            ' the stored serial, date and name. An expired or unreadable date only shows a
            ' message, and conversion continues in limited mode.
            Dim Passou_Num_Limite As Boolean = False
            If IsDate(Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path)) Then
                If Date.Today.Date <= CDate(Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path)) Then
                    Passou_Num_Limite = Common.IsValidLicense(Common.LoadParameters("LSERIE", "", "\", "config.ini", False, app_path), Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path), Common.LoadParameters("LNOME", "", "\", "config.ini", False, app_path), "XlsAccount")
                Else
                    Common.Messages("A sua licença está expirada!", "E")
                End If
            Else
                Common.Messages("A data da licença não é válida!", "E")
            End If

            ' These values are the same on every record. Fields that have no sheet column keep
            ' their defaults, and empty ones become pure padding in the line.
            Dim TipoLancamento = "N"
            Dim ExecutadoAuto = "N"
            Dim PermitirAcertos = "N"
            Dim TipoDoc = "F"
            Dim TipoMov = "L"
            ' Replaced by column 1 of each row before it is used in a record.
            Dim DataDoc As Date = Now

            Dim Conta = ""
            Dim Diario = ""
            Dim NumDiario As Integer = -1
            Dim Documento = ""
            Dim NumDoc As Integer = -1
            Dim Descricao = ""
            Dim cdecValor = 0.0
            Dim cstrNatureza = ""
            Dim cstrIdMovLC = ""
            Dim CodPostalDest = ""
            Dim CodEmbarqDest = ""
            Dim PortoEspecifDest = ""
            Dim CentroCustos = ""
            Dim LocalDestino = ""
            Dim Rubrica = ""
            Dim VA_ISN = "N"
            Dim Controlo = "N"
            Dim Cabimento = ""
            Dim Sigla = ""
            Dim SubNum = ""
            Dim TipoPeriodo = ""
            Dim PeriodoSaProc = ""
            Dim Moeda = "EUR"
            Dim Cambio = "1"
            Dim CambioBase = "1"
            Dim CambioAlternativo = "1"
            Dim Arredondamento = "0"
            Dim MovReflexo = "N"
            Dim cNumDocPF = ""
            Dim cNumDocInterno = ""
            Dim cLoadDssCategoria = ""
            Dim cclpLocal = ""
            Dim cLoadDssIdDoc = ""
            Dim cLoadDssDesc = ""
            Dim cLoadFileName = ""
            Dim cLoadDssFatGlobal = "N"
            Dim cLoadDssCtaPassagem = ""
            Dim cLoadDssNTran = ""
            Dim cLoadDssCtaDocFin = ""
            Dim cLoadDssTipoFaseDim = ""
            Dim cLoadDssCodFaseDim = ""
            Dim cLoadDssNumDocExt = ""
            Dim cLoadDssCodFuncDim = ""
            Dim cLoadDssValor = ""
            Dim cLoadDssRefInt = ""
            Dim cLoadDssObs = ""
            Dim cLoadDssRgsIva = ""
            Dim cLoadDssCodMBEC = ""
            Dim cLoadDssCodPO = ""
            Dim cLoadDssExemploFin = ""
            Dim cLoadDssRefLD = ""
            Dim cLoadDssPisoIC = ""
            Dim cLoadDssTipoDocFin = ""
            Dim cLoadDssLabIdoc = "EUR"
            Dim cLoadDssNumDocFin = ""
            Dim cLoadDssDataDocFin = ""
            Dim cPeriodoImputPF = ""
            Dim cDataFactPF = ""
            Dim cLoadDssNIFEntidade = ""
            Dim cLoadDssNomeEntidade = ""
            Dim cLoadDssPais = "PT"
            Dim cLoadDssMorada = ""
            Dim cLoadDssCodPostal = ""
            Dim cLoadDssCentroGestao = ""
            Dim cLoadDssValorA = ""
            Dim cLoadDssValorB = ""
            Dim cLoadDssPais2 = ""
            Dim cLoadDssNIF2 = ""
            Dim cLoadDssNome2 = ""
            Dim cLoadDssPais3 = ""
            Dim cLoadDssNIF3 = ""
            Dim cLoadDssNome3 = ""
            Dim cLoadDssTabIndice = "PT"
            Dim cLoadDssSubindice = "0"
            Dim cLoadDssReservado = ""
            Dim cLoadDssExtra = ""
            Dim cLinha = ""

            ' pt-PT normally uses a comma as the decimal separator. Forcing "." makes amounts come
            ' out as 100.00 whatever the machine's regional settings are.
            Dim binFormatoDecNum As NumberFormatInfo = New CultureInfo("pt-PT", False).NumberFormat
            binFormatoDecNum.NumberDecimalSeparator = "."

            Dim xlBook As Excel.WorkbookClass
            Dim xlSheet, xlRange As Object

            If File.Exists(TB_FileNameXLS.Text) Then
                If Directory.Exists(TB_FolderNameTXT.Text) Then
                    ' Keeps the dialog pointing at the workbook that was actually converted.
                    OFD.FileName = TB_FileNameXLS.Text
                    If TB_Sheet.Text.Length > 0 Then
                        ' The workbook lives in the shared xlApp and must be closed on every path.
                        ' The normal path closes it after the sheet check; the inner Catch closes
                        ' it before rethrowing.
                        xlBook = xlApp.Workbooks.Open(OFD.FileName)
                        Dim ShtExists As Boolean = False
                        ' ShtExists ends True only when some sheet's name equals the typed name
                        ' exactly.
                        For Each sht In xlBook.Sheets
                            If sht.Name = TB_Sheet.Text Then
                                ShtExists = True
                                Exit For
                            Else
                                ShtExists = False
                            End If
                        Next
                        If ShtExists Then
                            xlSheet = xlBook.Worksheets(TB_Sheet.Text)
                            ' Row and column counts come from the used range. Cells(i, j) are
                            ' relative to its top-left cell, so if the data doesn't start at A1,
                            ' row 1 and column 1 here are not sheet row 1 and column A.
                            xlRange = xlSheet.UsedRange()
                            ' False means no byte-order mark is written, so the file begins
                            ' directly with the header text.
                            Dim enc As New System.Text.UTF8Encoding(False)
                            Dim file As StreamWriter
                            ' The name is a timestamp down to the second, and append is False, so
                            ' two runs within the same second overwrite the same file.
                            file = My.Computer.FileSystem.OpenTextFileWriter(TB_FolderNameTXT.Text & "\" & Now.ToString("yyyyMMdd_HHmmss") & ".txt", False, enc)
                            Try
                                ' One header line and four empty lines come before the records.
                                file.WriteLine("CBLLP09.00")
                                file.WriteLine("")
                                file.WriteLine("")
                                file.WriteLine("")
                                file.WriteLine("")
                                ' Stays 0 unless renumbering is active. Once set on the first data
                                ' row, it is added unchanged to every row.
                                Dim newnumerador As Integer = 0
                                For i = 1 To xlRange.Rows.Count()
                                    ' Unlicensed example: only i = 1 to 4 pass, and row 1 is
                                    ' skipped, so at most rows 2, 3 and 4 become records. Later
                                    ' rows are still looped over but write nothing.
                                    If Passou_Num_Limite Or (Not Passou_Num_Limite And i <= 4) Then
                                        ' Row 1 holds the headers written by the model sheet and is
                                        ' skipped, so the offset check at i = 2 runs on the first data
                                        ' row.
                                        If i = 1 Then
                                            Continue For
                                        End If
                                        ' Columns past the ninth fall through the Select Case and
                                        ' are ignored.
                                        For j = 1 To xlRange.Columns.Count()
                                            Dim celula As Excel.Range = xlRange.Cells(i, j)
                                            Select Case j
                                                Case 1
                                                    ' A date fills four DDMMYYYY strings plus the year
                                                    ' (PeriodoSaProc) and month (SubNum); day 5 pads to
                                                    ' "05". A non-date sets DataDoc to the Date default,
                                                    ' and these strings keep whatever the previous row
                                                    ' set.
                                                    If IsDate(celula.Value) Then
                                                        DataDoc = celula.Value
                                                        cclpLocal = DataDoc.Day.ToString.PadLeft(2, "0") & DataDoc.Month.ToString.PadLeft(2, "0") & DataDoc.Year.ToString.PadLeft(4, "0")
                                                        cLoadDssDataDocFin = DataDoc.Day.ToString.PadLeft(2, "0") & DataDoc.Month.ToString.PadLeft(2, "0") & DataDoc.Year.ToString.PadLeft(4, "0")
                                                        cPeriodoImputPF = DataDoc.Day.ToString.PadLeft(2, "0") & DataDoc.Month.ToString.PadLeft(2, "0") & DataDoc.Year.ToString.PadLeft(4, "0")
                                                        cDataFactPF = DataDoc.Day.ToString.PadLeft(2, "0") & DataDoc.Month.ToString.PadLeft(2, "0") & DataDoc.Year.ToString.PadLeft(4, "0")
                                                        PeriodoSaProc = DataDoc.Year.ToString.PadLeft(4, "0")
                                                        SubNum = DataDoc.Month.ToString.PadLeft(2, "0")
                                                    Else
                                                        DataDoc = Nothing
                                                    End If
                                                Case 2
                                                    ' An empty cell becomes an empty string. A numeric
                                                    ' cell such as 111 is turned into the text "111"
                                                    ' when assigned to this String variable.
                                                    Conta = If(celula.Value, "")
                                                Case 3
                                                    Diario = If(celula.Value, "")
                                                Case 4
                                                    ' CInt of an empty cell gives 0. Non-numeric text
                                                    ' throws, which ends the whole conversion through
                                                    ' the outer handler.
                                                    NumDiario = CInt(celula.Value)
                                                Case 5
                                                    Documento = If(celula.Value, "")
                                                Case 6
                                                    NumDoc = CInt(celula.Value)
                                                Case 7
                                                    Descricao = If(celula.Value, "")
                                                Case 8
                                                    ' Same conversion rule as the integer columns: an
                                                    ' empty cell gives 0 and non-numeric text aborts the
                                                    ' run.
                                                    cdecValor = CDbl(celula.Value)
                                                Case 9
                                                    cstrNatureza = If(celula.Value, "")
                                            End Select
                                        Next
                                        ' The offset is computed only from the first data row, so
                                        ' later rows keep their relative spacing. Example:
                                        ' numerador 57 and a first NumDoc of 1 give 57 - 1 + 1 =
                                        ' 57, so documents 1, 1, 2 are written as 58, 58, 59.
                                        If i = 2 And IsNumeric(NumDoc) And CB_RecalculaNumerador.Checked Then
                                            ' List items have the form "codigo § idnome".
                                            ' Splitting on "§" leaves the code with a trailing
                                            ' space, which daproximonumerodocumento trims.
                                            Dim cParam As Array = CB_Empresas.SelectedItem.Split("§")
                                            newnumerador = daproximonumerodocumento(cParam(0), PeriodoSaProc, Documento) - NumDoc + 1
                                        End If
                                        NumDoc = NumDoc + newnumerador

                                        ' The record is fixed-width: PadRight left-aligns a field
                                        ' and PadLeft right-aligns it. Neither truncates, so a
                                        ' value longer than its width lengthens the line and
                                        ' shifts every later field.
                                        cLinha = TipoLancamento.PadRight(1)
                                        cLinha &= ExecutadoAuto.PadRight(1)
                                        cLinha &= PermitirAcertos.PadRight(1)
                                        cLinha &= TipoDoc.PadRight(1)
                                        cLinha &= TipoMov.PadRight(1)
                                        ' Day and month are zero-padded to two digits each; the
                                        ' year goes in its own field further along.
                                        cLinha &= DataDoc.Day.ToString.PadLeft(2, "0")
                                        cLinha &= DataDoc.Month.ToString.PadLeft(2, "0")
                                        cLinha &= Conta.PadRight(20)
                                        cLinha &= Diario.PadLeft(5)
                                        cLinha &= NumDiario.ToString.PadLeft(10)
                                        cLinha &= Documento.PadLeft(5)
                                        cLinha &= NumDoc.ToString.PadLeft(10)
                                        cLinha &= Descricao.PadRight(50)
                                        ' Example: 100 is formatted as "100.00" and gets twelve
                                        ' leading spaces to fill 18 characters.
                                        cLinha &= cdecValor.ToString("0.00", binFormatoDecNum).PadLeft(18)
                                        cLinha &= cstrNatureza.PadRight(1)
                                        cLinha &= cstrIdMovLC.PadRight(12)
                                        cLinha &= CodPostalDest.PadRight(1)
                                        cLinha &= CodEmbarqDest.PadRight(10)
                                        cLinha &= PortoEspecifDest.PadRight(20)
                                        cLinha &= CentroCustos.PadRight(5)
                                        cLinha &= LocalDestino.PadRight(15)
                                        cLinha &= Rubrica.PadLeft(9)
                                        cLinha &= VA_ISN.PadRight(1)
                                        cLinha &= Controlo.PadRight(1)
                                        cLinha &= Cabimento.PadLeft(15)
                                        cLinha &= Sigla.PadRight(1)
                                        ' SubNum holds the two-digit month taken from column 1.
                                        cLinha &= SubNum.PadLeft(2)
                                        cLinha &= TipoPeriodo.PadRight(1)
                                        cLinha &= DataDoc.Year.ToString.PadLeft(4)
                                        cLinha &= Moeda.PadLeft(3)
                                        cLinha &= Cambio.PadLeft(18)
                                        cLinha &= CambioBase.PadLeft(18)
                                        cLinha &= CambioAlternativo.PadLeft(18)
                                        cLinha &= Arredondamento.PadRight(1)
                                        cLinha &= MovReflexo.PadRight(1)
                                        cLinha &= cNumDocPF.PadLeft(10)
                                        cLinha &= cNumDocInterno.PadLeft(7)
                                        cLinha &= cLoadDssCategoria.PadLeft(3)
                                        ' cclpLocal and the three date fields below are the
                                        ' DDMMYYYY strings built from column 1.
                                        cLinha &= cclpLocal.PadLeft(8)
                                        cLinha &= cLoadDssIdDoc.PadLeft(20)
                                        cLinha &= cLoadDssDesc.PadLeft(50)
                                        cLinha &= cLoadFileName.PadLeft(35)
                                        cLinha &= cLoadDssFatGlobal.PadRight(1)
                                        cLinha &= cLoadDssCtaPassagem.PadLeft(5)
                                        cLinha &= cLoadDssNTran.PadRight(1)
                                        cLinha &= cLoadDssCtaDocFin.PadLeft(5)
                                        cLinha &= cLoadDssTipoFaseDim.PadLeft(2)
                                        cLinha &= cLoadDssCodFaseDim.PadLeft(2)
                                        cLinha &= cLoadDssNumDocExt.PadLeft(20)
                                        cLinha &= cLoadDssCodFuncDim.PadLeft(15)
                                        cLinha &= cLoadDssValor.PadLeft(18)
                                        cLinha &= cLoadDssRefInt.PadLeft(40)
                                        cLinha &= cLoadDssObs.PadLeft(100)
                                        cLinha &= cLoadDssRgsIva.PadLeft(5)
                                        cLinha &= cLoadDssCodMBEC.PadLeft(30)
                                        cLinha &= cLoadDssCodPO.PadLeft(3)
                                        cLinha &= cLoadDssExemploFin.PadLeft(5)
                                        cLinha &= cLoadDssRefLD.PadLeft(18)
                                        cLinha &= cLoadDssPisoIC.PadLeft(18)
                                        cLinha &= cLoadDssTipoDocFin.PadLeft(18)
                                        cLinha &= cLoadDssLabIdoc.PadLeft(3)
                                        cLinha &= cLoadDssNumDocFin.PadLeft(1)
                                        cLinha &= cLoadDssDataDocFin.PadLeft(8)
                                        cLinha &= cPeriodoImputPF.PadLeft(8)
                                        cLinha &= cDataFactPF.PadLeft(8)
                                        cLinha &= cLoadDssNIFEntidade.PadLeft(20)
                                        cLinha &= cLoadDssNomeEntidade.PadLeft(50)
                                        cLinha &= cLoadDssPais.PadLeft(2)
                                        cLinha &= cLoadDssMorada.PadLeft(60)
                                        cLinha &= cLoadDssCodPostal.PadLeft(6)
                                        cLinha &= cLoadDssCentroGestao.PadLeft(5)
                                        cLinha &= cLoadDssValorA.PadLeft(11)
                                        cLinha &= cLoadDssValorB.PadLeft(11)
                                        cLinha &= cLoadDssPais2.PadLeft(2)
                                        cLinha &= cLoadDssNIF2.PadLeft(20)
                                        cLinha &= cLoadDssNome2.PadLeft(50)
                                        cLinha &= cLoadDssPais3.PadLeft(2)
                                        cLinha &= cLoadDssNIF3.PadLeft(20)
                                        cLinha &= cLoadDssNome3.PadLeft(50)
                                        cLinha &= cLoadDssTabIndice.PadLeft(2)
                                        cLinha &= cLoadDssSubindice.PadLeft(1)
                                        cLinha &= cLoadDssReservado.PadLeft(16)
                                        ' Exactly one line is written per data row that passes the
                                        ' row-limit check.
                                        file.WriteLine(cLinha)
                                    End If
                                Next
                            Catch
                                ' The workbook is closed before rethrowing so the outer handler
                                ' can report the error without leaving it open. The writer is
                                ' closed in Finally on both paths.
                                xlBook.Close()
                                Throw
                            Finally
                                file.Close()
                            End Try
                            ' COM references are released once they are no longer needed; the
                            ' Excel process itself ends when the form closes.
                            releaseObject(xlSheet)
                            Common.Messages("Ficheiro gerado com sucesso!!!", "I")
                        Else
                            Common.Messages("Tem de seleccionar uma folha válida!!!", "I")
                        End If
                        ' This runs whether or not the sheet was found, so a mistyped sheet name
                        ' still closes the workbook.
                        xlBook.Close()
                        releaseObject(xlBook)
                    Else
                        Common.Messages("Tem de seleccionar uma folha válida!!!", "I")
                    End If
                Else
                    Common.Messages("Tem de seleccionar uma pasta para o TXT válida!!!", "I")
                End If
            Else
                Common.Messages("Tem de seleccionar um ficheiro XLS válido!!!", "I")
            End If

        Catch ex As Exception
            Common.Messages("Opsss, surgiu o erro: " & ex.Message & "!!!", "E")
        End Try
    End Sub


    ''' <summary>
    ''' Puts both patterns in the dialog's name box before it opens. Only an OK result changes the
    ''' chosen path.
    ''' </summary>
    Private Sub B_FileXLS_Click(sender As Object, e As EventArgs) Handles B_FileXLS.Click
        Try
            OFD.FileName = "*.xlsx; *.xls"
            If OFD.ShowDialog() = DialogResult.OK Then
                TB_FileNameXLS.Text = OFD.FileName
            End If
        Catch ex As Exception
            Common.Messages("Opsss, surgiu o erro: " & ex.Message & "!!!", "E")
        End Try
    End Sub

    Private Sub B_FileTXT_Click(sender As Object, e As EventArgs) Handles B_FileTXT.Click
        Try
            If FBD.ShowDialog() = DialogResult.OK Then
                TB_FolderNameTXT.Text = FBD.SelectedPath
            End If
        Catch ex As Exception
            Common.Messages("Opsss, surgiu o erro: " & ex.Message & "!!!", "E")
        End Try
    End Sub

    ''' <summary>
    ''' The model goes into the TXT folder, so that folder must exist first.
    ''' </summary>
    Private Sub B_GerarModelo_Click(sender As Object, e As EventArgs) Handles B_GerarModelo.Click
        Try
            If Directory.Exists(TB_FolderNameTXT.Text) Then
                Dim xlBook As Excel.Workbook
                Dim xlSheet As Excel.Worksheet
                Dim m As Object = Reflection.Missing.Value

                xlBook = xlApp.Workbooks.Add(m)
                ' "Folha1" is the default first sheet name in a Portuguese-language Excel. With
                ' another default, this lookup throws and the handler's message is shown.
                xlSheet = xlBook.Sheets("Folha1")

                ' Header order matches columns 1 to 9 as read by the conversion, which skips this
                ' row.
                xlSheet.Cells(1, 1) = "Data"
                xlSheet.Cells(1, 2) = "Conta"
                xlSheet.Cells(1, 3) = "Diário"
                xlSheet.Cells(1, 4) = "Nº Diário"
                xlSheet.Cells(1, 5) = "Documento"
                xlSheet.Cells(1, 6) = "Nº Documento"
                xlSheet.Cells(1, 7) = "Descrição"
                xlSheet.Cells(1, 8) = "Valor"
                xlSheet.Cells(1, 9) = "Natureza"
                ' The two sample rows share journal, document and amount but have natures D and C,
                ' so they offset each other. Values are written as text.
                xlSheet.Cells(2, 1) = Now.ToShortDateString()
                xlSheet.Cells(2, 2) = "111"
                xlSheet.Cells(2, 3) = "21"
                xlSheet.Cells(2, 4) = "-1"
                xlSheet.Cells(2, 5) = "212"
                xlSheet.Cells(2, 6) = "1"
                xlSheet.Cells(2, 7) = "Caixa A Recebimento"
                xlSheet.Cells(2, 8) = "100"
                xlSheet.Cells(2, 9) = "D"
                xlSheet.Cells(3, 1) = Now.ToShortDateString()
                xlSheet.Cells(3, 2) = "2111"
                xlSheet.Cells(3, 3) = "21"
                xlSheet.Cells(3, 4) = "-1"
                xlSheet.Cells(3, 5) = "212"
                xlSheet.Cells(3, 6) = "1"
                xlSheet.Cells(3, 7) = "Caixa A Recebimento"
                xlSheet.Cells(3, 8) = "100"
                xlSheet.Cells(3, 9) = "C"

                ' Saved in the older binary .xls format, with exclusive access, under a fixed name
                ' in the chosen folder.
                xlBook.SaveAs(TB_FolderNameTXT.Text & "\ModelodeDados.xls", Excel.XlFileFormat.xlWorkbookNormal, m, m, m, m, Excel.XlSaveAsAccessMode.xlExclusive, m, m, m, m, m)
                xlBook.Close(True, m, m)
                releaseObject(xlSheet)
                releaseObject(xlBook)
                Common.Messages("Modelo gerado com sucesso!!!", "I")
            Else
                Common.Messages("Tem de seleccionar uma pasta para o modelo válida!!!", "I")
            End If
        Catch ex As Exception
            Common.Messages("Opsss, surgiu o erro: " & ex.Message & "!!!", "E")
        End Try
    End Sub

    ''' <summary>
    ''' Releases a COM wrapper and then forces a garbage collection. Because Finally always runs,
    ''' the collection happens even when ReleaseComObject throws.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Built from the current text boxes, so edits take effect only after this runs again; checksql
    ''' re-runs it. daproximonumerodocumento and carregalistadeempresas use whatever string was
    ''' built last.
    ''' </summary>
    Private Sub loadconnstrsql()
        ConnectionString = "Data Source=" & TB_SQL_INSTANCE.Text & ";Initial Catalog=" & TB_SQL_DATABASE.Text & ";Persist Security Info=True;User ID=" & TB_SQL_USERNAME.Text & ";Password=" & TB_SQL_PASSWORD.Text
    End Sub

    ''' <summary>
    ''' Parameters must reach the text boxes before the connection string is built from them. The
    ''' license checks that follow only show messages and don't block the form.
    ''' </summary>
    Private Sub F_XLSAccount_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            CarregaParametros()
            loadconnstrsql()
            If IsDate(Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path)) Then
                If Date.Today.Date <= CDate(Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path)) Then
                    If Common.IsValidLicense(Common.LoadParameters("LSERIE", "", "\", "config.ini", False, app_path), Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path), Common.LoadParameters("LNOME", "", "\", "config.ini", False, app_path), "XlsAccount") Then
                        If xlApp Is Nothing Then
                            Common.Messages("Não encontrei o Excel instalado!!!", "I")
                            Exit Sub
                        End If
                    Else
                        Common.Messages("Validação de Licença: A sua licença não é válida!", "E")
                    End If
                Else
                    Common.Messages("A sua licença está expirada!", "E")
                End If
            Else
                Common.Messages("A data da licença não é válida!", "E")
            End If
        Catch ex As Exception
            Common.Messages("Opsss, surgiu o erro: " & ex.Message & "!!!", "E")
        End Try
    End Sub

    ''' <summary>
    ''' The single Excel instance is quit and released here, after every workbook opened through it
    ''' has been closed.
    ''' </summary>
    Private Sub F_XLSAccount_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        xlApp.Quit()
        releaseObject(xlApp)
    End Sub
    ''' <summary>
    ''' Does nothing when config.ini is missing. The stored password goes through Common.rot13 on
    ''' reading, the same call GravaParametros applies on writing.
    ''' </summary>
    Public Sub CarregaParametros()
        If File.Exists(System.Environment.CurrentDirectory & "\config.ini") Then
            TB_SQL_INSTANCE.Text = Common.LoadParameters("SQLINSTANCE", "", "\", "config.ini", False, app_path)
            TB_SQL_DATABASE.Text = Common.LoadParameters("SQLDB", "", "\", "config.ini", False, app_path)
            TB_SQL_USERNAME.Text = Common.LoadParameters("SQLUSERNAME", "", "\", "config.ini", False, app_path)
            TB_SQL_PASSWORD.Text = Common.rot13(Common.LoadParameters("SQLPASSWORD", "", "\", "config.ini", False, app_path))
            TB_LIC_NAME.Text = Common.LoadParameters("LNOME", "", "\", "config.ini", False, app_path)
            DTP_LIC_DATE.Text = Common.LoadParameters("LDATA", "", "\", "config.ini", False, app_path)
            TB_LIC_SERIAL.Text = Common.LoadParameters("LSERIE", "", "\", "config.ini", False, app_path)
        End If
    End Sub
    ''' <summary>
    ''' Overwrites config.ini in the current directory with "key§value" lines under [SQL] and
    ''' [LICENSE] sections, the keys that CarregaParametros reads back.
    ''' </summary>
    Public Sub GravaParametros()
        ' config.ini
        Dim ConfFile As StreamWriter
        ConfFile = My.Computer.FileSystem.OpenTextFileWriter("config.ini", False)
        ConfFile.WriteLine("[SQL]")
        ConfFile.WriteLine("SQLINSTANCE§" & TB_SQL_INSTANCE.Text)
        ConfFile.WriteLine("SQLDB§" & TB_SQL_DATABASE.Text)
        ConfFile.WriteLine("SQLUSERNAME§" & TB_SQL_USERNAME.Text)
        ConfFile.WriteLine("SQLPASSWORD§" & Common.rot13(TB_SQL_PASSWORD.Text))
        ConfFile.WriteLine("")
        ConfFile.WriteLine("[LICENSE]")
        ConfFile.WriteLine("LNOME§" & TB_LIC_NAME.Text)
        ConfFile.WriteLine("LDATA§" & DTP_LIC_DATE.Text)
        ConfFile.WriteLine("LSERIE§" & TB_LIC_SERIAL.Text)

        ConfFile.Close()
        MsgBox("Gravado com sucesso!")
    End Sub
    ''' <summary>
    ''' Checks the values typed on the form, not the saved file, so a license can be tested before
    ''' it is saved.
    ''' </summary>
    Private Sub B_CheckLicense_Click(sender As Object, e As EventArgs) Handles B_CheckLicense.Click
        Try
            Dim isValid = Common.IsValidLicense(TB_LIC_SERIAL.Text, DTP_LIC_DATE.Text, TB_LIC_NAME.Text, "XlsAccount")
            If isValid Then
                Common.Messages("Licença validada com sucesso!", "I")
            Else
                Common.Messages("Licença não validada!", "E")
            End If
        Catch ex As Exception
            Common.Messages("Falha na validação da licenca com o erro:" & vbCrLf & ex.Message, "E")
        End Try

    End Sub

    Private Sub B_Param_Click(sender As Object, e As EventArgs) Handles B_Param.Click
        P_Processamento.Visible = False
        P_Param.Visible = True
    End Sub

    ''' <summary>
    ''' The processing panel returns only if GravaParametros finishes without throwing.
    ''' </summary>
    Private Sub B_SaveParam_Click(sender As Object, e As EventArgs) Handles B_SaveParam.Click
        GravaParametros()
        P_Processamento.Visible = True
        P_Param.Visible = False
    End Sub

    Private Sub B_CancelParam_Click(sender As Object, e As EventArgs) Handles B_CancelParam.Click
        P_Processamento.Visible = True
        P_Param.Visible = False
    End Sub

    ''' <summary>
    ''' An empty result from checksql means the connection opened.
    ''' </summary>
    Private Sub B_CheckSql_Click(sender As Object, e As EventArgs) Handles B_CheckSql.Click
        Dim checksqlresult = checksql()
        If checksqlresult.Length = 0 Then
            Common.Messages("Validação da ligação ao sql com sucesso!", "I")
        Else
            Common.Messages("Falha na validação da ligação ao sql com o erro:" & vbCrLf & checksqlresult, "E")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the connection string from the text boxes, then opens and closes a connection. It
    ''' returns the error text instead of throwing, or "" on success.
    ''' </summary>
    Private Function checksql() As String
        Dim msgerro As String = ""
        Try
            loadconnstrsql()
            Connection = New SqlConnection(ConnectionString)
            Connection.Open()
            Connection.Close()
        Catch ex As Exception
            msgerro = ex.Message
        End Try
        Return msgerro
    End Function

    Private Function daproximonumerodocumento(ByVal empresa As String, ByVal ano As String, ByVal documento As String) As Integer
        Connection = New SqlConnection(ConnectionString)
        Dim nextnumdoc = 0
        Dim cmd As New SqlCommand
        ' The database name is "PRI" plus the trimmed company code, with "]" doubled so the code
        ' stays inside the bracketed identifier. Year and document are sent as parameters, and
        ' tipolancamento is fixed to '000'.
        cmd.CommandText = "select numerador from [PRI" & Trim(empresa).Replace("]", "]]") & "].dbo.numeradoresdocumentoscbl where ano = @ano and documento = @documento and tipolancamento = '000'"
        cmd.Parameters.AddWithValue("@ano", If(ano, ""))
        cmd.Parameters.AddWithValue("@documento", If(documento, ""))
        cmd.CommandType = CommandType.Text
        cmd.Connection = Connection

        Try
            Connection.Open()
            Dim myReader As SqlDataReader = cmd.ExecuteReader()
            ' If several rows match, the last one read wins. With no rows the result stays 0, so
            ' the caller's offset becomes 1 - NumDoc; a first NumDoc of 1 then leaves numbers
            ' unchanged.
            If myReader.HasRows Then
                While myReader.Read()
                    nextnumdoc = myReader.GetInt32(0)
                End While
            Else
                Common.Messages(" Não encontrei o documento definido!!!", "A")
            End If
            myReader.Close()
        Catch ex As Exception
            ' A database error stops the conversion, so no wrong numbers are written.
            Common.Messages(" **** ERRO: ao carregar o proximo numero do documento no ERP **** - " & ex.ToString, "A")
            Throw
        Finally
            Connection.Close()
        End Try
        Return nextnumdoc
    End Function

    ''' <summary>
    ''' Fills CB_Empresas from the shared company table using the last built connection string.
    ''' Errors are shown but not rethrown.
    ''' </summary>
    Public Sub carregalistadeempresas()
        Connection = New SqlConnection(ConnectionString)
        Dim cmd As New SqlCommand
        cmd.CommandText = "select codigo, idnome from priempre.dbo.empresas"
        cmd.CommandType = CommandType.Text
        cmd.Connection = Connection

        Try
            Connection.Open()
            Dim myReader As SqlDataReader = cmd.ExecuteReader()
            If myReader.HasRows Then
                While myReader.Read()
                    ' Each item reads "codigo § idnome", the format the conversion splits on "§"
                    ' to get the code.
                    CB_Empresas.Items.Add(myReader.GetString(0) & " § " & myReader.GetString(1))
                    ' Selects the first company as soon as it is added, so a selection exists
                    ' whenever the list is not empty.
                    If CB_Empresas.SelectedIndex < 0 Then
                        CB_Empresas.SelectedIndex = 0
                    End If

                End While
            Else
                Common.Messages(" Não encontrei a lista de empresas para carregar!!!", "A")
            End If
            myReader.Close()
        Catch ex As Exception
            Common.Messages(" **** ERRO: ao carregar a lista de empresas do ERP **** - " & ex.ToString, "A")
        Finally
            Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The company list loads and is enabled only after a successful connection test; if the test
    ''' fails, the list stays empty and disabled. Unchecking clears it, so checking again doesn't
    ''' duplicate the entries.
    ''' </summary>
    Private Sub CB_RecalculaNumerador_CheckedChanged(sender As Object, e As EventArgs) Handles CB_RecalculaNumerador.CheckedChanged
        If CB_RecalculaNumerador.Checked Then
            Dim checksqlresult = checksql()
            If checksqlresult.Length = 0 Then
                ' Carregar Empresas
                carregalistadeempresas()
                CB_Empresas.Enabled = True
            End If
        Else
            CB_Empresas.Items.Clear()
            CB_Empresas.Enabled = False
        End If
    End Sub
End Class
