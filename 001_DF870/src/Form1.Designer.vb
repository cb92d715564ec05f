<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.FG_Personal = New System.Windows.Forms.DataGridView()
        Me.FGP_Item = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FGP_SetVal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FG_Data = New System.Windows.Forms.DataGridView()
        Me.FGD_Item = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FGD_Measure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FGD_Judge = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpSetting = New System.Windows.Forms.GroupBox()
        Me.cmbBuadRate = New System.Windows.Forms.ComboBox()
        Me.cmbPortName = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Timers.Timer()
        Me.Timer2 = New System.Timers.Timer()
        Me.Timer3 = New System.Timers.Timer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ElementHost1 = New System.Windows.Forms.Integration.ElementHost()
        Me.DF870Comm1 = New DF870CommControl.DF870Comm(Me.components)
        CType(Me.FG_Personal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FG_Data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSetting.SuspendLayout()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Timer2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Timer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FG_Personal
        '
        Me.FG_Personal.AllowUserToAddRows = False
        Me.FG_Personal.AllowUserToDeleteRows = False
        Me.FG_Personal.AllowUserToResizeColumns = False
        Me.FG_Personal.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FG_Personal.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.FG_Personal.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.FG_Personal.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FGP_Item, Me.FGP_SetVal})
        Me.FG_Personal.Location = New System.Drawing.Point(12, 98)
        Me.FG_Personal.Name = "FG_Personal"
        Me.FG_Personal.ReadOnly = True
        Me.FG_Personal.RowHeadersVisible = False
        Me.FG_Personal.RowTemplate.Height = 21
        Me.FG_Personal.Size = New System.Drawing.Size(205, 104)
        Me.FG_Personal.TabIndex = 11
        '
        'FGP_Item
        '
        Me.FGP_Item.HeaderText = "項目"
        Me.FGP_Item.Name = "FGP_Item"
        Me.FGP_Item.ReadOnly = True
        Me.FGP_Item.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FGP_Item.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FGP_SetVal
        '
        Me.FGP_SetVal.HeaderText = "設定値"
        Me.FGP_SetVal.Name = "FGP_SetVal"
        Me.FGP_SetVal.ReadOnly = True
        Me.FGP_SetVal.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FGP_SetVal.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FG_Data
        '
        Me.FG_Data.AllowUserToAddRows = False
        Me.FG_Data.AllowUserToDeleteRows = False
        Me.FG_Data.AllowUserToResizeColumns = False
        Me.FG_Data.AllowUserToResizeRows = False
        Me.FG_Data.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.FG_Data.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FGD_Item, Me.FGD_Measure, Me.FGD_Judge})
        Me.FG_Data.Location = New System.Drawing.Point(235, 98)
        Me.FG_Data.Name = "FG_Data"
        Me.FG_Data.ReadOnly = True
        Me.FG_Data.RowHeadersVisible = False
        Me.FG_Data.RowTemplate.Height = 21
        Me.FG_Data.Size = New System.Drawing.Size(321, 525)
        Me.FG_Data.TabIndex = 10
        '
        'FGD_Item
        '
        Me.FGD_Item.HeaderText = "項目"
        Me.FGD_Item.Name = "FGD_Item"
        Me.FGD_Item.ReadOnly = True
        Me.FGD_Item.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FGD_Item.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FGD_Measure
        '
        Me.FGD_Measure.HeaderText = "測定値"
        Me.FGD_Measure.Name = "FGD_Measure"
        Me.FGD_Measure.ReadOnly = True
        Me.FGD_Measure.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FGD_Measure.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FGD_Judge
        '
        Me.FGD_Judge.HeaderText = "判定"
        Me.FGD_Judge.Name = "FGD_Judge"
        Me.FGD_Judge.ReadOnly = True
        Me.FGD_Judge.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FGD_Judge.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'grpSetting
        '
        Me.grpSetting.Controls.Add(Me.cmbBuadRate)
        Me.grpSetting.Controls.Add(Me.cmbPortName)
        Me.grpSetting.Location = New System.Drawing.Point(12, 12)
        Me.grpSetting.Name = "grpSetting"
        Me.grpSetting.Size = New System.Drawing.Size(262, 48)
        Me.grpSetting.TabIndex = 12
        Me.grpSetting.TabStop = False
        Me.grpSetting.Text = "シリアルポート設定"
        '
        'cmbBuadRate
        '
        Me.cmbBuadRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBuadRate.FormattingEnabled = True
        Me.cmbBuadRate.Location = New System.Drawing.Point(128, 16)
        Me.cmbBuadRate.Name = "cmbBuadRate"
        Me.cmbBuadRate.Size = New System.Drawing.Size(112, 20)
        Me.cmbBuadRate.TabIndex = 1
        '
        'cmbPortName
        '
        Me.cmbPortName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPortName.FormattingEnabled = True
        Me.cmbPortName.Location = New System.Drawing.Point(16, 16)
        Me.cmbPortName.Name = "cmbPortName"
        Me.cmbPortName.Size = New System.Drawing.Size(96, 20)
        Me.cmbPortName.TabIndex = 0
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(444, 24)
        Me.ConnectButton.Name = "ConnectButton"
        Me.ConnectButton.Size = New System.Drawing.Size(112, 24)
        Me.ConnectButton.TabIndex = 13
        Me.ConnectButton.Text = "接続"
        Me.ConnectButton.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.SynchronizingObject = Me
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.SynchronizingObject = Me
        '
        'Timer3
        '
        Me.Timer3.Enabled = True
        Me.Timer3.SynchronizingObject = Me
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "個人データ"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(232, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 16)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "測定データ"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(463, 66)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(93, 23)
        Me.Button1.TabIndex = 16
        Me.Button1.Text = "クリア"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ElementHost1
        '
        Me.ElementHost1.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost1.Name = "ElementHost1"
        Me.ElementHost1.Size = New System.Drawing.Size(200, 100)
        Me.ElementHost1.TabIndex = 0
        Me.ElementHost1.Text = "ElementHost1"
        Me.ElementHost1.Child = Nothing
        '
        'DF870Comm1
        '
        Me.DF870Comm1.Age = 5
        Me.DF870Comm1.BaudRate = DF870CommControl.DF870Comm.BAUD_RATE.BR_9600
        Me.DF870Comm1.BHeight = 100.0!
        Me.DF870Comm1.ClothesRevise = 0.0!
        Me.DF870Comm1.CT_Measure = CType(0, Long)
        Me.DF870Comm1.CT_Offset = CType(0, Long)
        Me.DF870Comm1.Debug_Mode = 0
        Me.DF870Comm1.DFxxx = 0
        Me.DF870Comm1.DXA_Offset = 0.0!
        Me.DF870Comm1.End_Date = New Date(2018, 11, 30, 0, 0, 0, 0)
        Me.DF870Comm1.ID = 0
        Me.DF870Comm1.Imp_100k_ArmZ = 0.0!
        Me.DF870Comm1.Imp_100k_LA_Trunk = 0.0!
        Me.DF870Comm1.Imp_100k_LeftArm = 0.0!
        Me.DF870Comm1.Imp_100k_LeftLeg = 0.0!
        Me.DF870Comm1.Imp_100k_LL_Trunk = 0.0!
        Me.DF870Comm1.Imp_100k_RA_Trunk = 0.0!
        Me.DF870Comm1.Imp_100k_RightArm = 0.0!
        Me.DF870Comm1.Imp_100k_RightLeg = 0.0!
        Me.DF870Comm1.Imp_100k_RL_Trunk = 0.0!
        Me.DF870Comm1.Imp_100k_Trunk = 0.0!
        Me.DF870Comm1.Imp_20k_ArmZ = 0.0!
        Me.DF870Comm1.Imp_20k_LA_Trunk = 0.0!
        Me.DF870Comm1.Imp_20k_LeftArm = 0.0!
        Me.DF870Comm1.Imp_20k_LeftLeg = 0.0!
        Me.DF870Comm1.Imp_20k_LL_Trunk = 0.0!
        Me.DF870Comm1.Imp_20k_RA_Trunk = 0.0!
        Me.DF870Comm1.Imp_20k_RightArm = 0.0!
        Me.DF870Comm1.Imp_20k_RightLeg = 0.0!
        Me.DF870Comm1.Imp_20k_RL_Trunk = 0.0!
        Me.DF870Comm1.Imp_20k_Trunk = 0.0!
        Me.DF870Comm1.PortOpen = False
        Me.DF870Comm1.Protect = ""
        Me.DF870Comm1.Sex = 0
        Me.DF870Comm1.Waist = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 631)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.grpSetting)
        Me.Controls.Add(Me.FG_Personal)
        Me.Controls.Add(Me.FG_Data)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "DF870通信ソフト"
        CType(Me.FG_Personal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FG_Data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSetting.ResumeLayout(False)
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Timer2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Timer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FG_Personal As DataGridView
    Friend WithEvents FGP_Item As DataGridViewTextBoxColumn
    Friend WithEvents FGP_SetVal As DataGridViewTextBoxColumn
    Friend WithEvents FG_Data As DataGridView
    Friend WithEvents FGD_Item As DataGridViewTextBoxColumn
    Friend WithEvents FGD_Measure As DataGridViewTextBoxColumn
    Friend WithEvents FGD_Judge As DataGridViewTextBoxColumn
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents Timer2 As System.Timers.Timer
    Friend WithEvents Timer3 As System.Timers.Timer
    Friend WithEvents grpSetting As GroupBox
    Friend WithEvents cmbBuadRate As ComboBox
    Friend WithEvents cmbPortName As ComboBox
    Friend WithEvents ConnectButton As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents ElementHost1 As Integration.ElementHost
    Friend WithEvents DF870Comm1 As DF870CommControl.DF870Comm
End Class
