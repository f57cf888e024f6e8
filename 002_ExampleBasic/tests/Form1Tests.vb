<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1 as ExampleBasic.exe shows it, on the reader stand-in: each test clicks buttons and reads the lines that
''' each click adds to lbResult.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' A new Form1 is built for each test, since xUnit makes a new instance of the test class per
    ''' test; the constructor shows it and Dispose closes it.
    ''' </summary>
    Private ReadOnly form As New Form1()

    Public Sub New()
        ' The card file is written and its path published before the form is shown, so any click
        ' in the test already sees these values.
        UseCards("mifare_uid=A1B2C3D4", "cpu_ats=0D78F7B10280590180415243", "cpu_atr=3B6D00000031C071D66438D003008490",
                 "sle4442=A2131091", "at88sc102=", "track1=%B6222020000000001^TEST/CARD^2812101?", "track3=;99=2812?",
                 "id_name=张三", "id_sex=男", "id_nation=汉", "id_birthday=19900101", "id_address=北京市东城区示例路1号",
                 "id_number=110101199001011234", "id_department=北京市公安局东城分局", "id_expiry=20200101-20400101",
                 "t5557_pwd=01020304")
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnect on a reader that was never connected adds nothing (see
        ' DisconnectClosesOnlyAConnectedReader), so this runs harmlessly after tests that never
        ' connect.
        form.btnDisconnect.PerformClick()
        form.Close()
    End Sub

    ''' <summary>Points the reader stand-in at a card file holding these lines.</summary>
    Private Shared Sub UseCards(ParamArray lines As String())
        ' A new GUID per call gives each test its own file, so one test's card lines are not read
        ' as another's.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "example-cards-" & Guid.NewGuid().ToString() & ".txt")
        IO.File.WriteAllLines(path, lines)
        ' The variable is process-wide and each test replaces it, which is why the assembly turns
        ' off parallel test runs.
        Environment.SetEnvironmentVariable("HC_ICRF32_CARDS", path)
    End Sub

    ''' <summary>Clicks the button and returns the lines the click added to lbResult, without trailing NULs.</summary>
    Private Function Click(button As Button) As String()
        ' Counting first lets the click's own lines be cut out: with 3 items before and 2 added,
        ' Skip(3) returns just those 2.
        Dim before As Integer = form.lbResult.Items.Count
        button.PerformClick()
        ' Cast(Of String) expects every list item to be a string.
        Return form.lbResult.Items.Cast(Of String)().Skip(before).Select(Function(line) line.TrimEnd(ChrW(0))).ToArray()
    End Function

    ''' <summary>Connects the reader, then clicks the button.</summary>
    Private Function ConnectAndClick(button As Button) As String()
        ' The connect lines are dropped, so the caller gets only the second click's lines.
        Click(form.BtnConnect)
        Return Click(button)
    End Function

    <Fact>
    Public Sub ConnectShowsTheReaderVersion()
        Assert.Equal({"Hardware version: HC-STANDIN V01.000"}, Click(form.BtnConnect))
    End Sub

    <Fact>
    Public Sub S50S70AuthenticatesWritesAndReadsBlock5()
        Dim lines As String() = ConnectAndClick(form.btnS50_S70)
        ' The shown UID is mifare_uid with its byte order reversed: A1B2C3D4 becomes D4C3B2A1.
        Assert.Equal({"rf_request success！", "rf_anticoll success！UID: D4C3B2A1", "rf_select success！",
                      "rf_authentication_key success！"}, lines.Take(4))
        ' Only the prefix of the first read is checked, not the block contents it shows.
        Assert.StartsWith("rf_read success！ ", lines(4))
        ' Lines from index 5 on must be exactly these four, so the click adds nine lines in all.
        Assert.Equal({"rf_write success！", "rf_read_hex success！ 1234567890ABCDEF1234567890ABCDEF", "rf_write_hex success！",
                      "rf_changeb3 success！"}, lines.Skip(5))
    End Sub

    <Fact>
    Public Sub ContactlessCpuShowsItsAtsAndAChallenge()
        Dim lines As String() = ConnectAndClick(form.btnContactlessCpu)
        Assert.Equal({"rf_request success！", "rf_anticoll success！UID: D4C3B2A1", "rf_select success！",
                      "0D78F7B10280590180415243"}, lines.Take(4))
        ' The challenge varies, so only its form is checked: 16 hex digits (8 bytes) followed by
        ' status 9000.
        Assert.Matches("^[0-9A-F]{16}9000$", lines(4))
    End Sub

    <Fact>
    Public Sub ContactCpuShowsItsAtrAndAChallenge()
        Dim lines As String() = ConnectAndClick(form.btnContactCpu)
        Assert.Equal("3B6D00000031C071D66438D003008490", lines(0))
        Assert.Matches("^[0-9A-F]{16}9000$", lines(1))
    End Sub

    <Fact>
    Public Sub Sle4442PresentsItsCodeAndWritesAddress32()
        Assert.Equal({"chk_4442 success！", "Error Counter: 3", "csc_4442 success！", "swr_4442 success！",
                      "srd_4442 success！ ABCDEFG1234567890", "wsc_4442 success！"}, ConnectAndClick(form.btn_42))
    End Sub

    <Fact>
    Public Sub At88sc102PresentsItsCodeAndWritesZone1()
        Assert.Equal({"Security Code Attempts Counter: 4", "csc_102 success！", "swr_102 success！",
                      "srd_102 success！ ABCDEFG1234567890", "wsc_102 success！"}, ConnectAndClick(form.btn_102))
    End Sub

    <Fact>
    Public Sub MagneticStripCardListsItsTracks()
        ' track2 is missing from the card file and shows as empty after its label.
        Assert.Equal({"track1_data: %B6222020000000001^TEST/CARD^2812101?", "track2_data: ", "track3_data: ;99=2812?"},
                     ConnectAndClick(form.btnMagc))
    End Sub

    <Fact>
    Public Sub IdCardListsItsFieldsAndShowsItsPhoto()
        ' The output order differs from the card file's order: nation comes before sex here.
        Assert.Equal({"姓名: 张三", "民族: 汉", "性别: 男", "身份证号: 110101199001011234", "出生日期: 19900101",
                      "地址: 北京市东城区示例路1号", "签发机关: 北京市公安局东城分局", "有效期: 20200101-20400101"},
                     ConnectAndClick(form.btnID))
        Assert.Equal(New Drawing.Size(102, 126), form.PictureBox1.Image.Size)
    End Sub

    <Fact>
    Public Sub E5557ReadsAndWritesBlock0()
        Assert.Equal({"Read Data successful.", "Write Data successful.", "Write Data successful."},
                     ConnectAndClick(form.btnE5557))
    End Sub

    <Fact>
    Public Sub CardButtonsBeforeConnectWriteTheirFailureAndTheFormCarriesOn()
        ' Before connecting, each card button stops at its first failing step and adds only that
        ' one line.
        Assert.Equal({"rf_request failed！"}, Click(form.btnS50_S70))
        Assert.Equal({"rf_request failed！"}, Click(form.btnContactlessCpu))
        Assert.Equal({"sam_slt_reset failed！"}, Click(form.btnContactCpu))
        ' Connecting still works after those failures.
        Assert.Equal({"Hardware version: HC-STANDIN V01.000"}, Click(form.BtnConnect))
    End Sub

    <Fact>
    Public Sub DisconnectClosesOnlyAConnectedReader()
        ' Nothing is added when no reader is connected.
        Assert.Empty(Click(form.btnDisconnect))
        Click(form.BtnConnect)
        Assert.Equal({"hc_exit success！"}, Click(form.btnDisconnect))
    End Sub
End Class
