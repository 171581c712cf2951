<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTxtType = New System.Windows.Forms.Label()
        Me.nudTxtType = New System.Windows.Forms.NumericUpDown()
        Me.lblLnType = New System.Windows.Forms.Label()
        Me.nudLnType = New System.Windows.Forms.NumericUpDown()
        Me.lblDecimal = New System.Windows.Forms.Label()
        Me.nudDecimal = New System.Windows.Forms.NumericUpDown()
        Me.chkMunit = New System.Windows.Forms.CheckBox()
        Me.chkRndm = New System.Windows.Forms.CheckBox()
        Me.grpHyou = New System.Windows.Forms.GroupBox()
        Me.rdoHyou1 = New System.Windows.Forms.RadioButton()
        Me.rdoHyou0 = New System.Windows.Forms.RadioButton()
        Me.lblHyouName = New System.Windows.Forms.Label()
        Me.txtHyouName = New System.Windows.Forms.TextBox()
        Me.grpOutput = New System.Windows.Forms.GroupBox()
        Me.rdoOutFile = New System.Windows.Forms.RadioButton()
        Me.rdoOutCad = New System.Windows.Forms.RadioButton()
        Me.lblTextH = New System.Windows.Forms.Label()
        Me.txtTextH = New System.Windows.Forms.TextBox()
        Me.grpExcel = New System.Windows.Forms.GroupBox()
        Me.rdoExcelNone = New System.Windows.Forms.RadioButton()
        Me.rdoExcelNew = New System.Windows.Forms.RadioButton()
        Me.rdoExcelOpen = New System.Windows.Forms.RadioButton()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.lblSheetName = New System.Windows.Forms.Label()
        Me.txtSheetName = New System.Windows.Forms.TextBox()
        Me.lblTopCell = New System.Windows.Forms.Label()
        Me.txtTopCell = New System.Windows.Forms.TextBox()
        Me.btnRun = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        CType(Me.nudTxtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLnType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDecimal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpHyou.SuspendLayout()
        Me.grpOutput.SuspendLayout()
        Me.grpExcel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTxtType
        '
        Me.lblTxtType.AutoSize = True
        Me.lblTxtType.Location = New System.Drawing.Point(12, 14)
        Me.lblTxtType.Name = "lblTxtType"
        Me.lblTxtType.Text = "文字種"
        '
        'nudTxtType
        '
        Me.nudTxtType.Location = New System.Drawing.Point(120, 12)
        Me.nudTxtType.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudTxtType.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTxtType.Name = "nudTxtType"
        Me.nudTxtType.Size = New System.Drawing.Size(60, 19)
        Me.nudTxtType.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblLnType
        '
        Me.lblLnType.AutoSize = True
        Me.lblLnType.Location = New System.Drawing.Point(12, 40)
        Me.lblLnType.Name = "lblLnType"
        Me.lblLnType.Text = "線色"
        '
        'nudLnType
        '
        Me.nudLnType.Location = New System.Drawing.Point(120, 38)
        Me.nudLnType.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.nudLnType.Name = "nudLnType"
        Me.nudLnType.Size = New System.Drawing.Size(60, 19)
        '
        'lblDecimal
        '
        Me.lblDecimal.AutoSize = True
        Me.lblDecimal.Location = New System.Drawing.Point(12, 66)
        Me.lblDecimal.Name = "lblDecimal"
        Me.lblDecimal.Text = "小数点以下桁数"
        '
        'nudDecimal
        '
        Me.nudDecimal.Location = New System.Drawing.Point(120, 64)
        Me.nudDecimal.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nudDecimal.Name = "nudDecimal"
        Me.nudDecimal.Size = New System.Drawing.Size(60, 19)
        Me.nudDecimal.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'chkMunit
        '
        Me.chkMunit.AutoSize = True
        Me.chkMunit.Location = New System.Drawing.Point(12, 92)
        Me.chkMunit.Name = "chkMunit"
        Me.chkMunit.Text = "辺長・高さをm単位で表記"
        '
        'chkRndm
        '
        Me.chkRndm.AutoSize = True
        Me.chkRndm.Location = New System.Drawing.Point(12, 116)
        Me.chkRndm.Name = "chkRndm"
        Me.chkRndm.Text = "ランダム探索で三角形に分割"
        '
        'grpHyou
        '
        Me.grpHyou.Controls.Add(Me.rdoHyou1)
        Me.grpHyou.Controls.Add(Me.rdoHyou0)
        Me.grpHyou.Controls.Add(Me.lblHyouName)
        Me.grpHyou.Controls.Add(Me.txtHyouName)
        Me.grpHyou.Location = New System.Drawing.Point(12, 142)
        Me.grpHyou.Name = "grpHyou"
        Me.grpHyou.Size = New System.Drawing.Size(360, 96)
        Me.grpHyou.Text = "求積表"
        '
        'rdoHyou1
        '
        Me.rdoHyou1.AutoSize = True
        Me.rdoHyou1.Checked = True
        Me.rdoHyou1.Location = New System.Drawing.Point(10, 18)
        Me.rdoHyou1.Name = "rdoHyou1"
        Me.rdoHyou1.Text = "番号・計算式・面積"
        '
        'rdoHyou0
        '
        Me.rdoHyou0.AutoSize = True
        Me.rdoHyou0.Location = New System.Drawing.Point(10, 42)
        Me.rdoHyou0.Name = "rdoHyou0"
        Me.rdoHyou0.Text = "番号・底辺・高さ・倍面積・面積（敷地面積付き）"
        '
        'lblHyouName
        '
        Me.lblHyouName.AutoSize = True
        Me.lblHyouName.Location = New System.Drawing.Point(10, 70)
        Me.lblHyouName.Name = "lblHyouName"
        Me.lblHyouName.Text = "表題"
        '
        'txtHyouName
        '
        Me.txtHyouName.Location = New System.Drawing.Point(108, 67)
        Me.txtHyouName.Name = "txtHyouName"
        Me.txtHyouName.Size = New System.Drawing.Size(240, 19)
        '
        'grpOutput
        '
        Me.grpOutput.Controls.Add(Me.rdoOutFile)
        Me.grpOutput.Controls.Add(Me.rdoOutCad)
        Me.grpOutput.Controls.Add(Me.lblTextH)
        Me.grpOutput.Controls.Add(Me.txtTextH)
        Me.grpOutput.Location = New System.Drawing.Point(12, 244)
        Me.grpOutput.Name = "grpOutput"
        Me.grpOutput.Size = New System.Drawing.Size(360, 72)
        Me.grpOutput.Text = "作図の出力先"
        '
        'rdoOutFile
        '
        Me.rdoOutFile.AutoSize = True
        Me.rdoOutFile.Checked = True
        Me.rdoOutFile.Location = New System.Drawing.Point(10, 18)
        Me.rdoOutFile.Name = "rdoOutFile"
        Me.rdoOutFile.Text = "交換ファイル"
        '
        'rdoOutCad
        '
        Me.rdoOutCad.AutoSize = True
        Me.rdoOutCad.Location = New System.Drawing.Point(10, 44)
        Me.rdoOutCad.Name = "rdoOutCad"
        Me.rdoOutCad.Text = "AutoCAD"
        '
        'lblTextH
        '
        Me.lblTextH.AutoSize = True
        Me.lblTextH.Location = New System.Drawing.Point(130, 46)
        Me.lblTextH.Name = "lblTextH"
        Me.lblTextH.Text = "文字高さ"
        '
        'txtTextH
        '
        Me.txtTextH.Location = New System.Drawing.Point(208, 43)
        Me.txtTextH.Name = "txtTextH"
        Me.txtTextH.Size = New System.Drawing.Size(80, 19)
        Me.txtTextH.Text = "250"
        '
        'grpExcel
        '
        Me.grpExcel.Controls.Add(Me.rdoExcelNone)
        Me.grpExcel.Controls.Add(Me.rdoExcelNew)
        Me.grpExcel.Controls.Add(Me.rdoExcelOpen)
        Me.grpExcel.Controls.Add(Me.lblPath)
        Me.grpExcel.Controls.Add(Me.txtPath)
        Me.grpExcel.Controls.Add(Me.lblSheetName)
        Me.grpExcel.Controls.Add(Me.txtSheetName)
        Me.grpExcel.Controls.Add(Me.lblTopCell)
        Me.grpExcel.Controls.Add(Me.txtTopCell)
        Me.grpExcel.Location = New System.Drawing.Point(12, 322)
        Me.grpExcel.Name = "grpExcel"
        Me.grpExcel.Size = New System.Drawing.Size(360, 150)
        Me.grpExcel.Text = "Excel出力"
        '
        'rdoExcelNone
        '
        Me.rdoExcelNone.AutoSize = True
        Me.rdoExcelNone.Checked = True
        Me.rdoExcelNone.Location = New System.Drawing.Point(10, 18)
        Me.rdoExcelNone.Name = "rdoExcelNone"
        Me.rdoExcelNone.Text = "出力しない"
        '
        'rdoExcelNew
        '
        Me.rdoExcelNew.AutoSize = True
        Me.rdoExcelNew.Location = New System.Drawing.Point(110, 18)
        Me.rdoExcelNew.Name = "rdoExcelNew"
        Me.rdoExcelNew.Text = "新規ブック"
        '
        'rdoExcelOpen
        '
        Me.rdoExcelOpen.AutoSize = True
        Me.rdoExcelOpen.Location = New System.Drawing.Point(220, 18)
        Me.rdoExcelOpen.Name = "rdoExcelOpen"
        Me.rdoExcelOpen.Text = "既存ブック"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(10, 50)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Text = "ファイル"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(108, 47)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(240, 19)
        '
        'lblSheetName
        '
        Me.lblSheetName.AutoSize = True
        Me.lblSheetName.Location = New System.Drawing.Point(10, 80)
        Me.lblSheetName.Name = "lblSheetName"
        Me.lblSheetName.Text = "シート名"
        '
        'txtSheetName
        '
        Me.txtSheetName.Location = New System.Drawing.Point(108, 77)
        Me.txtSheetName.Name = "txtSheetName"
        Me.txtSheetName.Size = New System.Drawing.Size(240, 19)
        '
        'lblTopCell
        '
        Me.lblTopCell.AutoSize = True
        Me.lblTopCell.Location = New System.Drawing.Point(10, 110)
        Me.lblTopCell.Name = "lblTopCell"
        Me.lblTopCell.Text = "開始セル"
        '
        'txtTopCell
        '
        Me.txtTopCell.Location = New System.Drawing.Point(108, 107)
        Me.txtTopCell.Name = "txtTopCell"
        Me.txtTopCell.Size = New System.Drawing.Size(80, 19)
        Me.txtTopCell.Text = "A1"
        '
        'btnRun
        '
        Me.btnRun.Location = New System.Drawing.Point(272, 480)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(100, 28)
        Me.btnRun.Text = "実行"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Excel ブック (*.xlsx)|*.xlsx"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(384, 520)
        Me.Controls.Add(Me.lblTxtType)
        Me.Controls.Add(Me.nudTxtType)
        Me.Controls.Add(Me.lblLnType)
        Me.Controls.Add(Me.nudLnType)
        Me.Controls.Add(Me.lblDecimal)
        Me.Controls.Add(Me.nudDecimal)
        Me.Controls.Add(Me.chkMunit)
        Me.Controls.Add(Me.chkRndm)
        Me.Controls.Add(Me.grpHyou)
        Me.Controls.Add(Me.grpOutput)
        Me.Controls.Add(Me.grpExcel)
        Me.Controls.Add(Me.btnRun)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "求積図作成"
        CType(Me.nudTxtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLnType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDecimal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpHyou.ResumeLayout(False)
        Me.grpHyou.PerformLayout()
        Me.grpOutput.ResumeLayout(False)
        Me.grpOutput.PerformLayout()
        Me.grpExcel.ResumeLayout(False)
        Me.grpExcel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblTxtType As System.Windows.Forms.Label
    Friend WithEvents nudTxtType As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblLnType As System.Windows.Forms.Label
    Friend WithEvents nudLnType As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDecimal As System.Windows.Forms.Label
    Friend WithEvents nudDecimal As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMunit As System.Windows.Forms.CheckBox
    Friend WithEvents chkRndm As System.Windows.Forms.CheckBox
    Friend WithEvents grpHyou As System.Windows.Forms.GroupBox
    Friend WithEvents rdoHyou1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoHyou0 As System.Windows.Forms.RadioButton
    Friend WithEvents lblHyouName As System.Windows.Forms.Label
    Friend WithEvents txtHyouName As System.Windows.Forms.TextBox
    Friend WithEvents grpOutput As System.Windows.Forms.GroupBox
    Friend WithEvents rdoOutFile As System.Windows.Forms.RadioButton
    Friend WithEvents rdoOutCad As System.Windows.Forms.RadioButton
    Friend WithEvents lblTextH As System.Windows.Forms.Label
    Friend WithEvents txtTextH As System.Windows.Forms.TextBox
    Friend WithEvents grpExcel As System.Windows.Forms.GroupBox
    Friend WithEvents rdoExcelNone As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExcelNew As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExcelOpen As System.Windows.Forms.RadioButton
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents lblSheetName As System.Windows.Forms.Label
    Friend WithEvents txtSheetName As System.Windows.Forms.TextBox
    Friend WithEvents lblTopCell As System.Windows.Forms.Label
    Friend WithEvents txtTopCell As System.Windows.Forms.TextBox
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
