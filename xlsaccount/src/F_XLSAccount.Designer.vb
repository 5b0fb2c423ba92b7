<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class F_XLSAccount
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_XLSAccount))
        Me.B_Conveter = New System.Windows.Forms.Button()
        Me.TB_Sheet = New System.Windows.Forms.TextBox()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.L_Sheet = New System.Windows.Forms.Label()
        Me.L_FileXLS = New System.Windows.Forms.Label()
        Me.TB_FileNameXLS = New System.Windows.Forms.TextBox()
        Me.B_FileXLS = New System.Windows.Forms.Button()
        Me.B_FileTXT = New System.Windows.Forms.Button()
        Me.L_FileTXT = New System.Windows.Forms.Label()
        Me.TB_FolderNameTXT = New System.Windows.Forms.TextBox()
        Me.B_GerarModelo = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.B_Param = New System.Windows.Forms.Button()
        Me.P_Processamento = New System.Windows.Forms.Panel()
        Me.P_Param = New System.Windows.Forms.Panel()
        Me.B_CancelParam = New System.Windows.Forms.Button()
        Me.B_SaveParam = New System.Windows.Forms.Button()
        Me.GB_License = New System.Windows.Forms.GroupBox()
        Me.B_CheckLicense = New System.Windows.Forms.Button()
        Me.DTP_LIC_DATE = New System.Windows.Forms.DateTimePicker()
        Me.TB_LIC_SERIAL = New System.Windows.Forms.TextBox()
        Me.L_LIC_SERIAL = New System.Windows.Forms.Label()
        Me.L_LIC_NAME = New System.Windows.Forms.Label()
        Me.TB_LIC_NAME = New System.Windows.Forms.TextBox()
        Me.L_LIC_Date = New System.Windows.Forms.Label()
        Me.GB_Sql = New System.Windows.Forms.GroupBox()
        Me.B_CheckSql = New System.Windows.Forms.Button()
        Me.TB_SQL_PASSWORD = New System.Windows.Forms.TextBox()
        Me.L_SQL_PASSWORD = New System.Windows.Forms.Label()
        Me.TB_SQL_USERNAME = New System.Windows.Forms.TextBox()
        Me.L_SQL_USERNAME = New System.Windows.Forms.Label()
        Me.TB_SQL_DATABASE = New System.Windows.Forms.TextBox()
        Me.L_SQL_DATABASE = New System.Windows.Forms.Label()
        Me.TB_SQL_INSTANCE = New System.Windows.Forms.TextBox()
        Me.L_SQL_INSTANCE = New System.Windows.Forms.Label()
        Me.CB_RecalculaNumerador = New System.Windows.Forms.CheckBox()
        Me.CB_Empresas = New System.Windows.Forms.ComboBox()
        Me.L_Empresa = New System.Windows.Forms.Label()
        Me.P_Processamento.SuspendLayout()
        Me.P_Param.SuspendLayout()
        Me.GB_License.SuspendLayout()
        Me.GB_Sql.SuspendLayout()
        Me.SuspendLayout()
        '
        'B_Conveter
        '
        Me.B_Conveter.Location = New System.Drawing.Point(484, 335)
        Me.B_Conveter.Name = "B_Conveter"
        Me.B_Conveter.Size = New System.Drawing.Size(154, 65)
        Me.B_Conveter.TabIndex = 0
        Me.B_Conveter.Text = "Process"
        Me.B_Conveter.UseVisualStyleBackColor = True
        '
        'TB_Sheet
        '
        Me.TB_Sheet.Location = New System.Drawing.Point(24, 111)
        Me.TB_Sheet.Name = "TB_Sheet"
        Me.TB_Sheet.Size = New System.Drawing.Size(251, 22)
        Me.TB_Sheet.TabIndex = 2
        Me.TB_Sheet.Text = "Folha1"
        '
        'OFD
        '
        Me.OFD.DefaultExt = "xlsx"
        Me.OFD.FileName = "*.xlsx"
        '
        'L_Sheet
        '
        Me.L_Sheet.AutoSize = True
        Me.L_Sheet.Location = New System.Drawing.Point(21, 91)
        Me.L_Sheet.Name = "L_Sheet"
        Me.L_Sheet.Size = New System.Drawing.Size(49, 17)
        Me.L_Sheet.TabIndex = 3
        Me.L_Sheet.Text = "Sheet:"
        '
        'L_FileXLS
        '
        Me.L_FileXLS.AutoSize = True
        Me.L_FileXLS.Location = New System.Drawing.Point(21, 20)
        Me.L_FileXLS.Name = "L_FileXLS"
        Me.L_FileXLS.Size = New System.Drawing.Size(64, 17)
        Me.L_FileXLS.TabIndex = 5
        Me.L_FileXLS.Text = "XLS File:"
        '
        'TB_FileNameXLS
        '
        Me.TB_FileNameXLS.Location = New System.Drawing.Point(24, 40)
        Me.TB_FileNameXLS.Name = "TB_FileNameXLS"
        Me.TB_FileNameXLS.Size = New System.Drawing.Size(580, 22)
        Me.TB_FileNameXLS.TabIndex = 4
        '
        'B_FileXLS
        '
        Me.B_FileXLS.Location = New System.Drawing.Point(610, 40)
        Me.B_FileXLS.Name = "B_FileXLS"
        Me.B_FileXLS.Size = New System.Drawing.Size(28, 22)
        Me.B_FileXLS.TabIndex = 6
        Me.B_FileXLS.Text = "..."
        Me.B_FileXLS.UseVisualStyleBackColor = True
        '
        'B_FileTXT
        '
        Me.B_FileTXT.Location = New System.Drawing.Point(610, 186)
        Me.B_FileTXT.Name = "B_FileTXT"
        Me.B_FileTXT.Size = New System.Drawing.Size(28, 22)
        Me.B_FileTXT.TabIndex = 11
        Me.B_FileTXT.Text = "..."
        Me.B_FileTXT.UseVisualStyleBackColor = True
        '
        'L_FileTXT
        '
        Me.L_FileTXT.AutoSize = True
        Me.L_FileTXT.Location = New System.Drawing.Point(21, 166)
        Me.L_FileTXT.Name = "L_FileTXT"
        Me.L_FileTXT.Size = New System.Drawing.Size(83, 17)
        Me.L_FileTXT.TabIndex = 10
        Me.L_FileTXT.Text = "TXT Folder:"
        '
        'TB_FolderNameTXT
        '
        Me.TB_FolderNameTXT.Location = New System.Drawing.Point(24, 186)
        Me.TB_FolderNameTXT.Name = "TB_FolderNameTXT"
        Me.TB_FolderNameTXT.Size = New System.Drawing.Size(580, 22)
        Me.TB_FolderNameTXT.TabIndex = 9
        '
        'B_GerarModelo
        '
        Me.B_GerarModelo.Location = New System.Drawing.Point(313, 335)
        Me.B_GerarModelo.Name = "B_GerarModelo"
        Me.B_GerarModelo.Size = New System.Drawing.Size(154, 65)
        Me.B_GerarModelo.TabIndex = 12
        Me.B_GerarModelo.Text = "Get Model"
        Me.B_GerarModelo.UseVisualStyleBackColor = True
        '
        'B_Param
        '
        Me.B_Param.Location = New System.Drawing.Point(34, 335)
        Me.B_Param.Name = "B_Param"
        Me.B_Param.Size = New System.Drawing.Size(120, 65)
        Me.B_Param.TabIndex = 13
        Me.B_Param.Text = "Parameters"
        Me.B_Param.UseVisualStyleBackColor = True
        '
        'P_Processamento
        '
        Me.P_Processamento.Controls.Add(Me.L_Empresa)
        Me.P_Processamento.Controls.Add(Me.CB_Empresas)
        Me.P_Processamento.Controls.Add(Me.CB_RecalculaNumerador)
        Me.P_Processamento.Controls.Add(Me.B_GerarModelo)
        Me.P_Processamento.Controls.Add(Me.B_Param)
        Me.P_Processamento.Controls.Add(Me.B_Conveter)
        Me.P_Processamento.Controls.Add(Me.TB_Sheet)
        Me.P_Processamento.Controls.Add(Me.B_FileTXT)
        Me.P_Processamento.Controls.Add(Me.L_Sheet)
        Me.P_Processamento.Controls.Add(Me.L_FileTXT)
        Me.P_Processamento.Controls.Add(Me.TB_FileNameXLS)
        Me.P_Processamento.Controls.Add(Me.TB_FolderNameTXT)
        Me.P_Processamento.Controls.Add(Me.L_FileXLS)
        Me.P_Processamento.Controls.Add(Me.B_FileXLS)
        Me.P_Processamento.Location = New System.Drawing.Point(12, 12)
        Me.P_Processamento.Name = "P_Processamento"
        Me.P_Processamento.Size = New System.Drawing.Size(663, 418)
        Me.P_Processamento.TabIndex = 14
        '
        'P_Param
        '
        Me.P_Param.Controls.Add(Me.B_CancelParam)
        Me.P_Param.Controls.Add(Me.B_SaveParam)
        Me.P_Param.Controls.Add(Me.GB_License)
        Me.P_Param.Controls.Add(Me.GB_Sql)
        Me.P_Param.Location = New System.Drawing.Point(12, 12)
        Me.P_Param.Name = "P_Param"
        Me.P_Param.Size = New System.Drawing.Size(663, 418)
        Me.P_Param.TabIndex = 15
        Me.P_Param.Visible = False
        '
        'B_CancelParam
        '
        Me.B_CancelParam.Location = New System.Drawing.Point(18, 371)
        Me.B_CancelParam.Name = "B_CancelParam"
        Me.B_CancelParam.Size = New System.Drawing.Size(120, 40)
        Me.B_CancelParam.TabIndex = 32
        Me.B_CancelParam.Text = "Cancel"
        Me.B_CancelParam.UseVisualStyleBackColor = True
        '
        'B_SaveParam
        '
        Me.B_SaveParam.Location = New System.Drawing.Point(517, 371)
        Me.B_SaveParam.Name = "B_SaveParam"
        Me.B_SaveParam.Size = New System.Drawing.Size(120, 40)
        Me.B_SaveParam.TabIndex = 31
        Me.B_SaveParam.Text = "Save"
        Me.B_SaveParam.UseVisualStyleBackColor = True
        '
        'GB_License
        '
        Me.GB_License.Controls.Add(Me.B_CheckLicense)
        Me.GB_License.Controls.Add(Me.DTP_LIC_DATE)
        Me.GB_License.Controls.Add(Me.TB_LIC_SERIAL)
        Me.GB_License.Controls.Add(Me.L_LIC_SERIAL)
        Me.GB_License.Controls.Add(Me.L_LIC_NAME)
        Me.GB_License.Controls.Add(Me.TB_LIC_NAME)
        Me.GB_License.Controls.Add(Me.L_LIC_Date)
        Me.GB_License.Location = New System.Drawing.Point(18, 218)
        Me.GB_License.Name = "GB_License"
        Me.GB_License.Size = New System.Drawing.Size(619, 147)
        Me.GB_License.TabIndex = 30
        Me.GB_License.TabStop = False
        Me.GB_License.Text = "LICENSE"
        '
        'B_CheckLicense
        '
        Me.B_CheckLicense.Location = New System.Drawing.Point(596, 125)
        Me.B_CheckLicense.Name = "B_CheckLicense"
        Me.B_CheckLicense.Size = New System.Drawing.Size(23, 22)
        Me.B_CheckLicense.TabIndex = 33
        Me.B_CheckLicense.Text = "?"
        Me.B_CheckLicense.UseVisualStyleBackColor = True
        '
        'DTP_LIC_DATE
        '
        Me.DTP_LIC_DATE.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DTP_LIC_DATE.Location = New System.Drawing.Point(104, 60)
        Me.DTP_LIC_DATE.Name = "DTP_LIC_DATE"
        Me.DTP_LIC_DATE.Size = New System.Drawing.Size(119, 22)
        Me.DTP_LIC_DATE.TabIndex = 24
        '
        'TB_LIC_SERIAL
        '
        Me.TB_LIC_SERIAL.Location = New System.Drawing.Point(104, 100)
        Me.TB_LIC_SERIAL.Name = "TB_LIC_SERIAL"
        Me.TB_LIC_SERIAL.Size = New System.Drawing.Size(488, 22)
        Me.TB_LIC_SERIAL.TabIndex = 5
        '
        'L_LIC_SERIAL
        '
        Me.L_LIC_SERIAL.AutoSize = True
        Me.L_LIC_SERIAL.Location = New System.Drawing.Point(41, 103)
        Me.L_LIC_SERIAL.Name = "L_LIC_SERIAL"
        Me.L_LIC_SERIAL.Size = New System.Drawing.Size(48, 17)
        Me.L_LIC_SERIAL.TabIndex = 4
        Me.L_LIC_SERIAL.Text = "Serial:"
        '
        'L_LIC_NAME
        '
        Me.L_LIC_NAME.AutoSize = True
        Me.L_LIC_NAME.Location = New System.Drawing.Point(43, 29)
        Me.L_LIC_NAME.Name = "L_LIC_NAME"
        Me.L_LIC_NAME.Size = New System.Drawing.Size(49, 17)
        Me.L_LIC_NAME.TabIndex = 2
        Me.L_LIC_NAME.Text = "Name:"
        '
        'TB_LIC_NAME
        '
        Me.TB_LIC_NAME.Location = New System.Drawing.Point(104, 26)
        Me.TB_LIC_NAME.Name = "TB_LIC_NAME"
        Me.TB_LIC_NAME.Size = New System.Drawing.Size(488, 22)
        Me.TB_LIC_NAME.TabIndex = 1
        '
        'L_LIC_Date
        '
        Me.L_LIC_Date.AutoSize = True
        Me.L_LIC_Date.Location = New System.Drawing.Point(50, 65)
        Me.L_LIC_Date.Name = "L_LIC_Date"
        Me.L_LIC_Date.Size = New System.Drawing.Size(42, 17)
        Me.L_LIC_Date.TabIndex = 0
        Me.L_LIC_Date.Text = "Date:"
        '
        'GB_Sql
        '
        Me.GB_Sql.Controls.Add(Me.B_CheckSql)
        Me.GB_Sql.Controls.Add(Me.TB_SQL_PASSWORD)
        Me.GB_Sql.Controls.Add(Me.L_SQL_PASSWORD)
        Me.GB_Sql.Controls.Add(Me.TB_SQL_USERNAME)
        Me.GB_Sql.Controls.Add(Me.L_SQL_USERNAME)
        Me.GB_Sql.Controls.Add(Me.TB_SQL_DATABASE)
        Me.GB_Sql.Controls.Add(Me.L_SQL_DATABASE)
        Me.GB_Sql.Controls.Add(Me.TB_SQL_INSTANCE)
        Me.GB_Sql.Controls.Add(Me.L_SQL_INSTANCE)
        Me.GB_Sql.Location = New System.Drawing.Point(18, 20)
        Me.GB_Sql.Name = "GB_Sql"
        Me.GB_Sql.Size = New System.Drawing.Size(619, 183)
        Me.GB_Sql.TabIndex = 29
        Me.GB_Sql.TabStop = False
        Me.GB_Sql.Text = "SQL"
        '
        'B_CheckSql
        '
        Me.B_CheckSql.Location = New System.Drawing.Point(596, 161)
        Me.B_CheckSql.Name = "B_CheckSql"
        Me.B_CheckSql.Size = New System.Drawing.Size(23, 22)
        Me.B_CheckSql.TabIndex = 34
        Me.B_CheckSql.Text = "?"
        Me.B_CheckSql.UseVisualStyleBackColor = True
        '
        'TB_SQL_PASSWORD
        '
        Me.TB_SQL_PASSWORD.Location = New System.Drawing.Point(104, 132)
        Me.TB_SQL_PASSWORD.Name = "TB_SQL_PASSWORD"
        Me.TB_SQL_PASSWORD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TB_SQL_PASSWORD.Size = New System.Drawing.Size(488, 22)
        Me.TB_SQL_PASSWORD.TabIndex = 7
        '
        'L_SQL_PASSWORD
        '
        Me.L_SQL_PASSWORD.AutoSize = True
        Me.L_SQL_PASSWORD.Location = New System.Drawing.Point(19, 137)
        Me.L_SQL_PASSWORD.Name = "L_SQL_PASSWORD"
        Me.L_SQL_PASSWORD.Size = New System.Drawing.Size(73, 17)
        Me.L_SQL_PASSWORD.TabIndex = 6
        Me.L_SQL_PASSWORD.Text = "Password:"
        '
        'TB_SQL_USERNAME
        '
        Me.TB_SQL_USERNAME.Location = New System.Drawing.Point(104, 100)
        Me.TB_SQL_USERNAME.Name = "TB_SQL_USERNAME"
        Me.TB_SQL_USERNAME.Size = New System.Drawing.Size(488, 22)
        Me.TB_SQL_USERNAME.TabIndex = 5
        '
        'L_SQL_USERNAME
        '
        Me.L_SQL_USERNAME.AutoSize = True
        Me.L_SQL_USERNAME.Location = New System.Drawing.Point(12, 103)
        Me.L_SQL_USERNAME.Name = "L_SQL_USERNAME"
        Me.L_SQL_USERNAME.Size = New System.Drawing.Size(77, 17)
        Me.L_SQL_USERNAME.TabIndex = 4
        Me.L_SQL_USERNAME.Text = "Username:"
        '
        'TB_SQL_DATABASE
        '
        Me.TB_SQL_DATABASE.Location = New System.Drawing.Point(104, 62)
        Me.TB_SQL_DATABASE.Name = "TB_SQL_DATABASE"
        Me.TB_SQL_DATABASE.Size = New System.Drawing.Size(488, 22)
        Me.TB_SQL_DATABASE.TabIndex = 3
        '
        'L_SQL_DATABASE
        '
        Me.L_SQL_DATABASE.AutoSize = True
        Me.L_SQL_DATABASE.Location = New System.Drawing.Point(16, 65)
        Me.L_SQL_DATABASE.Name = "L_SQL_DATABASE"
        Me.L_SQL_DATABASE.Size = New System.Drawing.Size(73, 17)
        Me.L_SQL_DATABASE.TabIndex = 2
        Me.L_SQL_DATABASE.Text = "Database:"
        '
        'TB_SQL_INSTANCE
        '
        Me.TB_SQL_INSTANCE.Location = New System.Drawing.Point(104, 26)
        Me.TB_SQL_INSTANCE.Name = "TB_SQL_INSTANCE"
        Me.TB_SQL_INSTANCE.Size = New System.Drawing.Size(488, 22)
        Me.TB_SQL_INSTANCE.TabIndex = 1
        '
        'L_SQL_INSTANCE
        '
        Me.L_SQL_INSTANCE.AutoSize = True
        Me.L_SQL_INSTANCE.Location = New System.Drawing.Point(24, 29)
        Me.L_SQL_INSTANCE.Name = "L_SQL_INSTANCE"
        Me.L_SQL_INSTANCE.Size = New System.Drawing.Size(65, 17)
        Me.L_SQL_INSTANCE.TabIndex = 0
        Me.L_SQL_INSTANCE.Text = "Instance:"
        '
        'CB_RecalculaNumerador
        '
        Me.CB_RecalculaNumerador.AutoSize = True
        Me.CB_RecalculaNumerador.Location = New System.Drawing.Point(24, 243)
        Me.CB_RecalculaNumerador.Name = "CB_RecalculaNumerador"
        Me.CB_RecalculaNumerador.Size = New System.Drawing.Size(170, 21)
        Me.CB_RecalculaNumerador.TabIndex = 14
        Me.CB_RecalculaNumerador.Text = "Recalcular numerador"
        Me.CB_RecalculaNumerador.UseVisualStyleBackColor = True
        '
        'CB_Empresas
        '
        Me.CB_Empresas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Empresas.Enabled = False
        Me.CB_Empresas.FormattingEnabled = True
        Me.CB_Empresas.Location = New System.Drawing.Point(297, 239)
        Me.CB_Empresas.Name = "CB_Empresas"
        Me.CB_Empresas.Size = New System.Drawing.Size(341, 24)
        Me.CB_Empresas.TabIndex = 15
        '
        'L_Empresa
        '
        Me.L_Empresa.AutoSize = True
        Me.L_Empresa.Location = New System.Drawing.Point(208, 244)
        Me.L_Empresa.Name = "L_Empresa"
        Me.L_Empresa.Size = New System.Drawing.Size(68, 17)
        Me.L_Empresa.TabIndex = 16
        Me.L_Empresa.Text = "Empresa:"
        '
        'F_XLSAccount
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(705, 460)
        Me.Controls.Add(Me.P_Processamento)
        Me.Controls.Add(Me.P_Param)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "F_XLSAccount"
        Me.Text = "XLSAccount"
        Me.P_Processamento.ResumeLayout(False)
        Me.P_Processamento.PerformLayout()
        Me.P_Param.ResumeLayout(False)
        Me.GB_License.ResumeLayout(False)
        Me.GB_License.PerformLayout()
        Me.GB_Sql.ResumeLayout(False)
        Me.GB_Sql.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents B_Conveter As Button
    Friend WithEvents TB_Sheet As TextBox
    Friend WithEvents OFD As OpenFileDialog
    Friend WithEvents L_Sheet As Label
    Friend WithEvents L_FileXLS As Label
    Friend WithEvents TB_FileNameXLS As TextBox
    Friend WithEvents B_FileXLS As Button
    Friend WithEvents B_FileTXT As Button
    Friend WithEvents L_FileTXT As Label
    Friend WithEvents TB_FolderNameTXT As TextBox
    Friend WithEvents B_GerarModelo As Button
    Friend WithEvents FBD As FolderBrowserDialog
    Friend WithEvents B_Param As Button
    Friend WithEvents P_Processamento As Panel
    Friend WithEvents P_Param As Panel
    Friend WithEvents GB_License As GroupBox
    Friend WithEvents DTP_LIC_DATE As DateTimePicker
    Friend WithEvents TB_LIC_SERIAL As TextBox
    Friend WithEvents L_LIC_SERIAL As Label
    Friend WithEvents L_LIC_NAME As Label
    Friend WithEvents TB_LIC_NAME As TextBox
    Friend WithEvents L_LIC_Date As Label
    Friend WithEvents GB_Sql As GroupBox
    Friend WithEvents TB_SQL_PASSWORD As TextBox
    Friend WithEvents L_SQL_PASSWORD As Label
    Friend WithEvents TB_SQL_USERNAME As TextBox
    Friend WithEvents L_SQL_USERNAME As Label
    Friend WithEvents TB_SQL_DATABASE As TextBox
    Friend WithEvents L_SQL_DATABASE As Label
    Friend WithEvents TB_SQL_INSTANCE As TextBox
    Friend WithEvents L_SQL_INSTANCE As Label
    Friend WithEvents B_SaveParam As Button
    Friend WithEvents B_CancelParam As Button
    Friend WithEvents B_CheckLicense As Button
    Friend WithEvents B_CheckSql As Button
    Friend WithEvents CB_RecalculaNumerador As CheckBox
    Friend WithEvents L_Empresa As Label
    Friend WithEvents CB_Empresas As ComboBox
End Class
