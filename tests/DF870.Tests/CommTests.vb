''' <summary>
''' The component DF870Comm as a caller uses it, on the DF870 stand-in over a pty.
''' </summary>
Public Class CommTests
    Private Const N As Integer = 13

    ''' <summary>A device that has fixed the weight (status P): the comm is in WM_WEIGHT.</summary>
    Private Shared Function Weighed(link As Link) As DF870CommControl.DF870Comm
        ' Play sends five S frames with GW at 0, 30, 70, 95 and 100 percent of WT, then one P
        ' frame carrying WT and GW. Link.Raised waits up to 10 seconds for the P frame to be
        ' taken, pumping window messages while it waits.
        Dim comm = link.Open()
        link.Device.Play()
        Assert.True(link.Raised("DataFixed " & WM_WEIGHT))
        Return comm
    End Function

    <Fact>
    Public Sub Port_OpensClosesAndForcesDF860To4800()
        Using link As New Link(N)
            Dim comm = link.Open()
            Assert.True(comm.PortOpen)
            Assert.Equal(BAUD_RATE.BR_9600, comm.BaudRate)
            comm.PortOpen = False
            Assert.False(comm.PortOpen)
            ' The two asserts below show that with DF860 selected, a requested 19200 reads back as
            ' 4800. The ERR_PORT count checks that closing and reconfiguring the port raised no
            ' port error.
            comm.DFxxx = DEF_DF860
            comm.BaudRate = BAUD_RATE.BR_19200
            Assert.Equal(BAUD_RATE.BR_4800, comm.BaudRate)
            Assert.Equal(0, link.Count("WorkingError " & ERR_PORT))
        End Using
    End Sub

    <Fact>
    Public Sub Port_RefusedOpenRaisesWorkingError31()
        Using link As New Link(N)
            ' Disposing the device kills socat and deletes both links, so the port name no longer
            ' exists and Open must fail with exactly one ERR_PORT.
            link.Device.Dispose()
            Dim comm = link.Open()
            Assert.False(comm.PortOpen)
            Assert.Equal(1, link.Count("WorkingError " & ERR_PORT))
        End Using
    End Sub

    <Fact>
    Public Sub Receive_WeightAndCompleteFramesFillPropertiesAndRaiseEvents()
        Using link As New Link(N)
            Dim comm = Weighed(link)
            Assert.Equal(1, link.Count("Ready " & WM_START_WEIGHT))
            Assert.Equal(4, link.Count("DataChange " & WM_MEA_WEIGHT))
            ' 62.4 is the WT that Link puts into Result, and the P frame carries it in both WT and
            ' GW.
            Assert.Equal(62.4!, comm.Weight)
            Assert.Equal(62.4!, comm.Gross)
            ' Each field is an ID followed by its value right-aligned in 6 characters. As the
            ' asserts show, an FQ field sets the frequency for the RA after it: 450.0 lands in the
            ' 20 kHz property and 410.0 in the 100 kHz one.
            link.Device.Send(" ", "SE     1,AG    35,HI 170.5,WA    80,BP  22.5,LC     4,VF    80,CA  1.00," &
                                  "FQ    20,RA 450.0,FQ   100,RA 410.0,SY  2026,SM     3,SD     9,")
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE))
            Assert.Equal(WM_COMPLETE, comm.WorkingMode)
            Assert.Equal({1, 35, 170.5!, 80}, {comm.Sex, comm.Age, comm.BHeight, comm.Waist})
            Assert.Equal(22.5!, comm.FatP)
            Assert.Equal(4, comm.FatP_Judgment)
            Assert.Equal(80, comm.VFA)
            Assert.Equal(1.0!, comm.ClothesRevise)
            Assert.Equal(450.0!, comm.Imp_20k_RightArm)
            Assert.Equal(410.0!, comm.Imp_100k_RightArm)
            Assert.Equal(New Date(2026, 3, 9), comm.M_Date)
        End Using
    End Sub

    <Fact>
    Public Sub Receive_FrameWithBadBccIsNotTaken()
        Using link As New Link(N)
            Dim comm = link.Open()
            ' Only the next frame, the P with the weight, goes out with its BCC XORed with 1. The
            ' W frame that follows is sent intact, and waiting for its Ready proves the bad frame
            ' was already handled before checking that no weight was taken.
            link.Device.BadBccs = 1
            link.Device.Send("P", "WT  62.4,")
            link.Device.Send("W", "")
            Assert.True(link.Raised("Ready " & WM_WAIT_MEAKEY))
            Assert.Equal(0, link.Count("DataFixed " & WM_WEIGHT))
            Assert.Equal(0!, comm.Weight)
        End Using
    End Sub

    <Fact>
    Public Sub Receive_DeviceErrorStatusesRaiseWorkingError()
        Using link As New Link(N)
            link.Open()
            ' The first letter is the status sent, and the rest is the WorkingError number
            ' expected. For example, "A21" sends status A and waits for WorkingError 21.
            For Each e In {"O3", "U4", "H1", "L2", "A21", "B22", "C23", "X24", "Z41"}
                link.Device.Send(e.Substring(0, 1), "")
                Assert.True(link.Raised("WorkingError " & e.Substring(1)), e)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SendGuest_Kind0SendsPersonalDataClothesAndCTThenReady()
        Using link As New Link(N)
            Dim comm = Weighed(link)
            comm.Sex = 1 : comm.Age = 35 : comm.BHeight = 170.5 : comm.Waist = 80
            comm.ClothesRevise = 1.0 : comm.CT_Measure = 12
            Assert.True(comm.Send_Guest(M_GWRITE))
            Assert.True(link.Raised("Ready " & WM_WAIT_MEAKEY))
            Assert.Equal("ZS05,WA80,HI170.5,AG35,SE1,CA1.00,CT12,", link.Received("ZS"))
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE))
            Assert.Equal(21.5!, comm.BMI)
        End Using
    End Sub

    <Fact>
    Public Sub SendGuest_RefusedInTheWrongStateAndImpedanceOnlyBehindTheDebugProtect()
        Using link As New Link(N)
            Dim comm = link.Open()
            ' Nothing has been weighed yet, so kind 0 is refused. Debug_Mode 3 alone still refuses
            ' kind 1 until Protect is PROTECT_DEBUG.
            Assert.False(comm.Send_Guest(0))
            comm.Debug_Mode = 3
            Assert.False(comm.Send_Guest(1))
            comm.Protect = PROTECT_DEBUG
            comm.Imp_20k_RightArm = 450 : comm.Imp_100k_RightArm = 410
            Assert.True(comm.Send_Guest(1))
            Assert.True(Link.WaitFor(Function() link.Received("ZS") IsNot Nothing))
            ' Kind 1 sends the 20 kHz impedance set in padded fields, and a limb that was never
            ' set goes as 0.0.
            Assert.StartsWith("ZS05,FQ    20,RA 450.0,LA   0.0,", link.Received("ZS"))
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE))
            Assert.True(comm.Send_Guest(2))
            ' Received("ZS") would still find the earlier ZS05, so the wait uses a prefix that
            ' only the 100 kHz command has.
            Assert.True(Link.WaitFor(Function() link.Received("ZS05,FQ   100") IsNot Nothing))
            Assert.StartsWith("ZS05,FQ   100,RA 410.0,", link.Received("ZS05,FQ   100"))
        End Using
    End Sub

    <Fact>
    Public Sub Commands_StartStartFATReSendAndReturnFATSendTheirTexts()
        Using link As New Link(N)
            Dim comm = link.Open()
            comm.Start()
            Assert.True(link.Raised("DataFixed " & WM_WEIGHT))
            Assert.Equal("ZS00,GR     2,", link.Received("ZS"))
            link.Device.Send("W", "")
            Assert.True(Link.WaitFor(Function() comm.WorkingMode = WM_WAIT_MEAKEY))
            Assert.True(comm.Start_FAT())
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE))
            Assert.Equal("ZS40,", link.Received("ZS"))
            Assert.True(comm.ReSend())
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE, 2))
            Assert.Equal("ZS06,", link.Received("ZS"))
            Assert.True(comm.Return_FAT())
            Assert.True(Link.WaitFor(Function() link.Received("ZS01") IsNot Nothing))
            Assert.Equal("ZS01,", link.Received("ZS"))
        End Using
    End Sub

    <Fact>
    Public Sub Commands_RefusedInTheWrongStateUnlessDebugMode1()
        Using link As New Link(N)
            Dim comm = link.Open()
            Assert.False(comm.Start_FAT())
            Assert.False(comm.Return_FAT())
            Assert.False(comm.ReSend())
            ' A one-second pause that keeps window messages going, so any ENQ from the refused
            ' calls would have reached the device log before the check.
            Link.WaitFor(Function() False, 1)
            Assert.Null(link.Received("<ENQ>"))
            comm.Debug_Mode = 1
            Assert.True(comm.Return_FAT())
            Assert.True(Link.WaitFor(Function() link.Received("ZS01") IsNot Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub CommCheck_AnswersTrueWhenTheDeviceRepliesAndFalseWithNoReply()
        Using link As New Link(N)
            Dim comm = link.Open()
            comm.Comm_Check()
            Assert.True(link.Raised("Answer True"))
            Assert.Equal("ZS20,", link.Received("ZS"))
            link.Device.Mute = True
            comm.Comm_Check()
            Assert.True(link.Raised("Answer False", 1, 15))
            Assert.Equal(0, link.Count("WorkingError " & ERR_TIMEOUT))
        End Using
    End Sub

    <Fact>
    Public Sub ReadMemory_RecordsBackToEndDateOrMW99ThenComMemAndReady()
        Using link As New Link(N)
            Dim comm = link.Open()
            ' The test builds records the way Complete's fields look, with a weight and a date,
            ' newest first. After ZS81 resets the index, each ZS82 gets the next record, and past
            ' the end it gets MW 99.
            Dim record = Function(y As Integer, w As Integer) DF870Device.DF870Device.Field("WT", w) &
                DF870Device.DF870Device.Field("SY", y) & DF870Device.DF870Device.Field("SM", 5) & DF870Device.DF870Device.Field("SD", 1)
            link.Device.Records.AddRange({record(2025, 61), record(2021, 59)})
            comm.End_Date = New Date(2019, 1, 1)
            comm.Read_Memory()
            Assert.True(link.Raised("Ready " & WM_COM_MEM))
            Assert.Equal(2, link.Count("DataFixed " & WM_SEND_MEM))
            ' Both records are later than 2019, so both are taken, and Weight keeps the one read
            ' last, 59.
            Assert.Equal(59.0!, comm.Weight)
            Assert.Equal("ZS83,", link.Received("ZS"))

            ' The 2025 record is taken but the 2021 record falls before this end date, so only one
            ' more WM_SEND_MEM comes.
            comm.End_Date = New Date(2024, 1, 1)
            comm.Read_Memory()
            Assert.True(link.Raised("Ready " & WM_COM_MEM, 2))
            Assert.Equal(3, link.Count("DataFixed " & WM_SEND_MEM))
        End Using
    End Sub

    <Fact>
    Public Sub Personal_SetAndClearTheNumberEndInReady()
        Using link As New Link(N)
            Dim comm = link.Open()
            comm.ID = 3 : comm.Waist = 80 : comm.BHeight = 170.5 : comm.Age = 35 : comm.Sex = 1
            comm.Set_Personal()
            Assert.True(link.Raised("Ready " & WM_COM_PERSONAL))
            ' ID goes out as EN, and each value is padded to 6 characters.
            Assert.Equal("ZS07,EN     3,WA    80,HI 170.5,AG    35,SE     1,", link.Received("ZS"))
            comm.Clear_Personal()
            Assert.True(link.Raised("Ready " & WM_COM_PERSONAL, 2))
            Assert.Equal("ZS08,EN     3,", link.Received("ZS"))
        End Using
    End Sub

    <Fact>
    Public Sub NakBadBccAndOutputTimeout_RetriedAndPastRetryNumWorkingErrorOrAnswerFalse()
        Using link As New Link(N)
            Dim comm = link.Open()
            ' The first two ENQs get NAK and the third gets ACK, so the device logs at least
            ' three.
            link.Device.Naks = 2
            comm.Comm_Check()
            Assert.True(link.Raised("Answer True"))
            Assert.True(link.Printed.FindAll(Function(l) l = "<ENQ>").Count >= 3)
            link.Device.BadBccs = 1
            comm.Comm_Check()
            Assert.True(link.Raised("Answer True", 2))
            ' With every ENQ refused, the comm gives up after Retry_Num retries with ERR_NAK, and
            ' the ZS00 text never reaches the device.
            link.Device.Naks = 100
            comm.Start()
            Assert.True(link.Raised("WorkingError " & ERR_NAK, 1, 15))
            Assert.True(link.Printed.FindAll(Function(l) l = "<ENQ>").Count >= 3 + Retry_Num + 1)
            Assert.Null(link.Received("ZS00"))
            link.Device.Naks = 0
            ' Every reply now has a bad BCC, so the check ends in Answer False and the count of
            ' Answer True stays at 2.
            link.Device.BadBccs = 100
            comm.Comm_Check()
            Assert.True(link.Raised("Answer False"))
            Assert.Equal(2, link.Count("Answer True"))
            ' With the device gone nothing answers, and the test allows up to 100 seconds for
            ' ERR_TIMEOUT.
            link.Device.Dispose()
            comm.Start()
            Assert.True(link.Raised("WorkingError " & ERR_TIMEOUT, 1, 100))
        End Using
    End Sub

    <Fact>
    Public Sub ClearProperty_ResetsPersonalAndMeasurementDataOnlyInItsStates()
        Using link As New Link(N)
            Dim comm = link.Open()
            ' Right after opening, with no measurement received, Clear_Property is refused.
            Assert.False(comm.Clear_Property())
            Dim imp = ""
            ' This builds FQ 20 followed by ten limb fields, then FQ 100 followed by the same ten,
            ' each at 12.45, so every impedance property gets a value.
            For Each khz In {20, 100}
                imp &= DF870Device.DF870Device.Field("FQ", khz)
                For Each limb In {"RA", "LA", "RL", "LL", "TR", "AZ", "TA", "TB", "TL", "TN"}
                    imp &= DF870Device.DF870Device.Field(limb, 12.45)
                Next
            Next
            link.Device.Send(" ", "WT  62.4,BP  22.5,LC     4,HI 170.5,AG    35," & imp)
            Assert.True(link.Raised("DataFixed " & WM_COMPLETE))
            Assert.Equal(12.45!, comm.Imp_100k_LL_Trunk)
            Assert.True(comm.Clear_Property())
            Assert.Equal({0!, 0!, 0!, 0!}, {comm.Weight, comm.FatP, comm.FatP_Judgment, comm.BHeight})
            Assert.Equal(0, comm.Age)
            ' Reflection finds every property whose name starts with Imp_, so a newly added
            ' impedance property is checked as well.
            For Each p In GetType(DF870CommControl.DF870Comm).GetProperties().Where(Function(x) x.Name.StartsWith("Imp_"))
                Assert.True(0! = p.GetValue(comm), p.Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Limits_HoldPersonalValuesCTClothesDXAAndImpedances()
        ' These limits need no port, so a bare comm is enough.
        Using comm As New DF870CommControl.DF870Comm()
            comm.BHeight = 250 : comm.Age = 2 : comm.Sex = 3 : comm.Waist = -1 : comm.ID = 9
            Assert.Equal({210.0!, 5, 1, 0, 4}, {comm.BHeight, comm.Age, comm.Sex, comm.Waist, comm.ID})
            comm.CT_Offset = 400 : comm.CT_Measure = -5 : comm.ClothesRevise = 200 : comm.DXA_Offset = 60
            Assert.Equal({300L, 0L}, {comm.CT_Offset, comm.CT_Measure})
            Assert.Equal({150.0!, 50.0!}, {comm.ClothesRevise, comm.DXA_Offset})
            ' With DF860 selected, the CT limits read back as -800 to 500 instead of 300 and 0 at
            ' the ends tested above.
            comm.DFxxx = DEF_DF860
            comm.CT_Offset = -900 : comm.CT_Measure = 600
            Assert.Equal({-800L, 500L}, {comm.CT_Offset, comm.CT_Measure})
            ' Without the debug protect, an impedance that is out of range reads back 0. With
            ' PROTECT_DEBUG and Debug_Mode 2, values are clamped instead, to between 1.0 and 700.
            comm.Imp_20k_RightArm = 900
            Assert.Equal(0!, comm.Imp_20k_RightArm)
            comm.Protect = PROTECT_DEBUG : comm.Debug_Mode = 2
            comm.Imp_20k_RightArm = 900 : comm.Imp_100k_Trunk = 0.5
            Assert.Equal({700.0!, 1.0!}, {comm.Imp_20k_RightArm, comm.Imp_100k_Trunk})
        End Using
    End Sub

    <Fact>
    Public Sub DebugMonitor_TrafficMadeReadableOnlyBehindTheDebugProtect()
        Using link As New Link(N)
            Dim comm = link.Open()
            comm.Debug_Mode = 1
            comm.Comm_Check()
            Assert.True(link.Raised("Answer True"))
            ' Debug_Mode alone raises no DataSend or DataReceive events.
            Assert.Empty(link.Events.FindAll(Function(e) e.StartsWith("Data")))
            comm.Protect = PROTECT_DEBUG
            comm.Comm_Check()
            Assert.True(link.Raised("Answer True", 2))
            ' The sent text may arrive over several DataSend events, so they are joined before
            ' matching. "01" is the field count, from the single comma in "ZS20,", and the space
            ' after it is the empty status.
            Dim sent = String.Concat(link.Events.FindAll(Function(e) e.StartsWith("DataSend ")).Select(Function(e) e.Substring(9)))
            Assert.Contains("<ENQ><SOH><SOH>01  <STX>ZS20,<ETX>", sent)
            Assert.EndsWith("<CR><EOT>", sent)
            Assert.Contains("DataReceive <ACK>", link.Events)
        End Using
    End Sub
End Class
