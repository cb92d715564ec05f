''' <summary>
''' Talks to a DF870 or DF860 over SerialPort1 as a designer component. Each public method sets
''' F_Method and Pro_WorkingMode, then calls Pre_Method, which builds the command with Make_SendText
''' and starts sending ENQ one character per Timer_Output tick. SerialPort1_DataReceived then steps
''' Comm_Mode through the ACK, the framed command, the second ACK, EOT and the reply frame.
''' Check_ReceiveData turns the reply's status letter into Pro_WorkingMode and events, while
''' Save_Data fills the shared data arrays that the properties read. Timeouts, NAKs and bad BCCs go
''' through Error_Retry, which resends up to Retry_Num times before Error_Counter ends the exchange.
''' </summary>
Public Class DF870Comm
    Inherits System.ComponentModel.Component

#Region " コンポーネント デザイナーで生成されたコード "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' The parameterless constructor does all the setup; this overload only adds the component
        ' to the designer's container so that it is disposed with its owner.
        MyClass.New()

        'Windows.Forms クラス コンポーネント デザイナーでサポートされるために必要です
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' InitializeComponent must run before these calls, because Clear_Variable and Port_Default
        ' use the timers and SerialPort1 that it creates.
        Call UserControl_InitProperties()
        Call UserControl_ReadProperties()

        ' These are System.Timers.Timer objects, so their Elapsed handlers run on thread-pool
        ' threads, and by default they repeat; each handler therefore disables its own timer as
        ' its first step.
        AddHandler Timer_OutputTime.Elapsed, AddressOf Timer_OutputTime_Tick
        AddHandler Timer_Two.Elapsed, AddressOf Timer_Two_Tick
        AddHandler Timer_Retry.Elapsed, AddressOf Timer_Retry_Tick
        AddHandler Timer_Output.Elapsed, AddressOf Timer_Output_Tick
        AddHandler Timer_Zero.Elapsed, AddressOf Timer_Zero_Tick
    End Sub

    'コンポーネントは component の一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' SerialPort1 was created into this container, so disposing the container also
            ' disposes the port.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows.Forms コンポーネント デザイナーで必要です
    Private components As System.ComponentModel.IContainer

    '注意: 以下のプロシージャは Windows.Forms コンポーネント デザイナーで必要です。
    'Windows.Forms コンポーネント デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer_OutputTime = New System.Timers.Timer
        Me.Timer_Two = New System.Timers.Timer
        Me.Timer_Retry = New System.Timers.Timer
        Me.Timer_Output = New System.Timers.Timer
        Me.Timer_Zero = New System.Timers.Timer
    End Sub
    ''' <summary>
    ''' Opened and closed through PortOpen; Port_Default gives it 8 data bits, no parity, one stop
    ''' bit and no flow control.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    ''' <summary>
    ''' Watchdog for one whole outgoing message. Pre_Send starts it with the 10000 ms interval from
    ''' Clear_Variable, and Timer_Output_Tick stops it when the last character has been written.
    ''' </summary>
    Friend WithEvents Timer_OutputTime As System.Timers.Timer
    ''' <summary>
    ''' Started on the first SOH of a reply; if the rest of the frame, up to CR, takes longer than
    ''' defT2 (2000 ms), it triggers a TO_2 retry.
    ''' </summary>
    Friend WithEvents Timer_Two As System.Timers.Timer
    ''' <summary>
    ''' Gives a defT3 (500 ms) pause between a NAK and the resend of the same message.
    ''' </summary>
    Friend WithEvents Timer_Retry As System.Timers.Timer
    ''' <summary>
    ''' Paces the sending: each tick writes one character of Send_Data, every defOut (10 ms).
    ''' </summary>
    Friend WithEvents Timer_Output As System.Timers.Timer
    ''' <summary>
    ''' Waits defT0 (300 ms) for an ACK after ENQ or after a frame. For Comm_Check and for memory
    ''' requests it also waits for the reply after EOT.
    ''' </summary>
    Friend WithEvents Timer_Zero As System.Timers.Timer

#End Region
    '***************************************************************************************
    '*                       DFコントロール　VB.NET
    '***************************************************************************************

    Private Const CATEGORY_NAME As String = "DF870Comm"   'カテゴリー名

    ''' <summary>
    ''' Returned as it stands by the Version property.
    ''' </summary>
    Public Const defVer As String = "1.00"  'バージョン
    '********************************************
    '*               定数定義
    '********************************************
    '-------- 機種選択 DFxxx --------
    Public Const DEF_DF870 As Integer = 0   '体組成計 DF870
    ''' <summary>
    ''' DFxxx clamps any other value into this 0 to 1 range, and several setters pick their limits
    ''' by comparing Pro_DFxxx with these two.
    ''' </summary>
    Public Const DEF_DF860 As Integer = 1   '体響機    DF860

    '-------- 個人データ P_ --------
    Public Const P_NO As Integer = 0  'ID
    ''' <summary>
    ''' The P_ values index Personal_Data. Indexes 0 to 11 also index Personal_Header,
    ''' Personal_Point and the limit arrays, while 12 to 14 (the end date) exist only in
    ''' Personal_Data.
    ''' </summary>
    Public Const P_WAIST As Integer = 1  'ウエスト
    Public Const P_HEIGHT As Integer = 2  '身長
    Public Const P_AGE As Integer = 3  '年齢
    Public Const P_SEX As Integer = 4  '性別
    ''' <summary>
    ''' A received MW item with the value 99 makes Save_Data set F_Memory and stop parsing the
    ''' frame.
    ''' </summary>
    Public Const P_WEEKS As Integer = 5  '週間
    Public Const P_M_YEAR As Integer = 6  '計測年
    Public Const P_M_MONTH As Integer = 7  '計測月
    Public Const P_M_DAY As Integer = 8  '計測日
    ''' <summary>
    ''' Check_Limit replaces an out-of-range offset with 0 rather than with the bound.
    ''' </summary>
    Public Const P_OFFSET As Integer = 9  'CT OFFSET
    Public Const P_CT As Integer = 10 'CT
    Public Const P_DXA As Integer = 11 'DXA OFFSET
    Public Const P_E_YEAR As Integer = 12 '最終年
    Public Const P_E_MONTH As Integer = 13 '最終月
    Public Const P_E_DAY As Integer = 14 '最終日

    '-------- インピーダンス I_ --------
    Public Const I_FQ As Integer = 0  'FQ
    ''' <summary>
    ''' The I_ values index Imp_Data and the Imp_ tables. The 100k value for the same site is stored
    ''' at the index plus 10, so Imp_Data(11) holds RA at 100k, while FQ is stored only at 0.
    ''' </summary>
    Public Const I_RA As Integer = 1  'RA
    Public Const I_LA As Integer = 2  'LA
    Public Const I_RL As Integer = 3  'RL
    Public Const I_LL As Integer = 4  'LL
    Public Const I_TR As Integer = 5  'TR
    Public Const I_AZ As Integer = 6  'AZ
    Public Const I_RA_TR As Integer = 7  'RA_TR
    Public Const I_LA_TR As Integer = 8  'LA_TR
    Public Const I_RL_TR As Integer = 9  'RL_TR
    Public Const I_LL_TR As Integer = 10 'LL_TR

    '-------- 通信状態 W_ --------
    Public Const W_SEND As Integer = 0  '送信
    ''' <summary>
    ''' W_ACK_F follows a sent ENQ and W_ACK_S follows a sent frame. W_SOH_F is the idle wait for a
    ''' reply, and W_SOH_S waits for the second SOH. W_ETX collects up to ETX, W_BCC takes one check
    ''' character and W_CR waits for CR. In W_SEND, DataReceived drops everything.
    ''' </summary>
    Public Const W_ACK_F As Integer = 1  'ENQ送信後のACK待ち
    Public Const W_ACK_S As Integer = 2  '電文送信後のACK待ち
    Public Const W_SOH_F As Integer = 3  'SOH 1回目
    Public Const W_SOH_S As Integer = 4  'SOH 2回目
    Public Const W_ETX As Integer = 5  'ETX
    Public Const W_BCC As Integer = 6  'BCC
    Public Const W_CR As Integer = 7  'CR

    '-------- 性別設定 --------
    Public Const FEMALE As Integer = 1 '女
    Public Const MALE As Integer = 2 '男

    '********************************************
    '*               プロパティー
    '********************************************
    '-------- 動作モード : ワーク変数 --------
    Public Pro_WorkingMode As Integer  '作業中のモードを知らせる
    ''' <summary>
    ''' Values of Pro_WorkingMode. They are set by received status letters and by finished sends,
    ''' and the request methods accept a call only in some of them.
    ''' </summary>
    Public Const WM_ELSE As Integer = 0

    '********************************************
    '*               測定状態
    '********************************************
    Public Const WM_START As Integer = 1 'START 測定開始
    Public Const WM_INITIAL As Integer = 2 'INITIAL
    Public Const WM_START_WEIGHT As Integer = 3 'START_WEIGHT 重量計測開始待ち
    Public Const WM_MEA_WEIGHT As Integer = 4 'MEA_WEIGHT 重量計測中
    Public Const WM_MINUS As Integer = 5 'MINUS
    Public Const WM_WEIGHT As Integer = 6 'WEIGHT
    Public Const WM_SEND_GUEST As Integer = 7 'ゲスト別送信
    Public Const WM_WAIT_MEAKEY As Integer = 8
    ''' <summary>
    ''' Return_FAT accepts WM_MEA_IMP to WM_COMPLETE (9 to 11) by a range comparison, so these three
    ''' values must stay consecutive.
    ''' </summary>
    Public Const WM_MEA_IMP As Integer = 9
    Public Const WM_MEASURE As Integer = 10
    Public Const WM_COMPLETE As Integer = 11
    Public Const WM_DOWN As Integer = 13
    Public Const WM_ON As Integer = 14
    Public Const WM_PRE_MEM As Integer = 15 '事前送信
    ''' <summary>
    ''' While Pro_WorkingMode holds this value, Save_Data compares the record date with End_Date,
    ''' and a complete reply leads to either the next record request or the end of memory reading.
    ''' </summary>
    Public Const WM_SEND_MEM As Integer = 16
    Public Const WM_COM_MEM As Integer = 17
    Public Const WM_SET_PERSONAL As Integer = 20 '個人番号設定
    Public Const WM_CLEAR_PERSONAL As Integer = 21 '個人データクリア

    Public Const WM_RESEND As Integer = 22
    Public Const WM_COM_PERSONAL As Integer = 23
    Public Const WM_COMM_CHECK As Integer = 24
    Public Const WRITE_CHECK As Integer = 25 '起動中の確認

    '-------- DF870コマンド --------
    Public Const H_Command As String = "ZS"
    ''' <summary>
    ''' Every command starts with H_Command and the two-digit F_Method. Save_Data stores received
    ''' GR, CA and GW items in Pro_Grav, Pro_Clothes and Pro_Gross instead of in the arrays.
    ''' </summary>
    Public Const H_Grav As String = "GR"
    Public Const H_Clothes As String = "CA"
    Public Const H_Gross As String = "GW"
    '-------- 測定項目 M_ --------
    Public Const M_Weight As Integer = 0   '体重
    ''' <summary>
    ''' The M_ values index Measure_Data and Measure_Header; 0 to 40 (M_JDGMAX) also index
    ''' Judg_Header and Judg_Data.
    ''' </summary>
    Public Const M_BMI As Integer = 1   'BMI 体格指数
    Public Const M_FW As Integer = 2   'FW  体脂肪量
    Public Const M_AFW As Integer = 3   'A_FW   体脂肪量　　：腕
    Public Const M_LFW As Integer = 4   'L_FW    　〃　 　　：脚
    Public Const M_RAFW As Integer = 5   'RA_FW 体脂肪量   ：右腕
    Public Const M_LAFW As Integer = 6   'LA_FW         ：左腕
    Public Const M_RLFW As Integer = 7   'RL_FW         ：右脚
    Public Const M_LLFW As Integer = 8   'LL_FW         ：左脚
    Public Const M_FP As Integer = 9   'FP  体脂肪率
    Public Const M_AFP As Integer = 10  'A_FP   体脂肪率　　：腕
    Public Const M_LFP As Integer = 11  'L_FP         　〃 ：脚
    Public Const M_RAFP As Integer = 12  'RA_FP 体脂肪率   ：右腕
    Public Const M_LAFP As Integer = 13  'LA_FP          　〃：左腕
    Public Const M_RLFP As Integer = 14  'RL_FP          　〃：右脚
    Public Const M_LLFP As Integer = 15  'LL_FP         ：左脚
    Public Const M_VFA As Integer = 16  'VF_A　内脂面格付け
    Public Const M_SW As Integer = 17  'SW 骨格筋重量
    Public Const M_ASW As Integer = 18 'A_SW   骨格筋重量  ：腕
    Public Const M_LSW As Integer = 19 'L_SW            　〃 ：脚
    Public Const M_RASW As Integer = 20 'RA_SW 骨格筋重量  ：右腕
    Public Const M_LASW As Integer = 21 'LA_SW          　〃：左腕
    Public Const M_RLSW As Integer = 22 'RL_SW          　〃：右脚
    Public Const M_LLSW As Integer = 23 'LL_SW          　〃：左脚
    Public Const M_SP As Integer = 24 'SP 筋率
    Public Const M_ASP As Integer = 25 'A_SP 筋率   ：腕
    Public Const M_LSP As Integer = 26 'L_SP        〃 ：脚
    Public Const M_RASP As Integer = 27 'RA_SP 筋率   ：右腕
    Public Const M_LASP As Integer = 28 'LA_SP         　〃：左腕
    Public Const M_RLSP As Integer = 29 'RL_SP         　〃：右脚
    Public Const M_LLSP As Integer = 30 'LL_SP         ：左脚
    Public Const M_BW As Integer = 31  'BW 骨量
    Public Const M_BP As Integer = 32  'BP 骨率
    Public Const M_WW As Integer = 33  'WW 水分量
    Public Const M_WP As Integer = 34  'WP 水分率
    Public Const M_BM As Integer = 35  'BM 基礎代謝
    Public Const M_SBM As Integer = 36  'SBM 標準代謝
    Public Const M_TFW As Integer = 37  'TR_FW 体脂肪量  ：体幹
    Public Const M_TFP As Integer = 38  'TR_FP 体脂肪率  ：体幹
    Public Const M_TSW As Integer = 39  'TR_SW 骨格筋重量：体幹
    Public Const M_TSP As Integer = 40  'TR_SP 筋率   ：体幹
    Public Const M_LNW As Integer = 41  'LNW 除脂肪重量
    Public Const M_RALNW As Integer = 42  'RA_LNW         ：右腕
    Public Const M_LALNW As Integer = 43  'LA_LNW          〃：左腕
    Public Const M_RLLNW As Integer = 44  'RL_LNW          〃：右脚
    Public Const M_LLLNW As Integer = 45  'LL_LNW          〃：左脚
    Public Const M_TLNW As Integer = 46  'TR_LNW         ：体幹
    Public Const M_ALLNW As Integer = 47  'A_LNW          ：両腕
    Public Const M_SMI As Integer = 48  'SMI
    Public Const M_OI As Integer = 49  'OI 肥満指数
    Public Const M_BJ As Integer = 50  'BJ 体型判定
    Public Const M_EX As Integer = 51  'EX DF870内部情報  ：シリアル番号
    Public Const M_PNO As Integer = 52  'PNO 測定者番号
    ''' <summary>
    ''' Last index used by the loops that fill or clear Measure_Data and Judg_Data. It equals M_PNO,
    ''' so those loops never reach index 53 (M_BUFMAX).
    ''' </summary>
    Public Const M_LASTNO As Integer = 52

    ''' <summary>
    ''' Last index in Judg_Header; the S2 literal in First_Set has 41 entries to match.
    ''' </summary>
    Public Const M_JDGMAX As Integer = 40
    '-------- 内部処理 --------
    Public Const M_BUFMAX As Integer = 53

    '-------- 測定状態 --------
    Public Pro_ErrCode As Integer

    ''' <summary>
    ''' Codes 1 to 4 and 21 to 24 come from device status letters, 11 to 13 from Error_Counter, 31
    ''' from PortOpen and 41 from the Z status. Each is raised through WorkingError and reset to 0
    ''' straight after, except that an Error_Counter code stays set until its EOT has been sent.
    ''' </summary>
    Public Const ERR_NON As Integer = 0  '機種側から測定エラーなし
    Public Const ERR_INIT_HIGH As Integer = 1
    Public Const ERR_INIT_LOW As Integer = 2
    Public Const ERR_OVER As Integer = 3
    Public Const ERR_UNDER As Integer = 4
    Public Const ERR_BCC As Integer = 11 '通信BCCエラー
    Public Const ERR_NAK As Integer = 12 'NAKエラー
    Public Const ERR_TIMEOUT As Integer = 13 'ACKがタイムアウト
    Public Const ERR_E1 As Integer = 21 'E1
    Public Const ERR_E2 As Integer = 22 'E2
    Public Const ERR_E3 As Integer = 23 'E3
    Public Const ERR_DOWN As Integer = 24 'DOWN
    Public Const ERR_PORT As Integer = 31 'ポート操作エラー
    Public Const ERR_ZERO As Integer = 41 'ゼロ点調整エラー

    '-------- 動作処理 METHOD --------
    '********************************************
    '*               メソッド DFxxx
    '********************************************
    Public Const METHOD_CLEAR As Integer = 99     '何も処理していない状態

    ''' <summary>
    ''' Make_SendText writes the F_Method value as two digits after ZS, so METHOD_START goes out as
    ''' ZS00 and METHOD_MEA_KEY as ZS40. METHOD_CLEAR (99) marks that no exchange is under way.
    ''' </summary>
    Public Const METHOD_START As Integer = 0
    Public Const METHOD_RETURN_FAT As Integer = 1
    Public Const METHOD_GUEST As Integer = 5

    Public Const METHOD_SET_PERSONAL As Integer = 7
    Public Const METHOD_CLEAR_PERSONAL As Integer = 8
    Public Const METHOD_COMM_CHECK As Integer = 20
    Public Const METHOD_MEA_KEY As Integer = 40

    Public Const METHOD_RESEND As Integer = 6

    Public Const METHOD_PRE_MEM As Integer = 81
    Public Const METHOD_SEND_MEM As Integer = 82
    Public Const METHOD_COM_MEM As Integer = 83

    '-------- 受信ステータス文字 --------
    Public Const S_INITIAL_I As String = "I"
    ''' <summary>
    ''' Check_ReceiveData takes the single character just before STX in a reply and matches it
    ''' against these letters; S_COMPLETE_ is a space.
    ''' </summary>
    Public Const S_INIT_HIGH_H As String = "H"
    Public Const S_INIT_LOW_L As String = "L"
    Public Const S_MEA_WEIGHT_S As String = "S"
    Public Const S_MINUS_M As String = "M"
    Public Const S_OVER_O As String = "O"
    Public Const S_UNDER_U As String = "U"
    Public Const S_WEIGHT_P As String = "P"
    Public Const S_MEAKEY_W As String = "W"
    Public Const S_DOWN_X As String = "X"
    Public Const S_MEA_IMP_F As String = "F"
    Public Const S_MEASURE_G As String = "G"
    Public Const S_COMPLETE_ As String = " "
    Public Const S_ERR1_A As String = "A"
    Public Const S_ERR2_B As String = "B"
    Public Const S_ERR3_C As String = "C"
    Public Const S_ON_Q As String = "Q"
    Public Const S_WAIT_R As String = "R"
    Public Const S_ZEROERR As String = "Z"

    ''' <summary>
    ''' The method of the exchange now under way. Check_ReceiveData resets it to METHOD_CLEAR on any
    ''' reply with a good BCC, and Timer_Output_Tick resets it when most methods' EOT has been sent.
    ''' </summary>
    Public F_Method As Integer = METHOD_CLEAR

    ''' <summary>
    ''' 1-based position of the last character written from Send_Data; Pre_Send resets it to 0, and
    ''' Timer_Output_Tick stops when it equals Send_Len.
    ''' </summary>
    Public Send_Num As Integer  '送信済みの文字数

    ''' <summary>
    ''' Set by Timer_Output_Tick each time an EOT has been fully written.
    ''' </summary>
    Public F_Send_EOT As Boolean  'EOT送信済

    ''' <summary>
    ''' Set by Save_Data when a memory record is dated before End_Date or the weeks item is 99. A
    ''' complete reply then ends memory reading through Send_End_Memory instead of asking for the
    ''' next record.
    ''' </summary>
    Public F_Memory As Boolean

    ''' <summary>
    ''' Value passed with the Answer event: True on a complete reply to Comm_Check, False once its
    ''' retries run out.
    ''' </summary>
    Public F_Answer As Boolean

    ''' <summary>
    ''' When True, the Read_Memory command also carries the CT item.
    ''' </summary>
    Public F_CTOffset As Boolean


    Public Guest_Kind As Integer 'ゲスト測定の種類
    ''' <summary>
    ''' Guest_Kind 0 sends personal data, the clothes value and CT; 1 and 2 send the impedance set
    ''' at 20k or 100k.
    ''' </summary>
    Public Const M_GWRITE As Integer = 0 'ゲスト測定：個人データ・着衣補正値・CT

    '-------- 通信制御部分 --------
    Public SOH As String
    ''' <summary>
    ''' First_Set fills these with the ASCII control characters they name, and they are compared one
    ''' character at a time against incoming data.
    ''' </summary>
    Public STX As String
    Public ETX As String
    Public EOT As String
    Public ENQ As String
    Public ACK As String
    Public CR As String
    Public NAK As String
    Public SP As String

    '-------- 測定データ --------
    Public Personal_Data(14) As Single
    ''' <summary>
    ''' Sized 0 to 53, one slot per M_ index up to M_BUFMAX; Judg_Data is filled only at 0 to 40.
    ''' </summary>
    Public Measure_Data(53) As Single
    Public Judg_Data(53) As Integer
    ''' <summary>
    ''' Indexes 0 to 10 hold FQ and the 20k set; 11 to 20 hold the 100k set for RA to LL_TR.
    ''' </summary>
    Public Imp_Data(20) As Single

    Public Measure_Date As String

    '-------- 送受信データ --------
    Public Receive_Data As String

    '-------- 通信ステータス --------
    Public Comm_Mode As Integer  '通信状態を表す変数

    '-------- ステータス変数 --------
    Public Send_Data As String    '送信データを収納

    ''' <summary>
    ''' Length of Send_Data, taken by Pre_Send.
    ''' </summary>
    Public Send_Len As Integer  '送信文字数
    ''' <summary>
    ''' Body built once per method by Make_SendText and framed by Make_SendData when the ENQ is
    ''' acknowledged. Retries resend the framed Send_Data, not this string.
    ''' </summary>
    Public Send_Command As String    '通信用送信コマンド

    '********************************************
    '*               変数定義
    '********************************************
    Public Cnt_NAK As Integer
    ''' <summary>
    ''' Error_Retry raises one Cnt_ counter per kind of failure, and Clear_Counter zeroes them at
    ''' points of progress. A kind fails the exchange on its eighth count, the first one above
    ''' Retry_Num.
    ''' </summary>
    Public Cnt_T_Zero As Integer    'タイマ 300
    Public Cnt_T_Two As Integer    'タイマ 2秒
    Public Cnt_BCC As Integer    'BCC にて異常を認識したときの再送カウント
    Public Cnt_Output As Integer    'ポート出力がタイムアウトしたときのカウント

    '-------- バージョン情報 --------
    Public Apli_Version As String    'アプリケーションバージョン
    ''' <summary>
    ''' Makes the PortOpen setter run First_Set only once.
    ''' </summary>
    Public F_Default As Boolean

    ''' <summary>
    ''' Display switches for 可視化: show spaces visibly, show control characters as hex instead of
    ''' names, or show every character as hex.
    ''' </summary>
    Public スペース表示 As Boolean
    Public コード表示 As Boolean
    Public すべてコード表示 As Boolean

    '********************************************
    '*               定数定義
    '********************************************
    Public Const defGR As Integer = 2 '重力加速度初期値 デフォルトは2
    '-------- 個人データ配列 --------
    Public Const MAX_PERSON As Integer = 4 '測定データ数
    '-------- データ用配列 --------
    Public Const Retry_Num As Integer = 7 'リトライ数

    '-------- タイムアウト設定(ms) --------
    Public Const defT0 As Integer = 300  'ACK  待ち
    Public Const defT1 As Integer = 1000
    Public Const defT2 As Integer = 2000 '次のEOT待ち
    Public Const defT3 As Integer = 500  'リトライ1回
    ''' <summary>
    ''' Interval per character: a 30-character frame needs 30 ticks, so it takes at least about 300
    ''' ms to leave.
    ''' </summary>
    Public Const defOut As Integer = 10  '送信一文字間隔

    '-------- ヘッダー配列 --------
    Public Personal_Header(11) As String
    ''' <summary>
    ''' Two-letter item IDs filled by First_Set. Save_Data finds an item's slot by a linear search
    ''' through these arrays.
    ''' </summary>
    Public Measure_Header(53) As String
    Public Judg_Header(53) As String
    Public Imp_Header(20) As String

    '-------- Limit設定 --------
    Public Personal_Lower(11) As Single
    ''' <summary>
    ''' Bounds used by Check_Limit; Personal_Point gives the number of decimals that Make_SixText
    ''' uses when sending each item.
    ''' </summary>
    Public Personal_Upper(11) As Single
    Public Personal_Point(11) As Integer
    ''' <summary>
    ''' Copied into Personal_Data by Clear_Data and Clear_Property.
    ''' </summary>
    Public Personal_Default(11) As Integer
    Public Imp_Lower(10) As Single
    Public Imp_Upper(10) As Single
    Public Imp_Point(10) As Integer
    Public Measure_Point(53) As Integer

    '-------- 転送ステータス --------

    Public Const DMODE_NON As Integer = 0
    Public Const DMODE_OCX As Integer = 1  'OCX内部でＤＢ保存
    Public Const DMODE_DF851 As Integer = 2  'DF-851のみに準拠

    '-------- プロテクト番号 --------
    Public Const PROTECT_KEY As String = "First Key = 45"
    ''' <summary>
    ''' Pro_Protect must equal this string exactly before the impedance setters, Send_Guest kinds 1
    ''' and 2 and the DataReceive and DataSend events will work.
    ''' </summary>
    Public Const PROTECT_DEBUG As String = "Special Key is 56"

    '********************************************
    '*               変数定義
    '********************************************
    '-------- デバッグモード --------
    Public Pro_DebugMode As Integer

    '-------- 機種選択 DFxxx --------
    Public Pro_DFxxx As Integer

    ''' <summary>
    ''' Sent as the GR item of the Start command and overwritten by any received GR item;
    ''' Default_Set sets it to defGR.
    ''' </summary>
    Public Pro_Grav As Integer '重力加速度 Gravity
    ''' <summary>
    ''' Sent as the CA item for guest kind 0; any received CA item overwrites it.
    ''' </summary>
    Public Pro_Clothes As Single '着衣補正値  ClothesRevise
    ''' <summary>
    ''' Latest gross weight, from an S or M status reply or from a GW item. Send_Guest and
    ''' Clear_Property refuse while the mode is WM_MEA_WEIGHT and this is 2 or more.
    ''' </summary>
    Public Pro_Gross As Single  '現在の粗重量 Gross
    Public Pro_Protect As String 'プロテクト番号

    '********************************************
    '*               イベント
    '********************************************
    '-------- 作業の終了と有りかを知らせる --------
    Public Event WorkingError(ByVal ErrCode As Integer)

    '-------- データ受信状況の発生を知らせる --------
    Public Event DataChange(ByVal WorkingMode As Integer)

    '-------- データ受信が終わったことを知らせる --------
    Public Event DataFixed(ByVal WorkingMode As Integer)

    '-------- 操作を受け付ける用意ができたことを知らせる --------
    Public Event Ready(ByVal WorkingMode As Integer)

    '-------- モニタ用印字データ --------
    Public Event DataReceive(ByVal RData As String)
    ''' <summary>
    ''' DataReceive and DataSend carry 可視化 output of the raw traffic. They are raised only when
    ''' Pro_Protect equals PROTECT_DEBUG and Debug_Mode is 1 or 3.
    ''' </summary>
    Public Event DataSend(ByVal SData As String)

    ''' <summary>
    ''' Builds a readable view of serial traffic for the monitor events, one character at a time, in
    ''' one of the styles chosen by すべてコード表示, コード表示 and スペース表示.
    ''' </summary>
    Public Function 可視化(ByVal 文字列 As String) As String

        ' Names for codes 0 to 31 plus SP, indexed by the Asc value of a control character.
        Dim 制御コード() As String = {"NUL", "SOH", "STX", "ETX", "EOT", _
                                     "ENQ", "ACK", "BEL", "BS", "HT", _
                                      "LF", "VT", "FF", "CR", "SO", _
                                      "SI", "DLE", "DC1", "DC2", "DC3", _
                                      "DC4", "NAK", "SYN", "ETB", "CAN", _
                                      "EM", "SUB", "ESC", "FS", "GS", _
                                      "RS", "US", "SP"}
        Dim I As Integer
        Dim C As String
        可視化 = ""
        ' All-hex mode turns every character into two hex digits in angle brackets: ENQ gives <05>
        ' and A gives <41>. Right keeps only the last two digits, so a code above FF is cut to its
        ' low byte.
        If すべてコード表示 = True Then
            For I = 1 To Len(文字列)
                可視化 = 可視化 & "<" & Right("0" & Hex(Asc(Mid(文字列, I, 1))), 2) & ">"
            Next
        Else

            For I = 1 To Len(文字列)
                C = Mid(文字列, I, 1)
                Select Case C
                    ' Control characters below the space: ETX shows as <03> when コード表示 is set and
                    ' as <ETX> from the table otherwise.
                    Case Is < " "
                        If コード表示 = True Then
                            可視化 = 可視化 & "<" & Right("0" & Hex(Asc(C)), 2) & ">"
                        Else
                            可視化 = 可視化 & "<" & 制御コード(Asc(C)) & ">"
                        End If
                    Case " "
                        If スペース表示 = True Then
                            If コード表示 = True Then
                                可視化 = 可視化 & "<20>"
                            Else
                                可視化 = 可視化 & "<SP>"
                            End If
                        Else
                            可視化 = 可視化 & " "
                        End If
                    ' Printable ASCII and the half-width katakana range pass through unchanged.
                    Case "!" To "~", "｡" To "ﾟ"
                        可視化 = 可視化 & C
                    ' Any other character above ~ is shown as hex, with the same two-digit cut.
                    Case Is > "~"
                        可視化 = 可視化 & "<" & Right("0" & Hex(Asc(C)), 2) & ">"
                    Case Else
                        可視化 = 可視化 & "<??>"
                End Select
            Next
        End If


    End Function

    ''' <summary>
    ''' 通信確認(Comm_Check)に対する機種からの応答の有無を知らせる
    ''' </summary>
    ''' <param name="Status">TRUEの場合応答あり、FALSEの場合応答なし</param>
    Public Event Answer(ByVal Status As Boolean)

    '********************************************
    '*                 Enum
    '********************************************

    Public Enum BAUD_RATE As Integer
        ''' <summary>
        ''' Each value equals its bit rate, so BaudRate can pass the value straight to
        ''' SerialPort1.BaudRate.
        ''' </summary>
        BR_2400 = 2400
        BR_4800 = 4800
        BR_9600 = 9600
        BR_19200 = 19200
        BR_38400 = 38400
        BR_57600 = 57600
        BR_115200 = 115200
    End Enum

#Region "SerialPort1のオーバーヘッド"

    ''' <summary>
    ''' 通信に使用するシリアルポート名称
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("通信に使用するシリアルポート名称")> _
    <System.ComponentModel.DefaultValue("COM1")> _
    Public Property PortName() As String
        Get
            ' Reads and writes SerialPort1 directly. SerialPort accepts a new name only while it
            ' is closed, so set the name before PortOpen = True.
            Return SerialPort1.PortName
        End Get
        Set(ByVal value As String)
            SerialPort1.PortName = value
        End Set
    End Property

    ''' <summary>
    ''' 通信ポートの状態
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("通信ポートの状態")> _
    Public Property PortOpen() As Boolean
        Get
            Return SerialPort1.IsOpen
        End Get
        Set(ByVal value As Boolean)
            ' The setter runs First_Set once before the first open or close.
            If F_Default = False Then
                Call First_Set()
                F_Default = True
            End If

            ' Opening or closing always resets the working mode to WM_ELSE.
            Pro_WorkingMode = WM_ELSE
            Try
                If value = True Then
                    SerialPort1.Open()
                Else
                    SerialPort1.Close()
                End If
            Catch ex As Exception
                ' Any exception from Open or Close, such as a missing or busy port, is reported
                ' through WorkingError as ERR_PORT. The code is then cleared so that later
                ' requests are not refused.
                Pro_ErrCode = ERR_PORT

                RaiseEvent WorkingError(Pro_ErrCode)
                Pro_ErrCode = 0
            End Try
        End Set
    End Property

    ''' <summary>
    ''' 通信ポートのボーレート
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("通信ポートのボーレート")> _
    Public Property BaudRate() As BAUD_RATE
        Get
            Return SerialPort1.BaudRate
        End Get
        Set(ByVal value As BAUD_RATE)
            ' A DF860 always gets 4800 baud whatever value is passed, so DFxxx must be set before
            ' BaudRate.
            If DFxxx = DEF_DF860 Then
                SerialPort1.BaudRate = BAUD_RATE.BR_4800
            Else
                SerialPort1.BaudRate = value
            End If
        End Set
    End Property
#End Region

    '********************************************
    '*               プロパティー
    '********************************************

    '-------- 通信制御機種 --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("使用する機種" & vbCrLf & _
            "0:DF870　1:DF860")> _
    Public Property DFxxx() As Integer
        Get
            Return Pro_DFxxx
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0 to 1 go to the nearer end: -2 becomes DF870 and 5 becomes DF860.
            If value < DEF_DF870 Then
                value = DEF_DF870
            ElseIf value > DEF_DF860 Then
                value = DEF_DF860
            End If
            Pro_DFxxx = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property WorkingMode() As Integer
        Get
            Return Pro_WorkingMode
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return Pro_ErrCode
        End Get
    End Property

    '-------- 個人データ設定 --------

    '-------- 測定者ID --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("測定者ID")> _
    Public Property ID() As Integer
        Get
            ' Format rounds to a whole number and the string converts back to Integer, so a stored
            ' 3.6 reads as 4.
            Return Format(Personal_Data(P_NO), "0")
        End Get
        Set(ByVal value As Integer)
            ' Check_Limit keeps the ID in 0 to 4, so 7 is stored as 4.
            value = Check_Limit(0, P_NO, value)
            Personal_Data(P_NO) = value
        End Set
    End Property

    ''' <summary>
    ''' 身長の値
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("身長の値")> _
    Public Property BHeight() As Single
        Get
            Return Personal_Data(P_HEIGHT)
        End Get
        Set(ByVal value As Single)
            ' Height is held to 100 to 210 and is sent with one decimal, as set in Personal_Point.
            value = Check_Limit(0, P_HEIGHT, value)
            Personal_Data(P_HEIGHT) = value
        End Set
    End Property

    ''' <summary>
    ''' 年齢の値
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("年齢の値")> _
    Public Property Age() As Integer
        Get
            Return Personal_Data(P_AGE)
        End Get
        Set(ByVal value As Integer)
            ' Age is held to 5 to 99.
            value = Check_Limit(0, P_AGE, value)
            Personal_Data(P_AGE) = value
        End Set
    End Property

    '-------- ウェストの値 --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("ウエストの値")> _
    Public Property Waist() As Integer
        Get
            Return Personal_Data(P_WAIST)
        End Get
        Set(ByVal value As Integer)
            ' Waist is held to 0 to 150.
            value = Check_Limit(0, P_WAIST, value)
            Personal_Data(P_WAIST) = value
        End Set
    End Property

    '-------- 性別の値 --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("性別の値" & vbCrLf & _
            "0:女性　1:男性")> _
    Public Property Sex() As Integer
        Get
            Return Personal_Data(P_SEX)
        End Get
        Set(ByVal value As Integer)
            ' Sex is held to 0 to 1 by Personal_Lower and Personal_Upper.
            value = Check_Limit(0, P_SEX, value)
            Personal_Data(P_SEX) = value
        End Set
    End Property

    '-------- CTオフセット --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("CTオフセットの値")> _
    Public Property CT_Offset() As Long
        Get
            Return Personal_Data(P_OFFSET)
        End Get
        Set(ByVal value As Long)
            ' The limits depend on the model: ±300 for DF870 and ±800 for DF860, so 450 on a DF870
            ' is stored as 300. For any other Pro_DFxxx the value is stored unchanged.
            If Pro_DFxxx = DEF_DF870 Then
                If value < -300 Then
                    value = -300
                ElseIf value > 300 Then
                    value = 300
                End If
            ElseIf Pro_DFxxx = DEF_DF860 Then
                If value < -800 Then
                    value = -800
                ElseIf value > 800 Then
                    value = 800
                End If
            End If
            Personal_Data(P_OFFSET) = value
        End Set
    End Property

    '-------- CT --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("CTの測定値")> _
    Public Property CT_Measure() As Long
        Get
            Return Personal_Data(P_CT)
        End Get
        Set(ByVal value As Long)
            ' Negative values become 0 first; the upper cap is 300 for DF870 and 500 for DF860.
            If value < 0 Then
                value = 0
            ElseIf Pro_DFxxx = DEF_DF870 Then
                If value > 300 Then
                    value = 300
                End If
            ElseIf Pro_DFxxx = DEF_DF860 Then
                If value > 500 Then
                    value = 500
                End If
            End If
            Personal_Data(P_CT) = value
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DXAオフセット値")> _
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property DXA_Offset() As Single
        Get
            Return Personal_Data(P_DXA)
        End Get
        Set(ByVal value As Single)
            ' The DXA offset is held to -50 to 50.
            value = Check_Limit(0, P_DXA, value)
            Personal_Data(P_DXA) = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property M_Date() As Date
        Get
            Dim L_Date As Date
            ' This getter writes the clamped year (2018 to 2099) and month (1 to 12) back into
            ' Personal_Data, so reading it can change the stored data.
            Personal_Data(P_M_YEAR) = Check_Limit(0, P_M_YEAR, Personal_Data(P_M_YEAR))
            Personal_Data(P_M_MONTH) = Check_Limit(0, P_M_MONTH, Personal_Data(P_M_MONTH))
            ' Gets the last day of the month as day 1 of the next month minus one day. For month
            ' 12, DateSerial rolls into January of the next year, which gives December 31.
            L_Date = DateSerial(Personal_Data(P_M_YEAR), Personal_Data(P_M_MONTH) + 1, 1).AddDays(-1)

            ' The day is clamped to that month and written back too: day 31 in February of a leap
            ' year becomes 29.
            If Personal_Data(P_M_DAY) < 1 Then
                Personal_Data(P_M_DAY) = 1
            ElseIf Personal_Data(P_M_DAY) > DateAndTime.Day(L_Date) Then
                Personal_Data(P_M_DAY) = DateAndTime.Day(L_Date)
            End If
            Return DateSerial(Personal_Data(P_M_YEAR), Personal_Data(P_M_MONTH), Personal_Data(P_M_DAY))

        End Get
    End Property

    '-------- データメモリから読み込む最終の日付 --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("メモリデータを取り込む最終の日付")> _
    Public Property End_Date() As Date
        Get
            ' Builds the date directly from the stored parts, which the setter has already
            ' clamped.
            Return DateSerial(Personal_Data(P_E_YEAR), Personal_Data(P_E_MONTH), Personal_Data(P_E_DAY))
        End Get
        Set(ByVal value As Date)
            Dim L_Date As Date
            Dim Day As Integer
            ' Year and month use the measurement-date limits. A year above 2099 becomes 2099, and
            ' day 29 in February then becomes 28, because 2099 is not a leap year.
            Personal_Data(P_E_YEAR) = Check_Limit(0, P_M_YEAR, Year(value))
            Personal_Data(P_E_MONTH) = Check_Limit(0, P_M_MONTH, Month(value))
            L_Date = DateSerial(Personal_Data(P_E_YEAR), Personal_Data(P_E_MONTH) + 1, 1).AddDays(-1)

            Day = DateAndTime.Day(value)
            If Day < 1 Then
                Day = 1
            ElseIf Day > DateAndTime.Day(L_Date) Then
                Day = DateAndTime.Day(L_Date)
            End If
            Personal_Data(P_E_DAY) = Day

        End Set
    End Property

    '-------- 着衣補正値 --------
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870に設定されている着衣補正値(風袋値)")> _
    Public Property ClothesRevise() As Single
        Get
            Return Pro_Clothes
        End Get
        Set(ByVal value As Single)
            ' Negative values become 0. The cap is 150 for DF870, 139.75 for DF860 and 9.9 for any
            ' other Pro_DFxxx. Start resets this value to 0 through Clear_Data.
            If value < 0 Then
                value = 0
            ElseIf Pro_DFxxx = DEF_DF870 Then
                If value > 150 Then
                    value = 150
                End If
            ElseIf Pro_DFxxx = DEF_DF860 Then
                If value > 139.75 Then
                    value = 139.75
                End If
            Else
                If value > 9.9 Then
                    value = 9.9
                End If
            End If
            Pro_Clothes = value

        End Set
    End Property

    '-------- 粗重量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property [Gross]() As Single
        Get
            Return Pro_Gross
        End Get
    End Property
    '********************************************
    '*               測定データ
    '********************************************


    '-------- 体重 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Weight() As Single
        Get
            ' Save_Data fills Measure_Data from the items of a P or space status reply. Every
            ' measurement property reads 0 after Start or Clear_Property.
            Return Measure_Data(M_Weight)
        End Get
    End Property

    '-------- BMI 体格指数 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BMI() As Single
        Get
            Return Measure_Data(M_BMI)
        End Get
    End Property

    '-------- FW  脂肪量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FatW() As Single
        Get
            ' Filled from the FB item, which is the header at index M_FW in First_Set.
            Return Measure_Data(M_FW)
        End Get
    End Property

    '-------- A_FW   脂肪量      腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_FatW() As Single
        Get
            Return Measure_Data(M_AFW)
        End Get
    End Property

    '-------- L_FW   脂肪量      脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_FatW() As Single
        Get
            Return Measure_Data(M_LFW)
        End Get
    End Property

    '-------- RA_FW  脂肪量  ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_FatW() As Single
        Get
            Return Measure_Data(M_RAFW)
        End Get
    End Property

    '-------- LA_FW        ：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_FatW() As Single
        Get
            Return Measure_Data(M_LAFW)
        End Get
    End Property

    '-------- RL_FW        ：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_FatW() As Single
        Get
            Return Measure_Data(M_RLFW)
        End Get
    End Property

    '-------- LL_FW        ：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_FatW() As Single
        Get
            Return Measure_Data(M_LLFW)
        End Get
    End Property

    '-------- FP  体脂肪率 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FatP() As Single
        Get
            Return Measure_Data(M_FP)
        End Get
    End Property

    '-------- A_FP   体脂肪率       腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_FatP() As Single
        Get
            Return Measure_Data(M_AFP)
        End Get
    End Property

    '-------- L_FP   体脂肪率       脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_FatP() As Single
        Get
            Return Measure_Data(M_LFP)
        End Get
    End Property

    '-------- RA_FP 体脂肪率   ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_FatP() As Single
        Get
            Return Measure_Data(M_RAFP)
        End Get
    End Property

    '-------- LA_FP          　〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_FatP() As Single
        Get
            Return Measure_Data(M_LAFP)
        End Get
    End Property

    '-------- RL_FP          　〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_FatP() As Single
        Get
            Return Measure_Data(M_RLFP)
        End Get
    End Property

    '-------- LL_FP         ：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_FatP() As Single
        Get
            Return Measure_Data(M_LLFP)
        End Get
    End Property

    '-------- VF_A　内脂面格付け --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property VFA() As Integer
        Get
            ' Measure_Data holds Single values, and the conversion to Integer rounds half to even,
            ' so 6.5 gives 6 and 7.5 gives 8.
            Return Measure_Data(M_VFA)
        End Get
    End Property

    '-------- SW 骨格筋重量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SkeletalW() As Single
        Get
            Return Measure_Data(M_SW)
        End Get
    End Property

    '-------- A_SW   骨格筋重量        腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_SkelW() As Single
        Get
            Return Measure_Data(M_ASW)
        End Get
    End Property

    '-------- L_SW   骨格筋重量        脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_SkelW() As Single
        Get
            Return Measure_Data(M_LSW)
        End Get
    End Property

    '-------- RA_SW 骨格筋重量  ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_SkelW() As Single
        Get
            Return Measure_Data(M_RASW)
        End Get
    End Property

    '-------- LA_SW          　〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_SkelW() As Single
        Get
            Return Measure_Data(M_LASW)
        End Get
    End Property

    '-------- RL_SW          　〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_SkelW() As Single
        Get
            Return Measure_Data(M_RLSW)
        End Get
    End Property

    '-------- LL_SW          　〃：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_SkelW() As Single
        Get
            Return Measure_Data(M_LLSW)
        End Get
    End Property

    '-------- SP 筋率 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SkeletalP() As Single
        Get
            Return Measure_Data(M_SP)
        End Get
    End Property

    '-------- A_SP 筋率    腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_SkelP() As Single
        Get
            Return Measure_Data(M_ASP)
        End Get
    End Property

    '-------- L_SP 筋率    脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_SkelP() As Single
        Get
            Return Measure_Data(M_LSP)
        End Get
    End Property

    '-------- RA_SP 筋率   ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_SkelP() As Single
        Get
            Return Measure_Data(M_RASP)
        End Get
    End Property

    '-------- LA_SP          　〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_SkelP() As Single
        Get
            Return Measure_Data(M_LASP)
        End Get
    End Property

    '-------- RL_SP          　〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_SkelP() As Single
        Get
            Return Measure_Data(M_RLSP)
        End Get
    End Property

    '-------- LL_SP         ：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_SkelP() As Single
        Get
            Return Measure_Data(M_LLSP)
        End Get
    End Property

    '-------- BW 骨量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BoneW() As Single
        Get
            Return Measure_Data(M_BW)
        End Get
    End Property

    '-------- WW 水分量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property WaterW() As Single
        Get
            Return Measure_Data(M_WW)
        End Get
    End Property

    '-------- BM 基礎代謝 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BMetabolic() As Single
        Get
            Return Measure_Data(M_BM)
        End Get
    End Property

    '-------- SBM 標準代謝 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property St_BMetabolic() As Single
        Get
            Return Measure_Data(M_SBM)
        End Get
    End Property

    '-------- TR_FW 体脂肪量  ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_FatW() As Single
        Get
            Return Measure_Data(M_TFW)
        End Get
    End Property

    '-------- TR_FP 体脂肪率  ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_FatP() As Single
        Get
            Return Measure_Data(M_TFP)
        End Get
    End Property

    '-------- TR_SW 骨格筋重量：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_SkelW() As Single
        Get
            Return Measure_Data(M_TSW)
        End Get
    End Property

    '-------- TR_SP 筋率   ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_SkelP() As Single
        Get
            Return Measure_Data(M_TSP)
        End Get
    End Property

    '-------- LNW 除脂肪重量 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeanW() As Single
        Get
            Return Measure_Data(M_LNW)
        End Get
    End Property

    '-------- RA_LNW         ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_LeanW() As Single
        Get
            Return Measure_Data(M_RALNW)
        End Get
    End Property

    '-------- LA_LNW          〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_LeanW() As Single
        Get
            Return Measure_Data(M_LALNW)
        End Get
    End Property

    '-------- RL_LNW          〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_LeanW() As Single
        Get
            Return Measure_Data(M_RLLNW)
        End Get
    End Property

    '-------- LL_LNW          〃：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_LeanW() As Single
        Get
            Return Measure_Data(M_LLLNW)
        End Get
    End Property

    '-------- TR_LNW         ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_LeanW() As Single
        Get
            Return Measure_Data(M_TLNW)
        End Get
    End Property

    '-------- A_LNW          ：両腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ArmLeg_LeanW() As Single
        Get
            Return Measure_Data(M_ALLNW)
        End Get
    End Property

    '-------- SMI --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SMI() As Single
        Get
            Return Measure_Data(M_SMI)
        End Get
    End Property

    '-------- OI 肥満指数 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Obesity() As Single
        Get
            Return Measure_Data(M_OI)
        End Get
    End Property

    '-------- 体型判定 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Body_Judgment() As Integer
        Get
            Return Measure_Data(M_BJ)
        End Get
    End Property

    '-------- EX DF870内部情報  ： シリアル番号 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SerialNumber() As Integer
        Get
            Return Measure_Data(M_EX)
        End Get
    End Property

    '-------- PNO 個人データＮｏ --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Personal_Num() As Integer
        Get
            ' Filled from the ID item, the header at index 52 in Measure_Header.
            Return Measure_Data(M_PNO)
        End Get
    End Property

    '-------- BMI 体格指数 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BMI_Judgment() As Integer
        Get
            ' Judg_Data holds judgement codes from the items listed in Judg_Header, indexed with
            ' the same M_ constants; the BMI judgement comes from the LB item.
            Return Judg_Data(M_BMI)
        End Get
    End Property

    '-------- FP  体脂肪率 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_FP)
        End Get
    End Property

    '-------- A_FP   体脂肪率 腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_AFP)
        End Get
    End Property

    '-------- L_FP   体脂肪率 脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_LFP)
        End Get
    End Property

    '-------- RA_FP 体脂肪率   ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_RAFP)
        End Get
    End Property

    '-------- LA_FP          　〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_LAFP)
        End Get
    End Property

    '-------- RL_FP          　〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_RLFP)
        End Get
    End Property

    '-------- LL_FP         ：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_LLFP)
        End Get
    End Property

    '-------- VF_A　内脂面格付け --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property VFA_Judgment() As Integer
        Get
            Return Judg_Data(M_VFA)
        End Get
    End Property

    '-------- SP 筋率 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_SP)
        End Get
    End Property

    '-------- A_SP 筋率 腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Arm_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_ASP)
        End Get
    End Property

    '-------- L_SP 筋率 脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Leg_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_LSP)
        End Get
    End Property

    '-------- RA_SP 筋率   ：右腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightArm_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_RASP)
        End Get
    End Property

    '-------- LA_SP          　〃：左腕 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftArm_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_LASP)
        End Get
    End Property

    '-------- RL_SP          　〃：右脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RightLeg_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_RLSP)
        End Get
    End Property

    '-------- LL_SP         ：左脚 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property LeftLeg_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_LLSP)
        End Get
    End Property

    '-------- BM 基礎代謝 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BMetabolic_Judgment() As Integer
        Get
            Return Judg_Data(M_BM)
        End Get
    End Property

    '-------- TR_FP 体脂肪率  ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_FatP_Judgment() As Integer
        Get
            Return Judg_Data(M_TFP)
        End Get
    End Property

    '-------- TR_SP 筋率   ：体幹 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Trunk_SkelP_Judgment() As Integer
        Get
            Return Judg_Data(M_TSP)
        End Get
    End Property

    '-------- OI 肥満指数 --------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Obesity_Judgment() As Integer
        Get
            Return Judg_Data(M_OI)
        End Get
    End Property

    ''' <summary>
    ''' Versionを表す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>defVerを表示する。
    ''' </remarks>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Version() As String
        Get
            Return defVer
        End Get
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870に設定されているプロテクト番号")> _
    Public Property Protect() As String
        Get
            ' Compared by exact string equality with PROTECT_DEBUG wherever debug features are
            ' gated.
            Return Pro_Protect
        End Get
        Set(ByVal value As String)
            Pro_Protect = value
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870デバッグモード")> _
    Public Property Debug_Mode() As Integer
        Get
            Return Pro_DebugMode
        End Get
        Set(ByVal value As Integer)
            ' Only 0 to 3 are kept; any other value, such as 4, resets to 0. Modes 1 and 3 skip
            ' the state checks in the request methods and enable the monitor events, and modes 2
            ' and 3 allow impedance writes.
            If value >= 0 And value <= 3 Then
                Pro_DebugMode = value
            Else
                Pro_DebugMode = 0
            End If
        End Set
    End Property

    '********************************************
    '*                 Impedance
    '********************************************
    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右腕のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_RightArm() As Single
        Get
            ' Check_Imp returns Imp_Data at that index, which Save_Data fills from received items
            ' or the setter fills in debug mode.
            Return Check_Imp(I_RA)
        End Get
        Set(ByVal value As Single)
            ' Writes are ignored unless Pro_Protect equals PROTECT_DEBUG and Debug_Mode is at
            ' least 2. Accepted values are clamped by Check_Limit, to 100 to 700 for the limbs.
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RA) = Check_Limit(1, I_RA, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左腕のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_LeftArm() As Single
        Get
            Return Check_Imp(I_LA)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LA) = Check_Limit(1, I_LA, value)
                End If
            End If
        End Set
    End Property


    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右脚のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_RightLeg() As Single
        Get
            Return Check_Imp(I_RL)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RL) = Check_Limit(1, I_RL, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左脚のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_LeftLeg() As Single
        Get
            Return Check_Imp(I_LL)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LL) = Check_Limit(1, I_LL, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 体幹のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_Trunk() As Single
        Get
            Return Check_Imp(I_TR)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    ' Check_Limit holds the trunk value to 1 to 100.
                    Imp_Data(I_TR) = Check_Limit(1, I_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 両腕のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_ArmZ() As Single
        Get
            Return Check_Imp(I_AZ)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    ' Check_Limit holds the both-arms value to 100 to 1200.
                    Imp_Data(I_AZ) = Check_Limit(1, I_AZ, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右腕＋体幹部のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_RA_Trunk() As Single
        Get
            Return Check_Imp(I_RA_TR)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    ' Check_Limit holds the limb-plus-trunk values to 100 to 800.
                    Imp_Data(I_RA_TR) = Check_Limit(1, I_RA_TR, value)
                End If
            End If

        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左腕＋体幹部のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_LA_Trunk() As Single
        Get
            Return Check_Imp(I_LA_TR)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LA_TR) = Check_Limit(1, I_LA_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右脚＋体幹部のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_RL_Trunk() As Single
        Get
            Return Check_Imp(I_RL_TR)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RL_TR) = Check_Limit(1, I_RL_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左脚＋体幹部のインピーダンス 20k[Ω]")> _
    Public Property Imp_20k_LL_Trunk() As Single
        Get
            Return Check_Imp(I_LL_TR)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LL_TR) = Check_Limit(1, I_LL_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右腕のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_RightArm() As Single
        Get
            ' The 100k set is stored at the 20k index plus 10, which is Imp_Data(11) here.
            Return Check_Imp(I_RA + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    ' Clamping uses the 20k limits of the same site before storing at the +10
                    ' slot, so 900 becomes 700 in Imp_Data(11).
                    Imp_Data(I_RA + 10) = Check_Limit(1, I_RA, value)
                End If
            End If

        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左腕のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_LeftArm() As Single
        Get
            Return Check_Imp(I_LA + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LA + 10) = Check_Limit(1, I_LA, value)
                End If
            End If
        End Set
    End Property


    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右脚のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_RightLeg() As Single
        Get
            Return Check_Imp(I_RL + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RL + 10) = Check_Limit(1, I_RL, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左脚のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_LeftLeg() As Single
        Get
            Return Check_Imp(I_LL + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LL + 10) = Check_Limit(1, I_LL, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 体幹のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_Trunk() As Single
        Get
            Return Check_Imp(I_TR + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_TR + 10) = Check_Limit(1, I_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 両腕のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_ArmZ() As Single
        Get
            Return Check_Imp(I_AZ + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_AZ + 10) = Check_Limit(1, I_AZ, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右腕＋体幹部のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_RA_Trunk() As Single
        Get
            Return Check_Imp(I_RA_TR + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RA_TR + 10) = Check_Limit(1, I_RA_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左腕＋体幹部のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_LA_Trunk() As Single
        Get
            Return Check_Imp(I_LA_TR + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LA_TR + 10) = Check_Limit(1, I_LA_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 右脚＋体幹部のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_RL_Trunk() As Single
        Get
            Return Check_Imp(I_RL_TR + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_RL_TR + 10) = Check_Limit(1, I_RL_TR, value)
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category(CATEGORY_NAME)> _
    <System.ComponentModel.Description("DF870 左脚＋体幹部のインピーダンス 100k[Ω]")> _
    Public Property Imp_100k_LL_Trunk() As Single
        Get
            Return Check_Imp(I_LL_TR + 10)
        End Get
        Set(ByVal value As Single)
            If Pro_Protect = PROTECT_DEBUG Then
                If Pro_DebugMode >= 2 Then
                    Imp_Data(I_LL_TR + 10) = Check_Limit(1, I_LL_TR, value)
                End If
            End If
        End Set
    End Property

    '********************************************
    '*   メソッド実行の準備と送信開始
    '********************************************
    Private Sub Pre_Method()
        ' Common start of every exchange: stop the timers, zero the retry counts and rebuild the
        ' tables. Clear_Variable then resets the intervals and puts Comm_Mode at W_SOH_F, and ENQ
        ' is queued. The command body is built here from the current properties, so later property
        ' changes do not alter an exchange already started.
        Call Timer_OFF()
        Call Clear_Counter(True, True, True, True, True)
        Call First_Set()
        Call Clear_Variable()
        ' Clearing the error here lets a new exchange start after a reported error.
        Pro_ErrCode = 0
        Send_Data = ENQ
        Send_Command = Make_SendText()
        ' ENQ goes out on the first Timer_Output tick, after which Timer_Output_Tick waits for ACK
        ' in W_ACK_F.
        Call Pre_Send()
    End Sub

    '-------- 作業実行の準備をする --------
    Public Sub Start()
        ' Clears the status and buffers, restores Personal_Data 0 to 10 from the defaults and
        ' zeros clothes and gross, then sends ZS00 with the GR item.
        Call Clear_Status()
        Call Clear_Data()
        F_Method = METHOD_START
        Call Pre_Method()
    End Sub

    '*********************************************
    '*   ゲストデータの要求
    '       引数：Kind = 0  個人データ・着衣補正値・CTを送信
    '                  = 1  インピーダンス 20k[Ω]を送信
    '                  = 2  インピーダンス 100k[Ω]を送信
    '*********************************************
    Public Function Send_Guest(ByVal Kind As Integer) As Boolean

        ' Debug modes 1 and 3 skip these state checks; otherwise a pending error refuses the call.
        If Pro_DebugMode <> 1 And Pro_DebugMode <> 3 Then
            If Pro_ErrCode <> 0 Then
                Send_Guest = False
                Exit Function
            Else  '現在の動作中は限定されている
                If Kind = M_GWRITE Then
                    ' Kind 0 is accepted only in WM_START_WEIGHT, WM_MEA_WEIGHT, WM_MINUS or
                    ' WM_WEIGHT, and in WM_MEA_WEIGHT only while Pro_Gross is below 2: a gross of
                    ' 1.5 passes and 2.0 is refused.
                    If Pro_WorkingMode <> WM_START_WEIGHT And _
                            Pro_WorkingMode <> WM_MEA_WEIGHT And _
                            Pro_WorkingMode <> WM_MINUS And _
                            Pro_WorkingMode <> WM_WEIGHT Then
                        Send_Guest = False
                        Exit Function
                    ElseIf Pro_WorkingMode = WM_MEA_WEIGHT And Pro_Gross >= 2 Then

                        Send_Guest = False
                        Exit Function
                    End If
                Else  'Kind <>0
                    ' The impedance kinds need the device to be waiting for the measure key, or a
                    ' guest send to be already under way.
                    If Pro_WorkingMode <> WM_WAIT_MEAKEY And _
                            Pro_WorkingMode <> WM_SEND_GUEST Then
                        Send_Guest = False
                        Exit Function
                    End If
                End If
            End If
        End If

        ' This check applies in every debug mode: the impedance kinds also need Debug_Mode 2 or 3
        ' and the debug protect string.
        If Kind > 0 Then  'インピーダンスはデバッグ時のみ
            If Pro_DebugMode < 2 Or _
                    Pro_Protect <> PROTECT_DEBUG Then
                Send_Guest = False
                Exit Function
            End If
        End If


        F_Method = METHOD_GUEST
        ' The mode is set before Pre_Method runs. After the EOT goes out, Timer_Output_Tick moves
        ' the mode to WM_WAIT_MEAKEY and raises Ready.
        Pro_WorkingMode = WM_SEND_GUEST
        Guest_Kind = Kind

        Pre_Method()
        Send_Guest = True
    End Function
#Region " Call function: Private function "
    ''' <summary>
    ''' Asks for the next stored record with ZS82, which carries no items. It is called after the
    ''' Read_Memory EOT and after each complete memory reply while F_Memory is False.
    ''' </summary>
    Private Sub Request_NextMemory()
        F_Method = METHOD_SEND_MEM
        Pro_WorkingMode = WM_SEND_MEM
        Pre_Method()
    End Sub
    ''' <summary>
    ''' Sends ZS83 to end memory reading; after its EOT, Timer_Output_Tick sets WM_COM_MEM and
    ''' raises Ready.
    ''' </summary>
    Private Sub Send_End_Memory()
        F_Method = METHOD_COM_MEM
        Pre_Method()

    End Sub

    '***************************************************************************************


#End Region
    ''' <summary>
    ''' Sends ZS06 with no items. Outside debug modes 1 and 3 it is allowed only in WM_COMPLETE or
    ''' WM_ON with no pending error, and the reply is handled like any other.
    ''' </summary>
    Public Function ReSend() As Boolean
        'デバグ状態でないにもかかわらず状態がエラー状態のとき要求無視

        If Pro_DebugMode <> 1 And Pro_DebugMode <> 3 Then
            If Pro_ErrCode <> 0 Then
                ReSend = False
                Exit Function
            End If
            '測定完了後またはON状態で呼び出し可能
            If Pro_WorkingMode <> WM_COMPLETE And Pro_WorkingMode <> WM_ON Then
                ReSend = False
                Exit Function
            End If

        End If
        Pro_WorkingMode = WM_RESEND
        F_Method = METHOD_RESEND

        Call Pre_Method()
        ReSend = True
    End Function

    '********************************************
    '   測定キーの要求
    '********************************************
    Public Function Start_FAT() As Boolean
        'デバグ状態でないにもかかわらず状態がコマンド受付状態でないとき要求無視

        If Pro_DebugMode <> 1 And Pro_DebugMode <> 3 Then
            ' Sends ZS40. Outside debug modes 1 and 3 it is allowed only while the mode is
            ' WM_WAIT_MEAKEY with no pending error.
            If Pro_ErrCode <> 0 Then
                Start_FAT = False
                Exit Function
            Else
                If Pro_WorkingMode <> WM_WAIT_MEAKEY Then
                    Start_FAT = False
                    Exit Function
                End If
            End If
        End If

        F_Method = METHOD_MEA_KEY
        Pro_ErrCode = 0
        Pre_Method()
        Start_FAT = True  'エラーなし
    End Function

    Public Function Return_FAT() As Boolean
        'デバグ状態でないにもかかわらず状態がエラー状態の時要求は無視される

        If Pro_DebugMode <> 1 And Pro_DebugMode <> 3 Then
            ' Outside debug modes 1 and 3 the call is allowed only in WM_MEA_IMP, WM_MEASURE or
            ' WM_COMPLETE (9 to 11), or in WM_ON (14); WM_WEIGHT (6), for example, is refused.
            If Pro_ErrCode <> 0 Then
                Return_FAT = False
                Exit Function
            End If
            '測定中・測定完了後でないときは要求無視される
            If (Pro_WorkingMode < WM_MEA_IMP Or Pro_WorkingMode > WM_COMPLETE) AndAlso Pro_WorkingMode <> WM_ON Then
                Return_FAT = False
                Exit Function
            End If
        End If

        F_Method = METHOD_RETURN_FAT
        Pre_Method()
        Return_FAT = True  'エラーなし
    End Function

    Public Sub Comm_Check()

        ' Makes no state check. After the EOT, Timer_Zero waits for a reply, and Answer reports
        ' True on a space status or False once the retries run out.
        F_Method = METHOD_COMM_CHECK
        Pro_WorkingMode = WM_COMM_CHECK
        Pre_Method()
    End Sub

    '********************************************
    '   メモリデータの読み込み(End_Dateまで)
    '********************************************
    Public Sub Read_Memory()

        ' Starts memory reading: ZS81 carries the ID, plus CT when F_CTOffset is set, and after
        ' its EOT Timer_Output_Tick chains into Request_NextMemory. Records are then taken one by
        ' one until one is dated before End_Date or the weeks item is 99.
        F_Method = METHOD_PRE_MEM
        Pro_WorkingMode = WM_PRE_MEM
        Pre_Method()
    End Sub

    '********************************************
    '   個人番号(ID)の設定・クリア
    '********************************************
    Public Sub Set_Personal()

        ' Sends ID, waist, height, age and sex as six-character fields, with no state check. After
        ' its EOT the mode becomes WM_COM_PERSONAL and Ready is raised.
        F_Method = METHOD_SET_PERSONAL
        Pro_WorkingMode = WM_SET_PERSONAL
        Pre_Method()
    End Sub

    Public Sub Clear_Personal()

        ' Sends only the ID field, with no state check.
        F_Method = METHOD_CLEAR_PERSONAL
        Pro_WorkingMode = WM_CLEAR_PERSONAL
        Pre_Method()
    End Sub


    '********************************************
    '個人データ・測定データをクリアする
    '********************************************
    Public Function Clear_Property() As Boolean

        ' Resets the local data without sending anything; outside debug modes 1 and 3, a pending
        ' error refuses the call.
        If Pro_DebugMode <> 1 And Pro_DebugMode <> 3 Then
            If Pro_ErrCode <> 0 Then
                Clear_Property = False
                Exit Function
            End If


            ' And and AndAlso share one precedence level and are evaluated left to right. The call
            ' is accepted in WM_START_WEIGHT, WM_MINUS, WM_DOWN, WM_ON or WM_COMPLETE, or in
            ' WM_MEA_WEIGHT with Pro_Gross below 2.
            If Pro_WorkingMode <> WM_START_WEIGHT And Pro_WorkingMode <> WM_MINUS And _
                Pro_WorkingMode <> WM_DOWN And Pro_WorkingMode <> WM_ON And _
                Pro_WorkingMode <> WM_COMPLETE AndAlso _
                (Pro_WorkingMode <> WM_MEA_WEIGHT Or Pro_Gross >= 2) Then
                Clear_Property = False
                Exit Function
            End If

        End If


        '-------- データリセット --------
        Dim I As Integer


        ' P_WEEKS (5) and the end-date slots 12 to 14 are left as they are.
        For I = P_NO To P_SEX '#0 〜 4
            Personal_Data(I) = Personal_Default(I)
        Next
        For I = P_M_YEAR To P_CT '#6 〜 10
            Personal_Data(I) = Personal_Default(I)
        Next
        For I = M_Weight To M_LASTNO '0-52
            Measure_Data(I) = 0
            Judg_Data(I) = 0
        Next
        ' Unlike Clear_Data, this also clears FQ at index 0.
        For I = I_FQ To 20
            Imp_Data(I) = 0
        Next
        Clear_Property = True

    End Function

    '************************************************************
    '   受信処理
    '************************************************************
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        ' Runs on the serial port's event thread for each batch of incoming bytes and feeds them
        ' one character at a time through the Comm_Mode state machine. Characters not expected in
        ' the current state are dropped.
        Dim IN_DATA As String = ""
        Dim I As Integer
        Dim s As String
        'デバイス通信の状態によって受信した電文の扱い方を決めます
        If Pro_DFxxx = 9999 OrElse PortOpen = False Then 'ポートが閉じている時
            Exit Sub
        End If

        ' ReadExisting drains everything buffered, which may be several messages or part of one;
        ' Comm_Mode keeps the parsing position between calls.
        IN_DATA = SerialPort1.ReadExisting

        If Pro_Protect = PROTECT_DEBUG AndAlso _
            (Pro_DebugMode = 1 Or Pro_DebugMode = 3) Then
            RaiseEvent DataReceive(可視化(IN_DATA))
        End If
        For I = 1 To Len(IN_DATA)
            '機種からの返信
            s = Mid(IN_DATA, I, 1)
            Select Case Comm_Mode
                Case W_ACK_F
                    Select Case s
                        ' ENQ was acknowledged: frame the prepared command and send it, clearing
                        ' the NAK, T0 and BCC counts but not the T2 or output counts. The rest of
                        ' this batch is discarded.
                        Case ACK
                            Timer_Zero.Enabled = False
                            Send_Data = Make_SendData(Send_Command)
                            Clear_Counter(True, True, False, True, False)

                            Pre_Send()
                            Exit Sub
                        Case NAK
                            Timer_Zero.Enabled = False
                            ' A NAK stops the wait; Error_Retry resends ENQ after Timer_Retry.
                            Error_Retry("NAK")
                            Exit Sub
                    End Select
                Case W_ACK_S
                    Select Case s
                        Case ACK
                            Timer_Zero.Enabled = False
                            ' Frame acknowledged: send EOT, after which Timer_Output_Tick sets
                            ' W_SOH_F to wait for the reply.
                            Send_Data = EOT
                            Clear_Counter(True, True, False, True, False)
                            Pre_Send()
                            Exit Sub
                        Case NAK
                            Timer_Zero.Enabled = False
                            Error_Retry("NAK")
                            Exit Sub
                    End Select
                Case W_SOH_F
                    Select Case s
                        ' First SOH of a reply: from here, the 2-second Timer_Two bounds the rest
                        ' of the frame. In W_SOH_F every character except SOH and NAK is ignored.
                        Case SOH
                            Timer_Zero.Enabled = False
                            Clear_Counter(False, True, True, False, False)
                            Timer_Two.Enabled = True  'T2をスタートさせる
                            Comm_Mode = W_SOH_S
                        Case NAK
                            Timer_Zero.Enabled = False
                            Error_Retry("NAK")
                            Exit Sub
                    End Select
                Case W_SOH_S
                    Select Case s
                        Case SOH
                            ' Second SOH: collection starts, so Receive_Data holds everything
                            ' after the SOH pair, up to and including the check character.
                            Comm_Mode = W_ETX
                        Case Else
                    End Select
                Case W_ETX
                    ' Every character up to and including ETX is kept.
                    Receive_Data = Receive_Data & s
                    If s = ETX Then Comm_Mode = W_BCC
                Case W_BCC
                    ' The one character after ETX is the BCC; it stays as the last character of
                    ' Receive_Data for Check_BCC.
                    Receive_Data = Receive_Data & s
                    Comm_Mode = W_CR
                Case W_CR
                    ' Any character other than CR is ignored here, and the state stays W_CR.
                    If s = CR Then
                        Timer_Two.Enabled = False

                        Clear_Counter(True, True, True, False, True)
                        Check_ReceiveData()
                        ' If handling the reply started a new exchange (the next memory record,
                        ' the end of memory reading or a BCC retry), the rest of this batch is
                        ' dropped. Otherwise parsing continues with Comm_Mode back at W_SOH_F.
                        If F_Method <> METHOD_CLEAR Then Exit Sub

                    End If
                Case Else
            End Select
        Next
    End Sub


#Region "Timer"
    ''' <summary>
    ''' Sends Send_Data one character per tick. The timer is stopped while writing and restarted at
    ''' the end unless the message is complete, so no new tick is scheduled during a write. When the
    ''' last character goes out, the kind of message decides the next wait state.
    ''' </summary>
    Private Sub Timer_Output_Tick(sender As Object, e As Timers.ElapsedEventArgs)
        Dim S_Data As String
        Timer_Output.Interval = defOut

        Timer_Output.Enabled = False

        '1文字送信する
        Send_Num = Send_Num + 1
        ' Mid is 1-based, so Send_Num 1 writes the first character.
        S_Data = Mid(Send_Data, Send_Num, 1)
        SerialPort1.Write(S_Data)

        If Pro_Protect = PROTECT_DEBUG AndAlso (Pro_DebugMode = 1 Or Pro_DebugMode = 3) Then
            RaiseEvent DataSend(可視化(S_Data))
        End If

        '全て送信完了しているとき送信ストップ 
        If Send_Num = Send_Len Then
            ' The whole message is written: ENQ after one tick, a 30-character frame after 30.
            ' Stop the watchdog and choose the next step by comparing the whole string with EOT
            ' and ENQ.
            Timer_OutputTime.Enabled = False
            Send_Num = 0

            Select Case Send_Data
                Case EOT
                    F_Send_EOT = True

                    ' An error code set by Error_Counter is reported here, once its closing EOT
                    ' has been fully sent (Timer_OutputTime_Tick reports it when that EOT cannot go
                    ' out). It is then cleared so later calls are not refused.
                    If Pro_ErrCode <> 0 Then

                        If F_Method = METHOD_COMM_CHECK Then
                            F_Answer = False
                            RaiseEvent Answer(F_Answer)
                        Else
                            RaiseEvent WorkingError(Pro_ErrCode)

                        End If
                        Pro_ErrCode = 0
                        F_Method = METHOD_CLEAR
                    End If

                    Select Case F_Method
                        ' These methods end with their EOT. Any later reply is handled with no
                        ' method pending, so a bad BCC on it is dropped rather than retried.
                        Case METHOD_START, METHOD_RETURN_FAT, METHOD_MEA_KEY '送信完了
                            F_Method = METHOD_CLEAR
                        Case METHOD_GUEST
                            Pro_WorkingMode = WM_WAIT_MEAKEY
                            RaiseEvent Ready(Pro_WorkingMode)
                            F_Method = METHOD_CLEAR

                        Case METHOD_SET_PERSONAL, METHOD_CLEAR_PERSONAL
                            Pro_WorkingMode = WM_COM_PERSONAL  '個人データ送信完了
                            F_Method = METHOD_CLEAR
                            RaiseEvent Ready(Pro_WorkingMode)
                        Case METHOD_COMM_CHECK
                            ' Comm_Check and each memory request expect a reply: Timer_Zero bounds
                            ' the wait for it, and a timeout resends the EOT.
                            Timer_Zero.Enabled = True
                        Case METHOD_PRE_MEM

                            '正常終了 完全送信完了
                            F_Method = METHOD_CLEAR
                            ' Read_Memory's EOT leads straight into the first record request. Exit
                            ' Sub skips the Comm_Mode line below, because Pre_Method has already
                            ' set W_SOH_F.
                            Request_NextMemory()
                            Exit Sub
                        Case METHOD_SEND_MEM
                            Timer_Zero.Enabled = True
                        Case METHOD_COM_MEM
                            F_Memory = False
                            Pro_WorkingMode = WM_COM_MEM
                            F_Method = METHOD_CLEAR
                            RaiseEvent Ready(Pro_WorkingMode)
                    End Select
                    Comm_Mode = W_SOH_F

                    Exit Sub
                Case ENQ
                    ' ENQ sent: wait up to defT0 for ACK or NAK.
                    Comm_Mode = W_ACK_F
                    Timer_Zero.Interval = defT0
                    Timer_Zero.Enabled = True
                    Exit Sub
                Case Else
                    ' Any other string is the framed command: wait up to defT0 for its ACK.
                    Comm_Mode = W_ACK_S
                    Timer_Zero.Interval = defT0
                    Timer_Zero.Enabled = True
                    Exit Sub
            End Select
        End If
        'データが続いているときは、 Timer_Outputの割り込みを許可する
        Timer_Output.Enabled = True

    End Sub
    ''' <summary>
    ''' Fires when a message has not finished sending within 10 s. With no pending error, it counts
    ''' as a TO_Out failure and the message is sent again.
    ''' </summary>
    Private Sub Timer_OutputTime_Tick(sender As Object, e As Timers.ElapsedEventArgs)

        Timer_OutputTime.Enabled = False
        ' The closing EOT of an exchange that ran out of retries could not be sent either. The
        ' error is reported now, as Timer_Output_Tick reports it once that EOT has gone out.
        If Pro_ErrCode <> 0 Then
            If F_Method = METHOD_COMM_CHECK Then
                F_Answer = False
                RaiseEvent Answer(F_Answer)
            Else
                RaiseEvent WorkingError(Pro_ErrCode)
            End If
            Pro_ErrCode = 0
            F_Method = METHOD_CLEAR
            Comm_Mode = W_SOH_F
            Exit Sub
        End If
        Call Error_Retry("TO_Out")

    End Sub

    Private Sub Timer_Retry_Tick(sender As Object, e As Timers.ElapsedEventArgs)
        ' Fires once, defT3 after a NAK, to resend the current Send_Data from its start.
        Timer_Retry.Enabled = False
        Call Pre_Send()

    End Sub

    Private Sub Timer_Two_Tick(sender As Object, e As Timers.ElapsedEventArgs)
        ' The reply frame was not completed within defT2 of its first SOH: count a TO_2 failure
        ' and resend the last message.
        Timer_Two.Enabled = False

        Call Error_Retry("TO_2")

    End Sub
    Private Sub Timer_Zero_Tick(sender As Object, e As Timers.ElapsedEventArgs)

        ' No ACK, or no reply after the EOT, arrived within defT0: count a TO_0 failure and
        ' resend.
        Timer_Zero.Enabled = False
        Call Error_Retry("TO_0")

    End Sub
#End Region


    ''' <summary>
    ''' Builds the tables and control characters when the component is constructed.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        Call First_Set()
    End Sub

    ''' <summary>
    ''' Sets the starting properties, then the timer intervals and counters, then the serial
    ''' settings.
    ''' </summary>
    Private Sub UserControl_ReadProperties()

        Call Default_Set()
        Call Clear_Variable()

        Call Port_Default()

    End Sub

    '************************************************
    '定数配列の初期化
    '       各配列の名称
    '       各配列の小数点の位置
    '       各配列の上下限
    '************************************************

    Private Sub First_Set()
        '通信制御変数
        SOH = Chr(1)                                    'ASCII
        ' Rebuilds every header, decimal and limit table from literals. It runs from the
        ' constructor, PortOpen, Pre_Method and every Check_Limit call, so any change written into
        ' these public arrays is overwritten by the next call.
        STX = Chr(2)
        ETX = Chr(3)
        EOT = Chr(4)
        ENQ = Chr(5)
        ACK = Chr(6)
        CR = Chr(13)
        NAK = Chr(21)
        SP = Chr(32)

        '通信項目名名称配列
        Dim I As Integer
        Dim S As Object
        Dim S2 As Object
        S = {"WT", "BI", "FB", "FA", "FL", "FC", "FD", "FE", "FF", "BP", _
             "AP", "LP", "CP", "DP", "EP", "FP", "VF", "WX", "WY", "WZ", _
             "WK", "WL", "WM", "WN", "MB", "MA", "ML", "MC", "ME", "MF", _
             "MG", "BV", "BR", "WV", "WR", "BL", "BN", "FG", "GP", "WO", _
             "MH", "LM", "SN", "SO", "SP", "SQ", "SR", "SS", "SI", "OI", _
             "BJ", "EX", "ID"}

        ' Judgement IDs for indexes 0 to 40. AA appears at both 0 and 38; Save_Data stops at the
        ' first match, so an AA item always goes to index 0.
        S2 = {"AA", "LB", "LQ", "LR", "LS", "NA", "NB", "NC", "ND", "LC", _
              "LD", "LE", "NE", "NF", "NG", "NH", "LF", "LT", "LU", "LV", _
              "NI", "NJ", "NK", "NL", "LG", "LH", "LI", "NM", "NN", "NO", _
              "NP", "LX", "LN", "LW", "LJ", "LK", "NQ", "NR", "AA", "NS", _
              "OJ"}

        ' S is declared Object, so S(I) is a late-bound index into the array literal:
        ' Measure_Header(0) gets WT and Measure_Header(52) gets ID.
        For I = M_Weight To M_LASTNO       '00-52
            Measure_Header(I) = S(I)
        Next
        For I = M_Weight To M_JDGMAX   '00-40
            Judg_Header(I) = S2(I)
        Next

        S = {"EN", "WA", "HI", "AG", "SE", "MW", "SY", "SM", "SD", _
             "OS", "CT", "DS"}
        ' Decimals used when sending: height and DXA take one, so Make_SixText sends a height of
        ' 170 as " 170.0".
        S2 = {0, 0, 1, 0, 0, 0, 0, 0, 0, _
              0, 0, 1}
        For I = P_NO To P_DXA  '00-11
            Personal_Header(I) = S(I)
            Personal_Point(I) = S2(I)
        Next
        '個人データ上下限
        S = New Single() {0, 0, 100, 5, 0, 0, 2018, 1, 1, _
             -800, 0, -50}
        ' Bounds per personal index: ID 0 to 4, waist 0 to 150, height 100 to 210, age 5 to 99,
        ' sex 0 to 1, weeks 0 to 99, year 2018 to 2099, month 1 to 12, day 1 to 31, CT offset -800
        ' to 800, CT 0 to 500, DXA -50 to 50.
        S2 = New Single() {4, 150, 210, 99, 1, 99, 2099, 12, 31, _
              800, 500, 50}
        For I = P_NO To P_DXA  '00-11
            Personal_Lower(I) = S(I)
            Personal_Upper(I) = S2(I)
        Next

        'インピーダンス名称と小数点位置
        S = {"FQ", "RA", "LA", "RL", "LL", "TR", "AZ", "TA", "TB", "TL", _
             "TN"}
        ' Impedance decimals: none for FQ, one for the limbs and AZ, two for TR and the
        ' limb-plus-trunk items.
        S2 = {0, 1, 1, 1, 1, 2, 1, 2, 2, 2, _
              2}
        For I = I_FQ To I_LL_TR
            Imp_Header(I) = S(I)
            Imp_Point(I) = S2(I)
        Next
        'インピーダンス上下限
        S = New Single() {20, 100, 100, 100, 100, 1, 100, 100, 100, 100, _
             100}
        ' Impedance bounds: FQ 20 to 100, limbs 100 to 700, TR 1 to 100, AZ 100 to 1200,
        ' limb-plus-trunk 100 to 800.
        S2 = New Single() {100, 700, 700, 700, 700, 100, 1200, 800, 800, 800, _
              800}
        For I = I_FQ To I_LL_TR
            Imp_Lower(I) = S(I)
            Imp_Upper(I) = S2(I)
        Next

    End Sub

    ''' <summary>
    ''' Sets gravity back to defGR (2), clears the protect string and sets debug mode 0. Debug mode
    ''' 0 alone keeps the debug-gated features off until it is raised again.
    ''' </summary>
    Private Sub Default_Set()
        'パラメーターの初期設定を行う
        Pro_Grav = defGR
        Pro_Protect = String.Empty
        Pro_DebugMode = 0
        Pro_WorkingMode = WM_ELSE
    End Sub
    ''' <summary>
    ''' Closes an open port through PortOpen, so a close failure is reported as ERR_PORT. Then sets
    ''' 8 data bits, no parity, one stop bit, no flow control and RTS on.
    ''' </summary>
    Private Sub Port_Default()
        'ポートの初期設定を行う

        If PortOpen = True Then
            PortOpen = False
        End If

        SerialPort1.DataBits = 8
        SerialPort1.Parity = IO.Ports.Parity.None
        SerialPort1.StopBits = IO.Ports.StopBits.One
        SerialPort1.Handshake = IO.Ports.Handshake.None ' フロー制御なし
        SerialPort1.RtsEnable = True

    End Sub

    '-------- 制御変数の初期化 --------
    Private Sub Clear_Variable()
        ' Stops all five timers and restores their intervals (Timer_Output gets 20 ms here, while
        ' Pre_Send sets 10), puts Comm_Mode at the idle W_SOH_F and zeroes the retry counts.
        Timer_Zero.Enabled = False
        Timer_Zero.Interval = defT0
        Timer_Two.Enabled = False
        Timer_Two.Interval = defT2
        Timer_Retry.Enabled = False
        Timer_Retry.Interval = defT3
        Timer_Output.Enabled = False
        Timer_Output.Interval = 20
        Timer_OutputTime.Enabled = False
        Timer_OutputTime.Interval = 10000
        Comm_Mode = W_SOH_F  'COM状態初期

        Cnt_NAK = 0
        Cnt_T_Zero = 0
        Cnt_T_Two = 0
        Cnt_BCC = 0
        Cnt_Output = 0

    End Sub

    '-------- データの初期化 --------
    Private Sub Clear_Data()
        ' Zeros gross and clothes, resets the mode and error, restores Personal_Data 0 to 10 from
        ' Personal_Default and zeros the measurement and judgement data. The impedance data is
        ' zeroed from index 1, so FQ at Imp_Data(0) is kept.
        Dim I As Integer

        Pro_Gross = 0
        Pro_Clothes = 0

        Pro_WorkingMode = WM_ELSE    '動作状態表示 無し
        Pro_ErrCode = 0

        For I = P_NO To P_CT

            Personal_Data(I) = Personal_Default(I)

        Next

        For I = M_Weight To M_LASTNO '0-52
            Measure_Data(I) = 0
            Judg_Data(I) = 0
        Next
        For I = I_RA To 20
            Imp_Data(I) = 0
        Next
    End Sub


    '**************************************
    '　通信システムを構成
    '**************************************
    '-------- 送信の設定 --------
    Private Sub Pre_Send()

        'SendDataを送信する
        Send_Num = 0

        ' Starts sending the whole of Send_Data from its first character. First sends and retries
        ' both come here, so a retry always repeats the complete message; the receive buffer is
        ' emptied so that a repeated reply starts clean.
        Receive_Data = String.Empty      '受信データバッファを空に
        Send_Len = Len(Send_Data)
        Timer_Output.Interval = defOut
        Timer_Output.Enabled = True
        ' The watchdog runs alongside the per-character timer until Timer_Output_Tick stops it.
        Timer_OutputTime.Enabled = True

    End Sub
    '************************************************
    '　受信した電文の内容を判断する
    '       Receive_Dataに代入された文字列を判断する
    '************************************************
    Private Sub Check_ReceiveData()
        ' Handles one complete reply frame in Receive_Data. After a good BCC it ends the pending
        ' method, reads the status letter and updates Pro_WorkingMode, raising Ready, DataChange,
        ' DataFixed or WorkingError. Ready and DataChange are mostly raised only when the mode
        ' actually changes.
        Dim S_Receive As String
        Dim Result As Single

        Dim F_Sub As Integer  '実行したメソッドを記録する
        Dim W_PreMode As Integer  '処理の前にPro_WorkingModeに収納されていた値を一時記憶

        F_Sub = F_Method  '必ず先に代入
        W_PreMode = Pro_WorkingMode

        If Check_BCC() = True Then
            ' F_Method is cleared on any good frame, so F_Sub is what later tells a Comm_Check
            ' reply apart in the space case.
            F_Method = METHOD_CLEAR  '受信終了したのでクリアする
            Clear_Counter(False, False, False, True, False) '今までのエラー計数をクリアする
            Pro_ErrCode = 0

            ' The status is the single character before the first STX: if STX is the 5th character
            ' of Receive_Data, the 4th is read.
            S_Receive = Mid(Receive_Data, InStr(1, Receive_Data, STX) - 1, 1)

            Select Case S_Receive
                Case S_WAIT_R
                    Pro_WorkingMode = WM_ELSE
                    If W_PreMode <> Pro_WorkingMode Then
                        RaiseEvent Ready(Pro_WorkingMode)
                    End If

                Case S_INITIAL_I
                    Comm_Mode = W_SOH_F
                    Pro_WorkingMode = WM_INITIAL
                    If W_PreMode <> Pro_WorkingMode Then
                        RaiseEvent DataChange(Pro_WorkingMode)
                    End If

                Case S_MEA_WEIGHT_S, S_MINUS_M
                    ' Gross is the six characters before the first comma, matching the fixed-width
                    ' field, so an item ending "  62.5," gives 62.5. A zero gross means
                    ' WM_START_WEIGHT and raises Ready only when the mode changes; any nonzero
                    ' reading raises DataChange every time.
                    Result = Val(Mid(Receive_Data, InStr(1, Receive_Data, ",") - 6, 6))
                    If S_Receive = S_MEA_WEIGHT_S Then
                        Pro_WorkingMode = WM_MEA_WEIGHT
                    Else
                        Pro_WorkingMode = WM_MINUS
                    End If
                    Pro_Gross = Result
                    If Result = 0 Then
                        Pro_WorkingMode = WM_START_WEIGHT
                        If W_PreMode <> Pro_WorkingMode Then
                            RaiseEvent Ready(Pro_WorkingMode)
                        End If
                    Else
                        RaiseEvent DataChange(Pro_WorkingMode)
                    End If
                Case S_OVER_O, S_UNDER_U
                    '重量超過、過小の知らせ
                    Pro_WorkingMode = WM_MEA_WEIGHT
                    If S_Receive = S_OVER_O Then
                        ' Over and under are reported as errors and the mode falls back to
                        ' WM_ELSE. The error code is cleared at once so that later requests are
                        ' not refused.
                        Pro_ErrCode = ERR_OVER
                    Else
                        Pro_ErrCode = ERR_UNDER
                    End If
                    RaiseEvent WorkingError(Pro_ErrCode)
                    Pro_ErrCode = 0
                    Pro_WorkingMode = WM_ELSE
                Case S_INIT_HIGH_H, S_INIT_LOW_L
                    '初期化レンジ上限、下限
                    Pro_WorkingMode = WM_INITIAL
                    If S_Receive = S_INIT_HIGH_H Then
                        Pro_ErrCode = ERR_INIT_HIGH
                    Else
                        Pro_ErrCode = ERR_INIT_LOW
                    End If
                    RaiseEvent WorkingError(Pro_ErrCode)
                    Pro_ErrCode = 0
                    Pro_WorkingMode = WM_ELSE
                Case S_ERR2_B
                    ' E2 is reported, and the mode stays WM_WEIGHT afterwards.
                    Pro_WorkingMode = WM_WEIGHT
                    Pro_ErrCode = ERR_E2
                    RaiseEvent WorkingError(Pro_ErrCode)
                    Pro_ErrCode = 0
                    Pro_WorkingMode = WM_WEIGHT
                Case S_ERR1_A, S_ERR3_C
                    Pro_WorkingMode = WM_MEA_IMP
                    If S_Receive = S_ERR1_A Then
                        Pro_ErrCode = ERR_E1
                    Else
                        Pro_ErrCode = ERR_E3
                    End If
                    RaiseEvent WorkingError(Pro_ErrCode)
                    Pro_ErrCode = 0
                    ' After E1 or E3 the mode returns to WM_WAIT_MEAKEY, so Start_FAT is accepted
                    ' again.
                    Pro_WorkingMode = WM_WAIT_MEAKEY

                Case S_WEIGHT_P
                    Pro_WorkingMode = WM_WEIGHT
                    '-------- 測定完了時にデータを保存 --------
                    Call Save_Data()
                    ' Save_Data stores the items before DataFixed is raised, so handlers can
                    ' already read Weight and the other values.
                    RaiseEvent DataFixed(Pro_WorkingMode)

                Case S_MEAKEY_W
                    Pro_WorkingMode = WM_WAIT_MEAKEY
                    RaiseEvent Ready(Pro_WorkingMode)

                Case S_DOWN_X
                    'ロジカルＤＯＷＮ
                    If W_PreMode <> WM_COMPLETE Then
                        ' A DOWN status right after WM_COMPLETE is ignored; otherwise it is
                        ' reported as ERR_DOWN and the mode goes to WM_ELSE.
                        Pro_ErrCode = ERR_DOWN
                        RaiseEvent WorkingError(Pro_ErrCode)
                        Pro_ErrCode = 0

                        Pro_WorkingMode = WM_ELSE
                    End If

                Case S_MEA_IMP_F, S_MEASURE_G
                    If S_Receive = S_MEA_IMP_F Then
                        Pro_WorkingMode = WM_MEA_IMP
                    Else
                        Pro_WorkingMode = WM_MEASURE
                    End If
                    If W_PreMode <> Pro_WorkingMode Then
                        RaiseEvent DataChange(Pro_WorkingMode)
                    End If

                Case S_COMPLETE_
                    ' Space status: after Comm_Check it only confirms the link; after any other
                    ' method it carries the full result.
                    If F_Sub = METHOD_COMM_CHECK Then
                        F_Answer = True
                        RaiseEvent Answer(F_Answer)
                    Else
                        Call Save_Data()
                        ' A record whose month is 0 is stamped with today's date.
                        If Personal_Data(P_M_MONTH) = 0 Then
                            Personal_Data(P_M_YEAR) = Date.Today.Year
                            Personal_Data(P_M_MONTH) = Date.Today.Month
                            Personal_Data(P_M_DAY) = Date.Today.Day
                        End If
                        ' During memory reading, a set F_Memory ends the run. Otherwise the record
                        ' is reported with DataFixed, the mode still being WM_SEND_MEM, and the
                        ' next record is requested. Exit Sub skips the reset below because
                        ' Pre_Method has already cleared Receive_Data and Comm_Mode.
                        If W_PreMode = WM_SEND_MEM Then
                            If F_Memory Then
                                F_Memory = False
                                Call Send_End_Memory()
                                Exit Sub
                            Else
                                RaiseEvent DataFixed(Pro_WorkingMode)
                                Call Request_NextMemory()
                                Exit Sub
                            End If
                        Else

                            ' Any other complete reply marks the measurement as complete.
                            Pro_WorkingMode = WM_COMPLETE
                            RaiseEvent DataFixed(Pro_WorkingMode)
                        End If
                    End If
                Case S_ON_Q
                    Pro_WorkingMode = WM_ON
                    If W_PreMode <> Pro_WorkingMode Then
                        RaiseEvent DataChange(Pro_WorkingMode)
                    End If

                Case S_ZEROERR
                    ' A Z status is reported as ERR_ZERO and the mode goes to WM_ELSE.
                    Pro_ErrCode = ERR_ZERO
                    RaiseEvent WorkingError(Pro_ErrCode)
                    Pro_ErrCode = 0
                    Pro_WorkingMode = WM_ELSE

            End Select
        Else  'CHECK_BCC
            ' A bad reply to an exchange of the PC's keeps its method and is asked for again: the
            ' EOT is sent again. A bad frame while no exchange is under way is dropped.
            If F_Method <> METHOD_CLEAR Then
                Call Error_Retry("BCC")
            End If
        End If

        ' The buffer and the state are reset for the next frame, whatever the outcome.
        Receive_Data = String.Empty
        Comm_Mode = W_SOH_F

    End Sub

    '************************************************
    '受信した電文から各データを取り出して保存する
    '************************************************
    Private Sub Save_Data()
        ' Parses the items between STX and ETX, each a two-letter ID, a value and a comma, and
        ' stores each one by its ID. Unknown IDs are skipped, and a last item with no comma after
        ' it is dropped.
        Dim I As Integer
        Dim J As Integer

        I = InStr(1, Receive_Data, STX)
        ' J is the length of the data block: with STX at 5 and ETX at 30, it is 24 characters
        ' starting at position 6.
        J = InStr(1, Receive_Data, ETX) - I - 1  'データブロック

        Dim M_Text As String
        Dim M_ID As String
        Dim M_Value As Single
        Dim Pos As Integer

        M_Text = Mid(Receive_Data, I + 1, J)

        Do
            Pos = InStr(1, M_Text, ",")

            If Pos = 0 Then
                Exit Do
            End If
            'ID,VALUEに応じた処理

            M_ID = Mid(M_Text, 1, 2)

            ' The value is everything after the ID up to the comma, read by Val, so "WT  62.5,"
            ' gives ID WT and 62.5. Val stops at the first character it cannot read and gives 0
            ' when nothing is readable.
            M_Value = Val(Mid(M_Text, 3, Pos - 3))

            Select Case M_ID

                ' GW, CA and GR items go to the gross, clothes and gravity fields rather than to
                ' the arrays.
                Case H_Gross
                    Pro_Gross = M_Value
                Case H_Clothes
                    Pro_Clothes = M_Value
                Case H_Grav
                    Pro_Grav = M_Value

                Case Else

                    ' The search order is measurement, then judgement, then personal, then
                    ' impedance headers, and the first match wins.
                    For I = M_Weight To M_LASTNO
                        If M_ID = Measure_Header(I) Then

                            Measure_Data(I) = M_Value
                            GoTo Check_End
                        End If
                    Next

                    For I = M_Weight To M_JDGMAX
                        If M_ID = Judg_Header(I) Then

                            Judg_Data(I) = M_Value
                            GoTo Check_End
                        End If
                    Next
                    For I = P_NO To P_CT
                        '個人データとCTの保存
                        If M_ID = Personal_Header(I) Then
                            ' A weeks value of 99 marks the end of the memory data: F_Memory is
                            ' set, and the rest of the frame, including the date check below, is
                            ' skipped.
                            If I = P_WEEKS And M_Value = 99 Then
                                F_Memory = True
                                Exit Sub
                            End If

                            Personal_Data(I) = M_Value

                            GoTo Check_End
                        End If
                    Next

                    For I = I_FQ To I_LL_TR
                        If M_ID = Imp_Header(I) Then
                            ' FQ must arrive before the other impedance items. Each later item
                            ' goes to the 20k slot when the stored FQ is 20 and to the +10 slot
                            ' otherwise, so FQ 100 followed by RA 512 stores Imp_Data(11) = 512.
                            If M_ID <> Imp_Header(I_FQ) Then
                                If Imp_Data(I_FQ) = 20 Then '20 K
                                    Imp_Data(I) = M_Value
                                Else
                                    Imp_Data(I + 10) = M_Value '100k
                                End If
                            Else
                                Imp_Data(I) = M_Value
                            End If
                            Exit For
                        End If
                    Next
Check_End:
            End Select

            ' Drop the item just read and continue after its comma.
            M_Text = Mid(M_Text, Pos + 1)

        Loop Until M_Text = ""
        ' During memory reading, a record dated even one day before End_Date sets F_Memory, which
        ' makes the complete reply end the run.
        If Pro_WorkingMode = WM_SEND_MEM Then
            Dim Memory_Day As Date
            Dim End_Day As Date
            Memory_Day = DateSerial(Personal_Data(P_M_YEAR),
                                     Personal_Data(P_M_MONTH),
                                     Personal_Data(P_M_DAY))
            End_Day = DateSerial(Personal_Data(P_E_YEAR),
                                 Personal_Data(P_E_MONTH),
                                 Personal_Data(P_E_DAY))
            If Memory_Day < End_Day Then
                F_Memory = True
            End If
        End If
    End Sub

    '-------- エラーカウントのクリア --------
    Private Sub Clear_Counter(ByVal F_NAK As Boolean,
                              ByVal F_T0 As Boolean,
                              ByVal F_T2 As Boolean,
                              ByVal F_BCC As Boolean,
                              ByVal F_Out As Boolean)

        ' Zeros only the counters whose flag is True. Callers clear the counts for the stages that
        ' just succeeded: an ACK to ENQ clears the NAK, T0 and BCC counts but keeps the T2 and
        ' output counts.
        If F_NAK = True Then Cnt_NAK = 0
        If F_T0 = True Then Cnt_T_Zero = 0
        If F_T2 = True Then Cnt_T_Two = 0
        If F_BCC = True Then Cnt_BCC = 0
        If F_Out = True Then Cnt_Output = 0

    End Sub

    '-------- ステータスをクリア --------
    Private Sub Clear_Status()
        ' Empties the buffers, sets Comm_Mode to W_SEND, in which DataReceived drops input, and
        ' sets the mode to WM_ELSE. Start calls it, and its Pre_Method then moves Comm_Mode to
        ' W_SOH_F.
        Receive_Data = String.Empty
        Comm_Mode = W_SEND  '受信状態ステータス
        Pro_WorkingMode = WM_ELSE
        Send_Len = 0
        Send_Data = String.Empty
        Send_Command = String.Empty
    End Sub


    '-------- エラー再送をすべて使用した場合の処理 --------
    '  エラーカウンタをクリアー
    '  EOTを送信する
    Private Sub Error_Counter(ByVal Kind As String)
        ' Runs once retries are used up. It sets the error code and sends EOT, and
        ' Timer_Output_Tick reports the code after EOT has gone out (Timer_OutputTime_Tick if it
        ' cannot).
        Call Clear_Counter(True, True, True, True, True)  ' 全てのエラーカウントを0にする
        ' Any Kind other than these leaves Pro_ErrCode unchanged.
        Select Case Kind
            Case "NAK"
                Pro_ErrCode = ERR_NAK
            Case "TO_0", "TO_2", "TO_Out"
                Pro_ErrCode = ERR_TIMEOUT

            Case "BCC"
                Pro_ErrCode = ERR_BCC
        End Select
        ' Comm_Mode is set to W_SEND after Pre_Send, so incoming characters are dropped until
        ' Timer_Output_Tick sets W_SOH_F once the EOT is out.
        Send_Data = EOT
        Call Pre_Send()
        Comm_Mode = W_SEND

    End Sub

    'エラーカウントする
    '　エラーカウンタをカウントアップさせる
    '　リトライ数を超えたときError_Counterを呼び出す
    '　それ以外は再送する
    Private Sub Error_Retry(ByVal Kind As String)
        ' All timers are stopped first, so that no other timeout fires during the retry.
        Dim Cnt As Integer
        Call Timer_OFF()            '  タイマーの終了
        Select Case Kind
            Case "NAK"
                Cnt_NAK = Cnt_NAK + 1
                Cnt = Cnt_NAK
            Case "BCC"
                Cnt_BCC = Cnt_BCC + 1
                Cnt = Cnt_BCC
            Case "TO_0"
                Cnt_T_Zero = Cnt_T_Zero + 1
                Cnt = Cnt_T_Zero
            Case "TO_2"
                Cnt_T_Two = Cnt_T_Two + 1
                Cnt = Cnt_T_Two
            Case "TO_Out"
                Cnt_Output = Cnt_Output + 1
                Cnt = Cnt_Output
        End Select

        ' Retry_Num is 7, so the eighth failure of one kind ends the exchange. Each kind keeps its
        ' own count, so a mix of failures can run longer.
        If Cnt > Retry_Num Then
            Error_Counter(Kind)
            Exit Sub
        End If

        If Kind = "NAK" Then
            ' After a NAK the resend waits defT3 on Timer_Retry; other failures resend at once.
            ' Either way the current Send_Data (ENQ, the frame or EOT) is repeated whole.
            Timer_Retry.Enabled = True
        Else
            Pre_Send()
        End If

    End Sub

    ''' <summary>
    ''' Stops all five timers; callers restart the ones they need.
    ''' </summary>
    Private Sub Timer_OFF()
        Timer_Zero.Enabled = False
        Timer_Two.Enabled = False
        Timer_Retry.Enabled = False
        Timer_Output.Enabled = False
        Timer_OutputTime.Enabled = False
    End Sub

    '-------- 送信：小数点以下の桁数を指定して6桁の数値文字列を作成する --------
    Private Function Make_SixText(ByVal Kind As Integer, ByVal S_Val As Object) As String
        ' Formats a number with Kind decimals and right-aligns it in six characters, followed by a
        ' comma: Kind 1 with 170 gives " 170.0," and Kind 0 with 2 gives "     2,". Right keeps
        ' only the last six characters, so a longer number loses its leading digits.
        Dim I As Integer
        Dim KetaText As String

        KetaText = "0"

        For I = 1 To Kind
            If I = 1 Then
                KetaText = KetaText & "."
            End If
            KetaText = KetaText & "0"
        Next
        Make_SixText = Right("      " & Format(S_Val, KetaText), 6) & ","
    End Function

    ''' <summary>
    ''' Builds the command body from F_Method and the current properties: ZS, the method number as
    ''' two digits, a comma, then the items for methods that carry data. Start with gravity 2 gives
    ''' "ZS00,GR     2,".
    ''' </summary>
    Private Function Make_SendText() As String
        'コマンドIDとデータを付与する
        Dim A_Text As String  '文字列(コマンド)
        Dim S_Text As String '送受信バッファー
        Dim I As Integer

        A_Text = H_Command & Right("00" & F_Method, 2) & ","

        Select Case F_Method
            Case METHOD_START
                S_Text = H_Grav & Make_SixText(0, Pro_Grav)
                A_Text = A_Text & S_Text

            Case METHOD_GUEST
                If Guest_Kind = M_GWRITE Then
                    ' Guest Kind 0 sends WA, HI, AG and SE. Height uses one decimal, and the
                    ' others are joined as they are. Clothes follows with two decimals and CT with
                    ' none.
                    For I = P_WAIST To P_SEX   'ゲストデータ

                        If I = P_HEIGHT Then

                            S_Text = Personal_Header(I) & Format(Personal_Data(I), "0.0") & ","
                        Else

                            S_Text = Personal_Header(I) & Personal_Data(I) & ","
                        End If
                        A_Text = A_Text & S_Text
                    Next
                    S_Text = H_Clothes & Format(Pro_Clothes, "0.00") & ","
                    A_Text = A_Text & S_Text
                    S_Text = Personal_Header(P_CT) & _
                        Format(Personal_Data(P_CT), "0") & ","
                    A_Text = A_Text & S_Text
                Else
                    'ゲストインピーダンス
                    A_Text = A_Text & Imp_Header(I_FQ)
                    Dim Offset As Integer

                    ' Sends FQ 20 with the 20k slots, or FQ 100 with the +10 slots, then RA to AZ
                    ' with their Imp_Point decimals; the limb-plus-trunk items are not sent.
                    If Guest_Kind = 1 Then
                        S_Text = Make_SixText(
                                 0,
                                 20)
                        Offset = 0 '20k[Ω]
                    Else
                        S_Text = Make_SixText(
                                 0,
                                 100)
                        Offset = 10 '100k[Ω]
                    End If
                    A_Text = A_Text & S_Text

                    For I = I_RA To I_AZ
                        S_Text = Imp_Header(I) &
                                Make_SixText(
                                Imp_Point(I),
                                Imp_Data(I + Offset))
                        A_Text = A_Text & S_Text
                    Next
                End If


            Case METHOD_SET_PERSONAL
                ' ID, waist, height, age and sex each go out as a six-character field; a height of
                ' 170 gives "HI 170.0,".
                For I = P_NO To P_SEX
                    S_Text = Personal_Header(I) &
                             Make_SixText(Personal_Point(I),
                                          Personal_Data(I))
                    A_Text = A_Text & S_Text
                Next

            Case METHOD_CLEAR_PERSONAL
                S_Text = Personal_Header(P_NO) &
                         Make_SixText(Personal_Point(P_NO),
                                      Personal_Data(P_NO))
                A_Text = A_Text & S_Text

            Case METHOD_PRE_MEM
                S_Text = Personal_Header(P_NO) &
                         Make_SixText(Personal_Point(P_NO),
                                      Personal_Data(P_NO))
                A_Text = A_Text & S_Text

                ' CT is added to the memory request only when F_CTOffset is True.
                If F_CTOffset Then
                    S_Text = Personal_Header(P_CT) & _
                        Make_SixText(Personal_Point(P_CT), Personal_Data(P_CT))
                    A_Text = A_Text & S_Text

                End If
            ' Resend, and every method with no case here, sends only the ZS header.
            Case METHOD_RESEND

        End Select
        Make_SendText = A_Text
    End Function

    '-------- 送信：送信コマンドを送信バッファーに組み込む --------
    Private Function Make_SendData(ByVal D_Text As String) As String
        ' Wraps the body in SOH SOH, a two-digit item count, two spaces and STX, then ETX, the BCC
        ' and CR. The count is the number of commas, so "ZS00,GR     2," gives "02"; a body with
        ' no comma counts as one item.
        Dim I As Integer, J As Integer
        Dim S_Text As String
        Dim Pos As Integer
        Dim Kazu As Integer

        ' 個数計算
        S_Text = D_Text
        Pos = InStr(1, S_Text, ",")
        If Pos = 0 Then
            S_Text = S_Text & ","
            Kazu = 1
        Else
            Kazu = 0
            Do
                J = InStr(1, S_Text, ",")
                If J = 0 Then Exit Do
                Kazu = Kazu + 1


                S_Text = Mid(S_Text, J + 1)

            Loop Until S_Text = String.Empty
        End If

        S_Text = SOH & SOH & Right("00" & Kazu, 2) & "  " & STX & D_Text & ETX

        'BCC計算
        Dim BCC_Len As Integer
        Dim BCC_Val As Long

        BCC_Len = Len(S_Text)
        BCC_Val = 0

        ' The BCC is the XOR of every character from the first SOH to ETX. The two SOHs cancel
        ' each other, so it equals the XOR over the part that Check_BCC sees on receive.
        For I = 1 To BCC_Len
            BCC_Val = BCC_Val Xor Asc(Mid(S_Text, I, 1))

        Next

        ' Any partial reply collected before this frame goes out is discarded.
        Receive_Data = String.Empty

        S_Text = S_Text & Chr(BCC_Val) & CR

        Make_SendData = S_Text


    End Function

    '-------- 受信：受信した文字列のBCC検査を行う --------
    Private Function Check_BCC() As Boolean
        ' XORs Receive_Data from its start through the first ETX and compares the result with the
        ' next character. Collection starts after the SOH pair, which XORs to 0, so this matches
        ' the sender's XOR from the first SOH. A computed 0 together with a received "0" character
        ' is also accepted.
        Dim I As Integer
        Dim Pos As Integer
        Dim Data_Text As String
        Dim Data_Val As String
        Dim Val_Comp As Long
        ' Val_Comp starts at 0, the default for a Long local in VB.
        Pos = InStr(1, Receive_Data, ETX)

        Data_Text = Left(Receive_Data, Pos)
        Data_Val = Mid(Receive_Data, Pos + 1, 1)

        'BCC計算
        For I = 1 To Pos
            Val_Comp = Val_Comp Xor Asc(Mid(Data_Text, I, 1))

        Next

        If Asc(Data_Val) = Val_Comp Then
            Check_BCC = True
        ElseIf Val_Comp = 0 And Data_Val = "0" Then
            Check_BCC = True
        Else
            Check_BCC = False

        End If

    End Function
    ''' <summary>
    ''' Clamps a personal (Kind 0) or impedance (Kind 1) value to its table bounds, rebuilding the
    ''' tables first. An out-of-range CT offset becomes 0, as does a CT above its upper bound; other
    ''' values go to the nearer bound, so an age of 120 becomes 99. Any other Kind returns the value
    ''' unchanged.
    ''' </summary>
    Private Function Check_Limit(Kind As Integer, Data_Num As Integer, ByVal Data_Val As Object) As Object
        '********************************************
        '上下限の範囲内に値を収める
        '********************************************

        First_Set()

        Select Case Kind
            Case 0 'Personal
                If Data_Val < Personal_Lower(Data_Num) Then
                    If Data_Num = P_OFFSET Then

                        Data_Val = 0
                    Else
                        Data_Val = Personal_Lower(Data_Num)
                    End If
                ElseIf Data_Val > Personal_Upper(Data_Num) Then
                    If Data_Num = P_OFFSET Or Data_Num = P_CT Then

                        Data_Val = 0
                    Else
                        Data_Val = Personal_Upper(Data_Num)
                    End If
                End If
            Case 1 'Impedance

                If Data_Val < Imp_Lower(Data_Num) Then
                    Data_Val = Imp_Lower(Data_Num)
                ElseIf Data_Val > Imp_Upper(Data_Num) Then
                    Data_Val = Imp_Upper(Data_Num)
                End If
        End Select
        Check_Limit = Data_Val
    End Function

    ''' <summary>
    ''' A plain read of Imp_Data, with no range check on the index.
    ''' </summary>
    Private Function Check_Imp(Data_Num As Integer) As Single
        Check_Imp = Imp_Data(Data_Num)
    End Function
End Class
