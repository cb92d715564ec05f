' Runs a form that links the DF870Comm1 device control to two CSV files kept beside the
' executable. Timer1 polls the settings CSV's write time and splits its first line into six
' values, and Timer2 waits until the control reports WM_WEIGHT and then sends those values as
' personal data. When DataFixed reports WM_COMPLETE, データ取込 copies the control's results into 測定データ
' and 判定データ, データ表示 fills the two grids, and Timer3 writes one quoted record to the data CSV,
' retrying while that file cannot be opened. The M_, P_ and D_ constants tie array slots, grid
' rows and CSV columns together.
Imports System.IO
Public Class Form1

#Region "Property"
    Private ファイルオブジェクト As Object
    ''' <summary>
    ''' Write time of the settings file as last read. Timer1 rereads the file only when the current
    ''' write time is later than this.
    ''' </summary>
    Private 前回更新時間 As DateTime
    ''' <summary>
    ''' Value of 前回更新時間 before the latest reread. Timer2 restores it when a send fails, so the same
    ''' file is seen as changed again on Timer1's next check.
    ''' </summary>
    Private 待避更新時間 As DateTime
    ''' <summary>
    ''' Filled by Timer1 from comma-separated fields, in the order sex, age, height, waist, clothing
    ''' correction and measurement number. Only slots 0 to 5 are ever written.
    ''' </summary>
    Private 設定値(6) As String
    ''' <summary>
    ''' True from the moment Timer2 sends personal data until the control reaches WM_WAIT_MEAKEY or
    ''' a communication error is reported. While it is set, errors are labelled WM_SEND_GUEST.
    ''' </summary>
    Private 個人情報送信 As Boolean
    ''' <summary>
    ''' Set when the data CSV could not be opened for writing. While True, DataFixed refuses new
    ''' results and Timer3 keeps retrying the write.
    ''' </summary>
    Private ファイルオープン中 As Boolean

    ''' <summary>
    ''' Counts WM_COMPLETE events since the last WM_WEIGHT, so that only one of each run of
    ''' completions is processed.
    ''' </summary>
    Private 回数 As Integer

    Public ポート番号 As Integer
    Public ポート(16) As Integer
    Public ポート数 As Integer

    Public パス名 As String
    ''' <summary>
    ''' While ポートチェック中 is True, an ERR_PORT clears エラーなし instead of showing a message and closing
    ''' the port.
    ''' </summary>
    Public ポートチェック中 As Boolean
    Public エラーなし As Boolean
    ''' <summary>
    ''' True only while Form_Load runs, so a communication error raised during setup is reported
    ''' with the WRITE_CHECK state.
    ''' </summary>
    Public ロード中 As Boolean

    Public 設定ファイル As String
    Public 書込ファイル As String
    Public データファイル As String

    Public 性別配列(1) As String
    Public 実行成功 As Boolean
    Public 設定ポート As Integer
    Public 測定日 As Date
    Public BMI判定 As Object
    Public 体脂肪率判定 As Object
    Public VFA判定 As Object
    Public 筋肉判定 As Object

    ''' <summary>
    ''' Indexed by the M_ constants. The size 54 covers M_PNO (49), and the same slots in 判定データ hold
    ''' judgments for the matching measurement.
    ''' </summary>
    Public 測定データ(53) As Single
    ''' <summary>
    ''' Judgment codes are 1-based. 表示データ作成 subtracts 1 before indexing the eight-entry judgment
    ''' arrays, so valid codes are 1 to 8.
    ''' </summary>
    Public 判定データ(53) As Integer
    Public 個人データ(3) As Single
    Public DQ As String
    Public CO As String
    Public DQ_CO As String

    'DF870検診計用定数
    '=========================================================
    '個人データ用定数
    '=========================================================
    Public Const P_HEIGHT As Integer = 0
    ''' <summary>
    ''' The P_ constants are row indices in FG_Personal, in the order Form_Load adds the rows. P_DXA
    ''' has no row.
    ''' </summary>
    Public Const P_WAIST As Integer = 1
    Public Const P_AGE As Integer = 2
    Public Const P_SEX As Integer = 3
    Public Const P_DXA As Integer = 4

    '=======================================
    '測定データ表示順定数（左から順番に作成）
    '=======================================
    Public Const D_WEIGHT As Integer = 0     '体重
    ''' <summary>
    ''' The D_ constants are row indices in FG_Data. D_WEIGHT to D_WATER are the 24 rows Form_Load
    ''' adds in this order, and the constants above D_WATER have no row.
    ''' </summary>
    Public Const D_BMI As Integer = 1        'BMI
    Public Const D_FAT_P As Integer = 2      '体脂肪率
    Public Const D_RA_FAT As Integer = 3     '右腕部脂肪率
    Public Const D_LA_FAT As Integer = 4     '左腕部脂肪率
    Public Const D_RL_FAT As Integer = 5     '右脚部脂肪率
    Public Const D_LL_FAT As Integer = 6     '左脚部脂肪率
    Public Const D_VFA As Integer = 7        '内臓脂肪率

    Public Const D_SKEL As Integer = 8       '骨格筋量
    Public Const D_RA_SKEL As Integer = 9    '右腕部骨格筋量
    Public Const D_LA_SKEL As Integer = 10    '左腕部骨格筋量
    Public Const D_RL_SKEL As Integer = 11    '右脚部骨格筋量
    Public Const D_LL_SKEL As Integer = 12    '左脚部骨格筋量
    Public Const D_MUS As Integer = 13        '骨格筋率
    Public Const D_RA_MUS As Integer = 14     '右腕部骨格筋率
    Public Const D_LA_MUS As Integer = 15     '左腕部骨格筋率
    Public Const D_RL_MUS As Integer = 16     '右脚部骨格筋率
    Public Const D_LL_MUS As Integer = 17     '左脚部骨格筋率
    Public Const D_AL_LEAN As Integer = 18    '四肢除脂肪量
    Public Const D_SMI As Integer = 19        'SMI
    Public Const D_TAISYA As Integer = 20     '基礎代謝量
    Public Const D_B_TAISYA As Integer = 21   '基礎代謝基準値

    Public Const D_BONE As Integer = 22       '骨量
    Public Const D_WATER As Integer = 23      '水分量

    Public Const D_FAT As Integer = 24        '脂肪量
    Public Const D_LEAN As Integer = 25       '体除脂肪量
    Public Const D_T_FAT As Integer = 26      '体幹部脂肪量
    Public Const D_T_FAT_P As Integer = 27    '体幹部脂肪率
    Public Const D_T_SKEL As Integer = 28     '体幹部骨格筋量
    Public Const D_T_SKEL_P As Integer = 29   '体幹部骨格筋率
    Public Const D_T_LEAN As Integer = 30     '体幹部除脂肪量

    Public Const D_OI As Integer = 31     '内臓脂肪指数
    Public Const D_BJ As Integer = 32     '基礎代謝判定
    Public Const D_SERIAL As Integer = 33 '機器識別
    Public Const D_PNO As Integer = 34    '測定番号
    Public Const D_MAX As Integer = 23    '差し引き

    '=====================================================================
    ' ゲストデータ
    '=====================================================================
    Public Const M_M_YEAR As Integer = 0     'データ開始年
    ''' <summary>
    ''' The M_ constants index 測定データ and 判定データ. ゲストデータ書込 walks ranges of them, so their numeric
    ''' order is also the CSV column order.
    ''' </summary>
    Public Const M_M_MONTH As Integer = 1    'データ開始月
    Public Const M_M_DAY As Integer = 2      'データ開始日
    Public Const M_SEX As Integer = 3        '性別
    Public Const M_AGE As Integer = 4        '年令
    Public Const M_HEIGHT As Integer = 5     '身長
    Public Const M_WAIST As Integer = 6      'ウェスト
    Public Const M_WEIGHT As Integer = 7     '体重
    Public Const M_BMI As Integer = 8        'BMI
    Public Const M_FP As Integer = 9         '体脂肪率
    Public Const M_RAFP As Integer = 10      '右腕体脂肪率
    Public Const M_LAFP As Integer = 11      '左腕体脂肪率
    Public Const M_RLFP As Integer = 12      '右脚体脂肪率
    Public Const M_LLFP As Integer = 13      '左脚体脂肪率
    Public Const M_VFA As Integer = 14       '内臓脂肪面積
    Public Const M_SW As Integer = 15        '骨格筋量
    Public Const M_RASW As Integer = 16      '右腕骨格筋量
    Public Const M_LASW As Integer = 17      '左腕部骨格筋量
    Public Const M_RLSW As Integer = 18      '右脚部骨格筋量
    Public Const M_LLSW As Integer = 19      '左脚部骨格筋量
    Public Const M_SP As Integer = 20        '骨格筋率
    Public Const M_RASP As Integer = 21      '右腕部骨格筋率
    Public Const M_LASP As Integer = 22      '左腕部骨格筋率
    Public Const M_RLSP As Integer = 23      '右脚部骨格筋率
    Public Const M_LLSP As Integer = 24      '左脚部骨格筋率
    Public Const M_BM As Integer = 25        '基礎代謝量
    Public Const M_SBM As Integer = 26       '基礎代謝基準値
    Public Const M_BW As Integer = 27        '推定骨量
    Public Const M_WW As Integer = 28        '推定体内水分量
    Public Const M_TFP As Integer = 29       '体幹部脂肪率
    Public Const M_TSP As Integer = 30       '体幹部骨格筋率
    Public Const M_OI As Integer = 31        '隠れ肥満指数
    Public Const M_FW As Integer = 32        '体脂肪量[kg]
    Public Const M_RAFW As Integer = 33      '右腕脂肪量
    Public Const M_LAFW As Integer = 34      '左腕脂肪量
    Public Const M_RLFW As Integer = 35      '右脚脂肪量
    Public Const M_LLFW As Integer = 36      '左脚脂肪量
    Public Const M_LNW As Integer = 37       '除脂肪量
    Public Const M_RALNW As Integer = 38     '右腕除脂肪量
    Public Const M_LALNW As Integer = 39     '左腕除脂肪量
    Public Const M_RLLNW As Integer = 40     '右脚除脂肪量
    Public Const M_LLLNW As Integer = 41     '左脚除脂肪量
    Public Const M_TFW As Integer = 42       '体幹脂肪量
    Public Const M_TSW As Integer = 43       '体幹骨格筋量
    Public Const M_TLNW As Integer = 44      '体幹除脂肪量
    Public Const M_ALLNW As Integer = 45     '四肢除脂肪量
    Public Const M_SMI As Integer = 46       '四肢骨格筋量指数
    Public Const M_BJ As Integer = 47        '基礎代謝判定
    Public Const M_EX As Integer = 48        '機器識別
    Public Const M_PNO As Integer = 49       '測定番号
    ''' <summary>
    ''' Offset added to an M_ index to ask 表示データ作成 for the judgment text instead of the value. For
    ''' example, M_BMI + M_JDGMAX = 58 selects the BMI judgment.
    ''' </summary>
    Public Const M_JDGMAX As Integer = 50    '判定開始番号

    Public Const S_Version = "1.00"
#End Region

    ''' <summary>
    ''' The baud list must be filled before the saved index is applied, and Form_Load runs last,
    ''' once the combo boxes are set up.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim portName As String
        Dim buadrate As BuadRateItem

        ' DLLのロードができない場合にエラーへの対応を行う
        '-------------------------------------------------------
        Try
            ' A missing DLL only produces a message, and loading continues. Any later use of
            ' DF870Comm1 then depends on the control being available by other means.
            System.Reflection.Assembly.LoadFrom("DF870CommControl.dll")
        Catch ex As FileNotFoundException
            MessageBox.Show("DF870CommControl.dllが見つかりません", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' 前回実行時から保存された設定をロードする
        '-------------------------------------------------------
        My.Settings.Reload()

        ' コンピュータで使用可能なシリアルポートをすべて取得する
        Dim ComPorts() As String = System.IO.Ports.SerialPort.GetPortNames()

        ' コンピュータで使用可能なシリアルポートをコンボボックスを表示する
        cmbPortName.Items.Clear()
        For Each portName In ComPorts
            cmbPortName.Items.Add(portName)
        Next
        ' With no serial ports found nothing is selected, which ConnectButton_Click checks before
        ' opening.
        If cmbPortName.Items.Count > 0 Then
            cmbPortName.SelectedIndex = 0
        End If

        ' ボーレートの選択リスト
        cmbBuadRate.Items.Clear()
        ' The order of these seven items is the meaning of the saved My.Settings.BuadRate index: 0
        ' is 2400 bps and 6 is 115200 bps. Reordering them changes which rate a saved index
        ' restores.
        buadrate = New BuadRateItem()
        buadrate.NAME = "2400bps"
        buadrate.BAUDRATE = 2400
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "4800bps"
        buadrate.BAUDRATE = 4800
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "9600bps"
        buadrate.BAUDRATE = 9600
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "19200bps"
        buadrate.BAUDRATE = 19200
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "38400bps"
        buadrate.BAUDRATE = 38400
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "57600bps"
        buadrate.BAUDRATE = 57600
        cmbBuadRate.Items.Add(buadrate)
        buadrate = New BuadRateItem()
        buadrate.NAME = "115200bps"
        buadrate.BAUDRATE = 115200
        cmbBuadRate.Items.Add(buadrate)

        ' The saved index must be between -1 and 6, because setting a SelectedIndex outside the
        ' seven items throws.
        cmbBuadRate.SelectedIndex = My.Settings.BuadRate
        ' フォームロード
        Form_Load()

    End Sub

    ''' <summary>
    ''' Closes the port before saving, so the baud index chosen at the last connect is persisted
    ''' even if the user never disconnected.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If DF870Comm1.PortOpen Then
            DF870Comm1.PortOpen = False
        End If
        ' アプリケーション終了時に現在の設定を保存する
        '-------------------------------------------------------
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Toggles the connection. When the port is open it closes it. Otherwise it applies the
    ''' selected port and baud rate, records the baud index for saving on close, and opens the port.
    ''' </summary>
    Private Sub ConnectButton_Click(sender As Object, e As EventArgs) Handles ConnectButton.Click
        If DF870Comm1.PortOpen Then
            ' ポートを閉じる
            DF870Comm1.PortOpen = False
            ConnectButton.Text = "接続"
            ' ボタンのラベルを元に戻した上で処理を抜ける
            Return
        End If

        ' SelectedItem is Nothing when no serial port was found: there is nothing to open.
        If cmbPortName.SelectedItem Is Nothing Then Return
        DF870Comm1.PortName = cmbPortName.SelectedItem.ToString()

        ' コンボボックスから選択されたボーレートを取得
        Dim itm As BuadRateItem
        ' The items are always BuadRateItem instances added in Form1_Load, so the cast succeeds
        ' while an item is selected.
        itm = DirectCast(cmbBuadRate.SelectedItem, BuadRateItem)

        ' DF870CommControlにボーレートを設定する
        DF870Comm1.BaudRate = itm.BAUDRATE

        ' ボーレートを保存する
        My.Settings.BuadRate = cmbBuadRate.SelectedIndex

        ' Opening can throw, for example when the port is busy. The message is shown and the
        ' button keeps its 接続 label, because the label changes only after PortOpen reads back
        ' True.
        Try
            ' このタイミングでシリアルポートを開く
            DF870Comm1.PortOpen = True

            If DF870Comm1.PortOpen Then
                ConnectButton.Text = "切断"
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Blanks the value column of the personal grid and the value and judgment columns of the data
    ''' grid. It leaves the row labels and the arrays untouched.
    ''' </summary>
    Private Sub cmd_Clear_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim i As Integer
        For i = P_HEIGHT To P_SEX
            FG_Personal.Rows(i).Cells(1).Value = String.Empty
        Next
        ' P_HEIGHT To P_SEX and D_WEIGHT To D_WATER cover exactly the rows added in Form_Load. These
        ' loops must widen if rows are added.
        For i = D_WEIGHT To D_WATER
            FG_Data.Rows(i).Cells(1).Value = String.Empty
            FG_Data.Rows(i).Cells(2).Value = String.Empty
        Next i

    End Sub

    ''' <summary>
    ''' Handles the control's progress events. WM_WEIGHT reopens the settings-file watch, and
    ''' WM_COMPLETE imports, shows and schedules the write of a finished measurement.
    ''' </summary>
    Private Sub Comm1_DataFixed(WorkingMode As Integer) Handles DF870Comm1.DataFixed

        With DF870Comm1
            Select Case WorkingMode
                ' WM_WEIGHT resumes polling of the settings file and rearms the OK counter.
                Case .WM_WEIGHT
                    Timer1.Enabled = True
                    回数 = 0
                Case .WM_COMPLETE      '測定データが確定した
                    回数 = 回数 + 1
                    ' Only the first WM_COMPLETE after a reset is processed. The 2nd and 3rd are
                    ' ignored, and the 3rd resets the count. With no WM_WEIGHT in between, the
                    ' 1st, 4th, 7th and so on are taken.
                    If 回数 > 1 Then
                        If 回数 = 3 Then
                            回数 = 0
                        End If
                    Else
                        ' Stops the settings polling and any pending send while the result is
                        ' handled. Timer1 restarts on the next WM_WEIGHT.
                        Timer1.Enabled = False
                        Timer2.Enabled = False
                        ' A previous write is still waiting for the data CSV. After the user
                        ' confirms the warning, Exit Select skips this result entirely, so it is
                        ' neither shown nor written.
                        If ファイルオープン中 = True Then
                            If MsgBox("データ読み出しファイル.csvが開かれています。" + ControlChars.CrLf + "ファイルを閉じてから再度測定して下さい。", vbCritical, "ファイルの書き込みエラー") = vbOK Then
                                Exit Select
                            End If
                        End If

                        データ取込()
                        データ表示()
                        ' Clear_Property runs after データ取込 has copied every value, so clearing the
                        ' control loses nothing already stored.
                        DF870Comm1.Clear_Property()
                        ' The CSV write is deferred to Timer3 (20 ms), so the file work does not
                        ' run inside this device event.
                        Timer3.Enabled = True

                    End If
            End Select
        End With

        Exit Sub

    End Sub

    Private Sub Comm1_Ready(WorkingMode As Integer) Handles DF870Comm1.Ready
        ' Reaching WM_WAIT_MEAKEY after a send clears the flag, so later errors are no longer reported
        ' as WM_SEND_GUEST.
        If WorkingMode = DF870Comm1.WM_WAIT_MEAKEY And 個人情報送信 = True Then
            個人情報送信 = False
        End If
    End Sub

    ''' <summary>
    ''' Handles errors from the control. Timeout, BCC and NAK errors show the state and error code,
    ''' ERR_E2 resumes polling, and ERR_PORT either flags a port check or drops the connection.
    ''' </summary>
    Private Sub Comm1_WorkingError(ErrCode As Integer) Handles DF870Comm1.WorkingError
        Dim 処理 As Integer

        Select Case ErrCode
            Case DF870Comm1.ERR_TIMEOUT,
                DF870Comm1.ERR_BCC,
                DF870Comm1.ERR_NAK
                ' State shown in the message: WRITE_CHECK during startup, WM_SEND_GUEST while personal
                ' data is being sent, otherwise the control's current mode. The send flag is
                ' cleared so WM_SEND_GUEST is reported once.
                If ロード中 = True Then
                    処理 = DF870Comm1.WRITE_CHECK
                ElseIf 個人情報送信 = True Then
                    個人情報送信 = False
                    処理 = DF870Comm1.WM_SEND_GUEST
                Else
                    処理 = DF870Comm1.WorkingMode
                End If
                MsgBox("通信エラーが発生しました。接続を確認して下さい。" & ControlChars.CrLf & "発生状態：" & 処理 & "　　エラーコード：" & DF870Comm1.ErrorCode, vbCritical, "通信エラー")
            ' ERR_E2 only restarts the settings-file polling.
            Case DF870Comm1.ERR_E2
                Timer1.Enabled = True
            ' Outside a port check, a port error closes the port and resets the button, so the
            ' user must reconnect with ConnectButton.
            Case DF870Comm1.ERR_PORT
                If ポートチェック中 = True Then
                    エラーなし = False
                Else
                    MsgBox("通信エラー")
                    DF870Comm1.PortOpen = False
                    ConnectButton.Text = "接続"
                End If
            ' Any other error code is ignored.
            Case Else
        End Select
    End Sub

    Private Sub Form1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles Me.MouseDoubleClick
        ' The text is literal and does not read S_Version, which holds the same "1.00".
        MessageBox.Show("バージョンは1.00です。")
    End Sub

    '===========================================================================
    ' 初期処理
    '===========================================================================
    '--------------------------------------------------------------------------------
    ' フォームロード時処理
    '--------------------------------------------------------------------------------
    Private Sub Form_Load()

        パス名 = GetAppPath()
        ' Ensures a trailing backslash, so plain concatenation with the file names below gives a
        ' valid path.
        If Strings.Right(パス名, 1) <> "\" Then
            パス名 = パス名 & "\"
        End If
        設定ファイル = パス名 & "設定書き込みファイル.csv"
        データファイル = パス名 & "データ読み出しファイル.csv"
        ' Dir returns an empty string when the file is absent. Only then is the settings file
        ' created, with a one-line header, so that the GetLastWriteTime calls have a file to read.
        If Dir(設定ファイル) = String.Empty Then
            FileOpen(1, 設定ファイル, OpenMode.Append)
            Print(1, "設定書込ファイル")
            FileClose(1)
        End If
        ファイルオブジェクト = CreateObject("Scripting.FileSystemObject")
        ' DQ is a single quote character. DQ_CO (quote, comma, quote) closes one quoted CSV field
        ' and opens the next.
        DQ = """"
        CO = ","
        DQ_CO = DQ & "," & DQ

        '判定内容配列設定
        BMI判定 = {"低体重", "低体重", "普通体重", "普通体重", "肥満1度", "肥満2度", "肥満3度", "肥満4度"}
        体脂肪率判定 = {"非肥満", "非肥満", "非肥満", "非肥満", "軽度肥満", "軽度肥満", "中等度肥満", "重度肥満"}
        ' Each judgment array has eight entries, indexed by the device's judgment code minus 1.
        ' For example, code 5 in 体脂肪率判定 gives 軽度肥満.
        VFA判定 = {"非肥満", "非肥満", "非肥満", "非肥満", "注意", "注意", "注意", "要注意"}
        筋肉判定 = {"低い", "低い", "標準", "標準", "やや高い", "やや高い", "高い", "高い"}

        ' タイマー初期設定
        ロード中 = True
        ' System.Timers intervals are in milliseconds: 100 ms for settings polling and sending,
        ' and 20 ms for the CSV retry. All three start disabled and are enabled by device events.
        Timer1.Interval = 100.0
        Timer2.Interval = 100.0
        Timer3.Interval = 20.0
        Timer1.Enabled = False
        Timer2.Enabled = False
        Timer3.Enabled = False
        ' The handlers are attached here once. Attaching them a second time would run each tick
        ' handler twice.
        AddHandler Timer1.Elapsed, AddressOf Timer1_Tick
        AddHandler Timer2.Elapsed, AddressOf Timer2_Tick
        AddHandler Timer3.Elapsed, AddressOf Timer3_Tick

        前回更新時間 = File.GetLastWriteTime(設定ファイル)

        '個人データ表示設定
        FG_Personal.EnableHeadersVisualStyles = False
        ' The row order must match the P_ constants, because データ表示 and cmd_Clear_Click address
        ' rows by those indices.
        GView_Add_Row(FG_Personal, "身長")
        GView_Add_Row(FG_Personal, "ウエスト")
        GView_Add_Row(FG_Personal, "年齢")
        GView_Add_Row(FG_Personal, "性別")
        FG_Personal.Columns("FGP_Item").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FG_Personal.Columns("FGP_SetVal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        FG_Personal.Columns("FGP_Item").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Personal.Columns("FGP_SetVal").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Personal.ColumnHeadersDefaultCellStyle.BackColor = Color.LightYellow
        FG_Personal.Columns(0).DefaultCellStyle.BackColor = Color.LightYellow
        FG_Personal.ClearSelection()

        '測定データ表示設定
        FG_Data.EnableHeadersVisualStyles = False
        ' The row order must match D_WEIGHT through D_WATER, one row each.
        GView_Add_Row(FG_Data, "体重")
        GView_Add_Row(FG_Data, "BMI")
        GView_Add_Row(FG_Data, "体脂肪率")
        GView_Add_Row(FG_Data, "右腕の脂肪率")
        GView_Add_Row(FG_Data, "左腕の脂肪率")
        GView_Add_Row(FG_Data, "右脚の脂肪率")
        GView_Add_Row(FG_Data, "左脚の脂肪率")
        GView_Add_Row(FG_Data, "内臓脂肪指数")
        GView_Add_Row(FG_Data, "骨格筋量")
        GView_Add_Row(FG_Data, "右腕の骨格筋量")
        GView_Add_Row(FG_Data, "左腕の骨格筋量")

        GView_Add_Row(FG_Data, "右脚の骨格筋量")
        GView_Add_Row(FG_Data, "左脚の骨格筋量")
        GView_Add_Row(FG_Data, "骨格筋率")
        GView_Add_Row(FG_Data, "右腕の骨格筋率")
        GView_Add_Row(FG_Data, "左腕の骨格筋率")
        GView_Add_Row(FG_Data, "右脚の骨格筋率")
        GView_Add_Row(FG_Data, "左脚の骨格筋率")
        GView_Add_Row(FG_Data, "四肢の除脂肪量")
        GView_Add_Row(FG_Data, "SMI")
        GView_Add_Row(FG_Data, "基礎代謝量")
        GView_Add_Row(FG_Data, "基礎代謝基準値")
        GView_Add_Row(FG_Data, "推定骨量")
        GView_Add_Row(FG_Data, "水分量")
        FG_Data.Columns("FGD_Item").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        FG_Data.Columns("FGD_Measure").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        FG_Data.Columns("FGD_Judge").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Data.Columns("FGD_Item").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Data.Columns("FGD_Measure").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Data.Columns("FGD_Judge").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        FG_Data.ColumnHeadersDefaultCellStyle.BackColor = Color.LightYellow
        FG_Data.Columns(0).DefaultCellStyle.BackColor = Color.LightYellow
        FG_Data.ClearSelection()

        ' Selects the DF870 device variant on the control before any measurement events are
        ' handled.
        DF870Comm1.DFxxx = DF870Comm1.DEF_DF870
        回数 = 0
        ロード中 = False
    End Sub
    '-------------------------------------------------------------------------------------
    'DataGridView:行の追加
    '(引数)g_view：対象のDataGridView
    '(引数)str：追加する行の最初のセルに表示する文字列
    '-------------------------------------------------------------------------------------
    Private Sub GView_Add_Row(ByVal g_view As DataGridView, ByVal str As String)
        ' Puts the label in column 0 of the row just added. Column 1 later takes the value, and
        ' column 2 in FG_Data takes the judgment.
        g_view.Rows.Add() '行の追加
        Dim cnt As Integer = g_view.Rows.Count - 1
        g_view.Rows(cnt).Cells(0).Value = str
    End Sub

    '---------------------------------------------------------------------------
    ' Timer1イベント。
    ' 最終更新日付が異なったら、設定書き込みファイルの内容を読み込む
    '---------------------------------------------------------------------------
    Private Sub Timer1_Tick(sender As Object, e As System.Timers.ElapsedEventArgs)
        ' The timer stops itself first, so a slow file read cannot overlap the next tick. Every
        ' path that does not hand over to Timer2 re-enables it at the end.
        Timer1.Enabled = False
        Dim 番号 As Integer
        Dim 開始位置 As Integer
        Dim 更新時間 As DateTime
        Dim 設定文字列 As String

        更新時間 = File.GetLastWriteTime(設定ファイル)
        設定文字列 = File.GetLastAccessTime(設定ファイル)
        ' Only a write time later than the stored one counts, so saving the file twice within the
        ' same timestamp is seen once.
        If 前回更新時間 < 更新時間 Then
            待避更新時間 = 前回更新時間
            前回更新時間 = 更新時間
            ' Opens the file with shared read access so the program that writes it can keep it
            ' open. Only the first line is read.
            FileOpen(1, 設定ファイル, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            設定文字列 = LineInput(1)
            FileClose(1)

            ' Splits at each comma into 設定値 from slot 0. For example, "1,35,170.5,80,0,12" gives
            ' slots 0 to 5 = 1, 35, 170.5, 80, 0, 12. A trailing comma simply ends the loop,
            ' because the remainder becomes empty.
            Do
                開始位置 = InStr(1, 設定文字列, ",")
                If 開始位置 = 0 Then
                    If 設定文字列 = String.Empty Then
                        Exit Do
                    End If
                    '測定番号を結合し文字列取出し
                    設定値(番号) = 設定文字列
                    Exit Do
                Else
                    '測定番号を結合し文字列取出し
                    設定値(番号) = Mid(設定文字列, 1, 開始位置 - 1)
                    番号 = 番号 + 1
                    ' At most six fields are taken. With seven or more, the sixth is stored in
                    ' slot 5 when its comma is found, and the rest of the line is ignored.
                    If 番号 = 6 Then
                        Exit Do
                    End If
                End If
                設定文字列 = Mid(設定文字列, 開始位置 + 1)
            Loop Until 設定文字列 = String.Empty
            ' Timer1 stays off after a change while Timer2 sends the values. It restarts only on
            ' WM_WEIGHT or ERR_E2.
            Timer2.Enabled = True
            Exit Sub
        End If

        ' No change was found, so polling continues.
        Timer1.Enabled = True
    End Sub

    '=============================================================================
    'サブルーチン名     ：タイマー処理(Timer2ｲﾍﾞﾝﾄ)
    '検査内容           ：設定されているタイマー値内に設定されている処理を実行する
    '=============================================================================

    Private Sub Timer2_Tick(sender As Object, e As System.Timers.ElapsedEventArgs)
        ' The timer is disarmed at the start and re-armed only while the device is not yet in
        ' WM_WEIGHT. After a send, successful or not, it stays off until Timer1 starts it again.
        Timer2.Enabled = False

        '個人情報を送信する
        With DF870Comm1
            ' Personal data is sent only in the WM_WEIGHT state. Otherwise this retries every
            ' 100 ms until the device reaches it.
            If .WorkingMode = .WM_WEIGHT Then

                ' Val turns an empty or non-numeric field into 0, so a short settings line sends
                ' zeros for the missing items.
                .Sex = Val(設定値(0)) '性別
                .Age = Val(設定値(1)) '年齢
                .BHeight = Val(設定値(2)) '身長
                .Waist = Val(設定値(3)) 'ウェスト
                .ClothesRevise = Val(設定値(4)) '着衣補正
                .CT_Measure = Val(設定値(5)) '測定番号

                個人情報送信 = True

                '個人データ送信が出来ない場合、エラーメッセージを表示し設定変更前の時刻にもどし
                'タイマー処理の最初の時間チェックを可能にする。（次のファイルへの書きこみチェック）
                If .Send_Guest(.M_GWRITE) = False Then
                    ' Rolling 前回更新時間 back to 待避更新時間 makes the unchanged file look newer again. The
                    ' same values are resent after the next WM_WEIGHT restarts Timer1.
                    If MsgBox("測定者の個人情報が送信出来ません。" + ControlChars.CrLf _
                        + "もう一度体重を測定してください。" + ControlChars.CrLf _
                        + "個人情報を送信する場合は、着衣補正設定画面で待機してください。", vbCritical, "操作エラー") = vbOK Then
                        前回更新時間 = 待避更新時間
                    End If
                End If
            Else
                ' The device is not ready for personal data yet, so the timer checks again after
                ' 100 ms.
                Timer2.Enabled = True
            End If
        End With
    End Sub
    ''' <summary>
    ''' Writes the CSV record. While the data file stays locked, ファイルオープン中 remains True and the
    ''' timer re-arms, retrying every 20 ms until a write succeeds.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As System.Timers.ElapsedEventArgs)
        Timer3.Enabled = False
        ゲストデータ書込()
        If ファイルオープン中 = True Then
            Timer3.Enabled = True
        End If
    End Sub

    '=========================================================================================
    '機能：データ取込み
    '=========================================================================================
    Public Sub データ取込()
        ' Copies every result from the control into 測定データ, and the judgment codes into 判定データ at
        ' the same M_ index. It must run before Clear_Property, which DataFixed calls next.
        With DF870Comm1
            測定データ(M_M_YEAR) = Year(.M_Date)                  '測定年
            測定データ(M_M_MONTH) = Month(.M_Date)                '測定月
            測定データ(M_M_DAY) = DateAndTime.Day(.M_Date)                 '測定日
            測定日 = .M_Date                                      '測定日（日付型）
            測定データ(M_SEX) = .Sex                              '性別
            測定データ(M_AGE) = .Age                              '年令
            測定データ(M_HEIGHT) = .BHeight                       '身長
            測定データ(M_WAIST) = .Waist                          'ウェスト
            測定データ(M_WEIGHT) = .Weight                        '体重
            測定データ(M_BMI) = .BMI                              'BMI
            測定データ(M_FP) = .FatP                              '体脂肪率
            測定データ(M_RAFP) = .RightArm_FatP                   '右腕体脂肪率
            測定データ(M_LAFP) = .LeftArm_FatP                    '左腕体脂肪率
            測定データ(M_RLFP) = .RightLeg_FatP                   '右脚体脂肪率
            測定データ(M_LLFP) = .LeftLeg_FatP                    '左脚体脂肪率
            測定データ(M_VFA) = .VFA                              '内臓脂肪面積
            測定データ(M_SW) = .SkeletalW                         '骨格筋量
            測定データ(M_RASW) = .RightArm_SkelW                  '右腕部骨格筋量
            測定データ(M_LASW) = .LeftArm_SkelW                   '左腕部骨格筋量
            測定データ(M_RLSW) = .RightLeg_SkelW                  '右脚部骨格筋量
            測定データ(M_LLSW) = .LeftLeg_SkelW                   '左脚部骨格筋量
            測定データ(M_SP) = .SkeletalP                         '骨格筋率
            測定データ(M_RASP) = .RightArm_SkelP                  '右腕部骨格筋率
            測定データ(M_LASP) = .LeftArm_SkelP                   '左腕部骨格筋率
            測定データ(M_RLSP) = .RightLeg_SkelP                  '右脚部骨格筋率
            測定データ(M_LLSP) = .LeftLeg_SkelP                   '左脚部骨格筋率
            測定データ(M_BM) = .BMetabolic                        '基礎代謝量
            測定データ(M_SBM) = .St_BMetabolic                    '基礎代謝基準値
            測定データ(M_BW) = .BoneW                             '推定骨量
            測定データ(M_WW) = .WaterW                            '推定体内水分量
            測定データ(M_FW) = .FatW                              '体脂肪量[kg]
            測定データ(M_RAFW) = .RightArm_FatW                   '右腕脂肪量
            測定データ(M_LAFW) = .LeftArm_FatW                    '左腕脂肪量
            測定データ(M_RLFW) = .RightLeg_FatW                   '右脚脂肪量
            測定データ(M_LLFW) = .LeftLeg_FatW                    '左脚脂肪量
            測定データ(M_LNW) = .LeanW                            '除脂肪量
            測定データ(M_RALNW) = .RightArm_LeanW                 '右腕除脂肪量
            測定データ(M_LALNW) = .LeftArm_LeanW                  '左腕除脂肪量
            測定データ(M_RLLNW) = .RightLeg_LeanW                 '右脚除脂肪量
            測定データ(M_LLLNW) = .LeftLeg_LeanW                  '左脚除脂肪量
            測定データ(M_TLNW) = .Trunk_LeanW                     '体幹除脂肪量
            測定データ(M_ALLNW) = .ArmLeg_LeanW                   '四肢除脂肪量
            測定データ(M_SMI) = .SMI                              '四肢骨格筋量指数
            測定データ(M_TFW) = .Trunk_FatW                       '体幹脂肪量
            測定データ(M_TFP) = .Trunk_FatP                       '体幹脂肪率
            測定データ(M_TSW) = .Trunk_SkelW                      '体幹部骨格筋量
            測定データ(M_TSP) = .Trunk_SkelP                      '体幹部骨格筋率
            測定データ(M_OI) = .Obesity                           '隠れ肥満指数
            測定データ(M_BJ) = .Body_Judgment                     '基礎代謝判定
            測定データ(M_EX) = .SerialNumber                      '機器識別
            測定データ(M_PNO) = .Personal_Num                     '測定番号

            '判定データ設定
            判定データ(M_BMI) = .BMI_Judgment
            判定データ(M_FP) = .FatP_Judgment
            判定データ(M_RAFP) = .RightArm_FatP_Judgment
            判定データ(M_LAFP) = .LeftArm_FatP_Judgment
            判定データ(M_RLFP) = .RightLeg_FatP_Judgment
            判定データ(M_LLFP) = .LeftLeg_FatP_Judgment
            判定データ(M_VFA) = .VFA_Judgment
            判定データ(M_SP) = .SkelP_Judgment
            判定データ(M_RASP) = .RightArm_SkelP_Judgment
            判定データ(M_LASP) = .LeftArm_SkelP_Judgment
            判定データ(M_RLSP) = .RightLeg_SkelP_Judgment
            判定データ(M_LLSP) = .LeftLeg_SkelP_Judgment
            判定データ(M_BM) = .BMetabolic_Judgment
            判定データ(M_TFP) = .Trunk_FatP_Judgment
            判定データ(M_TSP) = .Trunk_SkelP_Judgment
            測定データ(M_OI) = .Obesity
        End With

    End Sub
    '=========================================================================================
    '機能：ゲストデータ書込み
    '定数：なし
    '=========================================================================================
    Private Sub ゲストデータ書込()
        Dim str As String
        Dim i As Integer
        Dim open_error As Boolean
        ' Builds one CSV record of quoted fields. It starts with the measurement date as Y/M/D and
        ' the current time, because the control's time of day is not stored.
        str = DQ & 測定データ(M_M_YEAR) & "/" & 測定データ(M_M_MONTH) & "/" & 測定データ(M_M_DAY) & DQ_CO & DateTime.Now.ToLongTimeString

        ' Values M_SEX to M_WW (indices 3 to 28) are written in index order. Indices 29 to 31 are
        ' not part of this range.
        For i = M_SEX To M_WW
            str = str & DQ_CO & 測定データ(i)
        Next i

        '各判定
        For i = M_BMI To M_VFA
            ' When a measurement is 0, its judgment column is written as "0" instead of the stored
            ' code.
            If 測定データ(i) = 0 Then
                str = str & DQ_CO & "0"
            Else
                str = str & DQ_CO & 判定データ(i)
            End If
        Next i

        For i = M_SP To M_LLSP
            If 測定データ(i) = 0 Then
                str = str & DQ_CO & "0"
            Else
                str = str & DQ_CO & 判定データ(i)
            End If
        Next
        ' The basal metabolism judgment is written without the zero check used for the other
        ' judgments.
        str = str & DQ_CO & 判定データ(M_BM)

        ' Fat masses (32 to 36) are followed by lean masses (37 to 41). Trunk values and SMI are
        ' left out of the record.
        For i = M_FW To M_LLFW
            str = str & DQ_CO & 測定データ(i)
        Next i
        For i = M_LNW To M_LLLNW
            str = str & DQ_CO & 測定データ(i)
        Next i
        ' The final DQ_CO closes the last value's quote, so the record ends with a comma and an
        ' opening quote.
        str = str & DQ_CO

        ' If the open fails, for example while the CSV is held open elsewhere as the message below
        ' assumes, ChkObj sets open_error. Resume Next then continues at the If below with no file
        ' open.
        On Error GoTo ChkObj
        ' OpenMode.Output truncates the file, so the data CSV always holds only the latest
        ' measurement.
        FileOpen(1, データファイル, OpenMode.Output)
        ' open_error is set only by the ChkObj handler. When a retry finds the file still locked,
        ' the method returns quietly, because the user has already been warned.
        If open_error = True Then
            If ファイルオープン中 = True Then
                Exit Sub
            End If
            ' The first failure shows the warning once and sets ファイルオープン中. Timer3 is then
            ' re-armed, and DataFixed refuses new results until the write succeeds.
            If MsgBox("データ読み出しファイル.csvを閉じて下さい。" + ControlChars.CrLf + "ファイルを閉じるとデータが更新されます。", vbCritical, "ファイルの書込エラー") = MsgBoxResult.Ok Then
                ファイルオープン中 = True
                Timer3.Enabled = True
                Exit Sub
            End If
        Else
            ファイルオープン中 = False
        End If

        On Error GoTo 0
        ' Print writes the record without a line terminator.
        Print(1, str)
        FileClose(1)
        Exit Sub

' Any error raised after On Error GoTo ChkObj comes here. Resume Next continues with the statement
' after the failing one.
ChkObj:
        open_error = True
        Resume Next

    End Sub
    '=====================================================================
    ' 体組成データ表示
    '
    '=====================================================================
    Private Sub データ表示()
        Dim g_view As DataGridView

        '個人データ表示
        g_view = FG_Personal
        ' Personal values come from 測定データ as the device reported them, not from the settings file:
        ' height to one decimal place, waist and age as whole numbers.
        g_view.Rows(P_HEIGHT).Cells(1).Value = Format(測定データ(M_HEIGHT), "0.0")
        g_view.Rows(P_WAIST).Cells(1).Value = Format(測定データ(M_WAIST), "0")
        g_view.Rows(P_AGE).Cells(1).Value = Format(測定データ(M_AGE), "0")
        ' Sex code 0 is shown as 女性 and any other value as 男性.
        If 測定データ(M_SEX) = 0 Then
            g_view.Rows(P_SEX).Cells(1).Value = "女性"
        Else
            g_view.Rows(P_SEX).Cells(1).Value = "男性"
        End If
        g_view = Nothing

        '測定データ表示
        g_view = FG_Data
        ' Column 1 takes the formatted values. 表示データ作成 returns an empty string for a zero
        ' measurement, so absent values leave blank cells.
        g_view.Rows(D_WEIGHT).Cells(1).Value = 表示データ作成(M_WEIGHT)      '体重
        g_view.Rows(D_BMI).Cells(1).Value = 表示データ作成(M_BMI)         'BMI
        g_view.Rows(D_FAT_P).Cells(1).Value = 表示データ作成(M_FP)        '体脂肪率
        g_view.Rows(D_RA_FAT).Cells(1).Value = 表示データ作成(M_RAFP)     '右腕脂肪率
        g_view.Rows(D_LA_FAT).Cells(1).Value = 表示データ作成(M_LAFP)     '左腕脂肪率
        g_view.Rows(D_RL_FAT).Cells(1).Value = 表示データ作成(M_RLFP)     '右脚脂肪率
        g_view.Rows(D_LL_FAT).Cells(1).Value = 表示データ作成(M_LLFP)     '左脚脂肪率
        g_view.Rows(D_VFA).Cells(1).Value = 表示データ作成(M_VFA)        '内臓脂肪面積

        g_view.Rows(D_SKEL).Cells(1).Value = 表示データ作成(M_SW)        '骨格筋量
        g_view.Rows(D_RA_SKEL).Cells(1).Value = 表示データ作成(M_RASW)  '右腕骨格筋量
        g_view.Rows(D_LA_SKEL).Cells(1).Value = 表示データ作成(M_LASW)   '左腕骨格筋量
        g_view.Rows(D_RL_SKEL).Cells(1).Value = 表示データ作成(M_RLSW)  '右脚骨格筋量
        g_view.Rows(D_LL_SKEL).Cells(1).Value = 表示データ作成(M_LLSW)  '左脚骨格筋量
        g_view.Rows(D_MUS).Cells(1).Value = 表示データ作成(M_SP)        '骨格筋率
        g_view.Rows(D_RA_MUS).Cells(1).Value = 表示データ作成(M_RASP)   '右腕骨格筋率
        g_view.Rows(D_LA_MUS).Cells(1).Value = 表示データ作成(M_LASP)    '左腕骨格筋率
        g_view.Rows(D_RL_MUS).Cells(1).Value = 表示データ作成(M_RLSP)  '右脚骨格筋率
        g_view.Rows(D_LL_MUS).Cells(1).Value = 表示データ作成(M_LLSP)   '左脚骨格筋率
        g_view.Rows(D_AL_LEAN).Cells(1).Value = 表示データ作成(M_ALLNW)  '四肢除脂肪量
        g_view.Rows(D_SMI).Cells(1).Value = 表示データ作成(M_SMI)
        g_view.Rows(D_TAISYA).Cells(1).Value = 表示データ作成(M_BM)     '基礎代謝量
        g_view.Rows(D_B_TAISYA).Cells(1).Value = 表示データ作成(M_SBM)  '基礎代謝基準値

        g_view.Rows(D_BONE).Cells(1).Value = 表示データ作成(M_BW)      '推定骨量
        g_view.Rows(D_WATER).Cells(1).Value = 表示データ作成(M_WW)     '水分量

        '測定判定表示
        g_view.Rows(D_WEIGHT).Cells(2).Value = 表示データ作成(M_BMI + M_JDGMAX)      '体重
        ' Both the weight row (above) and the BMI row show the BMI judgment, because both pass
        ' M_BMI + M_JDGMAX.
        g_view.Rows(D_BMI).Cells(2).Value = 表示データ作成(M_BMI + M_JDGMAX)         'BMI
        g_view.Rows(D_FAT_P).Cells(2).Value = 表示データ作成(M_FP + M_JDGMAX)      '体脂肪率
        g_view.Rows(D_RA_FAT).Cells(2).Value = 表示データ作成(M_RAFP + M_JDGMAX)   '右腕脂肪率
        g_view.Rows(D_LA_FAT).Cells(2).Value = 表示データ作成(M_LAFP + M_JDGMAX)  '左腕脂肪率
        g_view.Rows(D_RL_FAT).Cells(2).Value = 表示データ作成(M_RLFP + M_JDGMAX)  '右脚脂肪率
        g_view.Rows(D_LL_FAT).Cells(2).Value = 表示データ作成(M_LLFP + M_JDGMAX)  '左脚脂肪率
        g_view.Rows(D_VFA).Cells(2).Value = 表示データ作成(M_VFA + M_JDGMAX)     '内臓脂肪面積

        g_view.Rows(D_MUS).Cells(2).Value = 表示データ作成(M_SP + M_JDGMAX)        '骨格筋率
        g_view.Rows(D_RA_MUS).Cells(2).Value = 表示データ作成(M_RASP + M_JDGMAX)   '右腕筋率
        g_view.Rows(D_LA_MUS).Cells(2).Value = 表示データ作成(M_LASP + M_JDGMAX)   '左腕筋率
        g_view.Rows(D_RL_MUS).Cells(2).Value = 表示データ作成(M_RLSP + M_JDGMAX)  '右脚筋率
        g_view.Rows(D_LL_MUS).Cells(2).Value = 表示データ作成(M_LLSP + M_JDGMAX)  '左脚筋率

        ' Judgment cells are filled only for the rows listed. Skeletal mass, lean, SMI, bone and
        ' water rows keep an empty column 2.
        g_view.Rows(D_TAISYA).Cells(2).Value = 表示データ作成(M_BM + M_JDGMAX)    '基礎代謝量
    End Sub
    '=========================================================================================
    '機能：表示データ作成
    '引数：番号  （Integer）
    '戻値：作成された表示データ（String）
    '=========================================================================================
    Private Function 表示データ作成(ByVal 番号 As Integer) As String
        ' Returns the text for one cell. Indices up to M_JDGMAX are formatted measurements, and
        ' larger ones are judgment texts for index minus M_JDGMAX.
        Dim Consequence_String As String
        ' A judgment is suppressed when its underlying measurement is 0. For example, 番号 = 64
        ' checks 測定データ(14), the VFA value.
        If 番号 > M_JDGMAX Then
            If 測定データ(番号 - M_JDGMAX) = 0 Then
                表示データ作成 = ""
                Exit Function
            End If
        Else
            If 測定データ(番号) = 0 Then
                表示データ作成 = ""
                Exit Function
            End If
        End If

        Select Case 番号
            ' Masses use two decimal places, so a weight of 65.234 becomes "65.23".
            Case M_WEIGHT, M_SW, M_RASW, M_LASW, M_RLSW, M_LLSW, M_BW, M_WW, M_FW,
                   M_LNW, M_TLNW, M_ALLNW
                Consequence_String = Format(測定データ(番号), "0.00")
            ' Basal metabolism, its reference value and VFA are rounded to whole numbers, so a VFA
            ' of 87.6 becomes "88".
            Case M_BM, M_SBM, M_VFA
                Consequence_String = Format(測定データ(番号), "0")
            Case M_JDGMAX + M_WEIGHT, M_JDGMAX + M_BMI
                ' The judgment code is 1-based. For example, with 判定データ(8) = 3, 番号 58 gives
                ' BMI判定(2) = 普通体重.
                Consequence_String = BMI判定(判定データ(番号 - M_JDGMAX) - 1)
            Case M_JDGMAX + M_FP
                Consequence_String = 体脂肪率判定(判定データ(番号 - M_JDGMAX) - 1)
            Case M_JDGMAX + M_VFA
                Consequence_String = VFA判定(判定データ(番号 - M_JDGMAX) - 1)
            ' All other value indices up to M_JDGMAX, such as BMI and the percentages, get one
            ' decimal place. M_SMI already falls in this range.
            Case Is <= M_JDGMAX, M_SMI
                Consequence_String = Format(測定データ(番号), "0.0")
            Case Else
                ' Every other judgment index reaching here, which includes the limb fat
                ' percentages, the skeletal-muscle percentages and basal metabolism, is mapped
                ' through 筋肉判定.
                Consequence_String = 筋肉判定(判定データ(番号 - M_JDGMAX) - 1)
        End Select
        表示データ作成 = Consequence_String

    End Function

    '=============================================================================
    Public Function GetAppPath() As String
        ' Uses the folder of the running assembly, so both CSV files are placed beside the
        ' executable whatever the working directory is.
        Return Path.GetDirectoryName _
               (System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

#Region "BuadRateItem"
    ''' <summary>
    ''' One entry of the baud-rate combo box, pairing the label the user sees with the numeric rate
    ''' given to DF870Comm1.
    ''' </summary>
    Private Class BuadRateItem

        Private m_name As String = ""
        Private m_value As Integer = 0

        Public Property NAME() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property BAUDRATE() As Integer
            Get
                Return m_value
            End Get
            Set(ByVal value As Integer)
                m_value = value
            End Set
        End Property

        ''' <summary>
        ''' The combo box shows each item through ToString, so the label displayed is NAME.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return m_name
        End Function

    End Class
#End Region
End Class
