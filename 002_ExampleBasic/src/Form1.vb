''' <summary>
''' Drives a card reader from a Windows form: each button handler runs one fixed sequence of Reader
''' calls and writes the outcome of each step to the lbResult list box through lbResultAdd. The
''' connect handler stores the device handle from hc_init in icdev, and every other handler passes
''' that shared handle to the reader, so connecting must come first. Disconnecting closes the handle
''' with hc_exit and resets it to zero. Within a handler the steps run in order, and a checked step
''' that fails logs a message and ends the handler, so later steps never run on a card that was not
''' found, selected or authenticated. Most Reader calls return a Short status where zero means
''' success and any nonzero value takes the failure branch. The CPU send calls instead return a byte
''' count, with negative values for failure.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Stays IntPtr.Zero until hc_init returns, and again after Disconnect, which skips hc_exit
    ''' while the value is 0 or below.
    ''' </summary>
    Dim icdev As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Appends a line to the result list and selects it, which scrolls the list so the newest
    ''' message stays visible; with three entries the selected index becomes 2.
    ''' </summary>
    Private Sub lbResultAdd(ByVal str As String)
        lbResult.Items.Add(str)
        lbResult.SelectedIndex = lbResult.Items.Count - 1 'index from 0
    End Sub

    Private Sub BtnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConnect.Click
        ' hc_init opens the reader and returns the handle kept in icdev for all later calls; its
        ' two numeric arguments are passed as they stand.
        icdev = Reader.hc_init(100, 9600)
        ' A handle of zero or below is treated as a failed open, the same test Disconnect uses
        ' before calling hc_exit.
        If icdev.ToInt32 <= 0 Then '指针报错，指针地址小于等于0
            lbResultAdd("Reader Connect failed!")
            Exit Sub
        End If

        Reader.dv_beep(icdev, 30)
        ' VB array bounds are inclusive, so buf(18) has 19 elements, one more than the 18 bytes
        ' srd_ver is asked for and the 18 bytes decoded below.
        Dim buf(18) As Byte, st As Short
        st = Reader.srd_ver(icdev, 18, buf)
        ' A Short used as a condition is True for any nonzero value, so any nonzero status counts
        ' as failure here and in every handler that uses this pattern.
        If st Then
            lbResultAdd("srd_ver failed!")
        Else
            lbResultAdd("Hardware version: " & System.Text.Encoding.Default.GetString(buf, 0, 18))
            Reader.dv_beep(icdev, 30)
        End If
    End Sub

    '---------S50/S70  -------
    Private Sub btnS50_S70_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS50_S70.Click
        Dim st As Short
        Dim cardsnr As UInteger = 0
        Dim buf(), key() As Byte
        Dim blk As Byte
        ' Request, anticollision and select must run in this order: anticollision fills cardsnr,
        ' and rf_select needs that serial to pick the card before any block access.
        st = Reader.rf_request(icdev, 1, 0)                                 '寻卡
        If st Then
            lbResultAdd("rf_request failed！")
            Exit Sub
        Else
            lbResultAdd("rf_request success！")
        End If

        st = Reader.rf_anticoll(icdev, 0, cardsnr)                          '防冲撞
        If st Then
            lbResultAdd("rf_anticoll failed！")
            Exit Sub
        Else
            ' X2 only sets a minimum of two hex digits, so a serial such as &H1A2B3C4D still
            ' prints in full as 1A2B3C4D.
            lbResultAdd("rf_anticoll success！" & "UID: " & cardsnr.ToString("X2"))
        End If

        Dim _size As Byte = 0
        st = Reader.rf_select(icdev, cardsnr, _size)                        '选定卡
        If st Then
            lbResultAdd("rf_select failed！")
            Exit Sub
        Else
            lbResultAdd("rf_select success！")
        End If

        Dim sector As Byte = 1
        ' Four blocks per sector, offset by one, so sector 1 gives block 5; the same block number
        ' is used for the authentication, both reads and both writes below.
        blk = sector * 4 + 1                                                '操作的为1扇区
        key = New Byte(5) {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF}
        ' Authenticates with six 0xFF key bytes; the reads and writes on blk follow only if this
        ' succeeds.
        st = Reader.rf_authentication_key(icdev, 1, blk, key)               '密钥验证
        If st Then
            lbResultAdd("rf_authentication_key failed！")
            Exit Sub
        Else
            lbResultAdd("rf_authentication_key success！")
        End If

        '1扇区1块写入"1234567890ABCDEF1234567890ABCDEF"
        '获取块数据
        ReDim buf(16)
        st = Reader.rf_read(icdev, blk, buf)
        If st Then
            lbResultAdd("rf_read failed！")
            Exit Sub
        Else
            ' buf was redimensioned to 17 elements, and GetString decodes the whole array, so the
            ' logged text covers all 17 of them.
            lbResultAdd("rf_read success！ " & System.Text.Encoding.Default.GetString(buf))
        End If

        '写入数据
        st = Reader.rf_write(icdev, blk, New Byte(15) {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF, &H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF})
        ' Written out in hex, the 16 bytes passed to rf_write read 1234567890ABCDEF twice, which
        ' is the same string rf_write_hex is given further down.
        If st Then
            lbResultAdd("rf_write failed！")
            Exit Sub
        Else
            lbResultAdd("rf_write success！")
        End If

        '用16进制读写
        '读取数据并转为HEX
        ReDim buf(32)
        ' buf now has 33 elements, which leaves room for two characters for each byte of a 16-byte
        ' block plus one extra element.
        st = Reader.rf_read_hex(icdev, blk, buf)
        If st Then
            lbResultAdd("rf_read_hex failed！")
            Exit Sub
        Else
            lbResultAdd("rf_read_hex success！ " & System.Text.Encoding.Default.GetString(buf))
        End If

        '写入数据
        st = Reader.rf_write_hex(icdev, blk, "1234567890ABCDEF1234567890ABCDEF")
        If st Then
            lbResultAdd("rf_write_hex failed！")
            Exit Sub
        Else
            lbResultAdd("rf_write_hex success！")
        End If

        '密钥修改 恢复为6个&HFF
        key = New Byte(5) {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF}
        ' rf_changeb3 takes the sector number, not the block number, and receives the same
        ' six-byte array for both key arguments; the five numeric arguments are passed as they
        ' stand.
        st = Reader.rf_changeb3(icdev, sector, key, 0, 0, 0, 1, 0, key)
        If st Then
            lbResultAdd("rf_changeb3 failed！")
            Exit Sub
        Else
            lbResultAdd("rf_changeb3 success！")
            Reader.dv_beep(icdev, 30)
        End If
    End Sub

    '---------非接触式CPU卡复位------
    Private Sub btnContactlessCpu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContactlessCpu.Click
        Dim st As Short
        Dim cardsnr As UInteger = 0
        Dim buf(50), rcv(256), res() As Byte
        Dim _size As Byte = 0, atrlen As UInteger = 0
        Dim Tlen As Integer

        ' Card discovery repeats the S50/S70 sequence, because rf_pro_reset below runs on the card
        ' that rf_select has just chosen.
        st = Reader.rf_request(icdev, 1, 0)                                 '寻卡
        If st Then
            lbResultAdd("rf_request failed！")
            Exit Sub
        Else
            lbResultAdd("rf_request success！")
        End If

        st = Reader.rf_anticoll(icdev, 0, cardsnr)                          '防冲撞
        If st Then
            lbResultAdd("rf_anticoll failed！")
            Exit Sub
        Else
            lbResultAdd("rf_anticoll success！" & "UID: " & cardsnr.ToString("X2"))
        End If

        st = Reader.rf_select(icdev, cardsnr, _size)                        '选定卡
        If st Then
            lbResultAdd("rf_select failed！")
            Exit Sub
        Else
            lbResultAdd("rf_select success！")
        End If

        ' atrlen receives the length of the reset answer that is written into buf.
        st = Reader.rf_pro_reset(icdev, atrlen, buf)                '非接触式CPU卡复位
        If st Then
            lbResultAdd("rf_pro_reset failed！")
            Exit Sub
        End If

        ' res gets atrlen*2+1 elements, room for two output bytes per answer byte; GetString then
        ' decodes the whole array, including the last element.
        ReDim res(atrlen * 2)
        Reader.hex_asc(buf, res, atrlen)
        lbResultAdd(System.Text.Encoding.Default.GetString(res))

        ' 00 84 00 00 08 is the ISO 7816-4 GET CHALLENGE command asking the card for 8 bytes.
        Dim sendarray As Byte() = {&H0, &H84, &H0, &H0, &H8}
        Tlen = Reader.rf_pro_send(icdev, sendarray.Length, sendarray, rcv)    '请求随机数
        ' rf_pro_send returns the received length, negative on failure; with Tlen = 10, str gets
        ' 21 elements and only the first 20 are decoded.
        If Tlen < 0 Then
            lbResultAdd("rf_pro_send failed！")
            Exit Sub
        Else
            Dim str(Tlen * 2) As Byte
            Reader.hex_asc(rcv, str, Tlen)
            lbResultAdd(System.Text.Encoding.Default.GetString(str, 0, Tlen * 2))
        End If
    End Sub

    'SAM卡接触式CPU卡复位
    Private Sub btnContactCpu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContactCpu.Click
        Dim st As Short
        Dim buf(50), rcv(256), rst() As Byte
        Dim _size As Byte = 0, atrlen As UInteger = 0
        Dim Tlen As Integer

        ' No card discovery is needed for the contact slot; the same _size variable is passed to
        ' sam_slt_reset here and then to sam_slt_send.
        st = Reader.sam_slt_reset(icdev, _size, atrlen, buf)                       'SAM卡接触式CPU卡复位
        If st Then
            lbResultAdd("sam_slt_reset failed！")
            Exit Sub
        End If

        ReDim rst(atrlen * 2)
        Reader.hex_asc(buf, rst, atrlen)
        lbResultAdd(System.Text.Encoding.Default.GetString(rst))

        Dim sendarray As Byte() = {&H0, &H84, &H0, &H0, &H8}
        ' Sends the same challenge command as the contactless handler; a negative return means
        ' failure, and a non-negative one is the count of bytes in rcv.
        Tlen = Reader.sam_slt_send(icdev, _size, sendarray.Length, sendarray, rcv)       '请求随机数
        If Tlen < 0 Then
            lbResultAdd("sam_slt_send failed！")
            Exit Sub
        Else
            Dim str(Tlen * 2) As Byte
            Reader.hex_asc(rcv, str, Tlen)
            lbResultAdd(System.Text.Encoding.Default.GetString(str, 0, Tlen * 2))
        End If
    End Sub

    '----------SLE4442  4442卡-------------
    Private Sub btn_42_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_42.Click
        Dim buf(256), key(), databuf() As Byte
        Dim wp As Short
        Dim st As Short

        st = Reader.chk_4442(icdev)                                     '验证插卡
        If st Then
            lbResultAdd("chk_4442 failed！")
            Exit Sub
        Else
            lbResultAdd("chk_4442 success！")
        End If

        wp = 0
        ' wp receives the error counter, which is read before any code is presented.
        st = Reader.rsct_4442(icdev, wp)                                '读出4442卡错误次数
        If st Then
            lbResultAdd("rsct_4442 failed！")
            Exit Sub
        End If

        ' A counter of zero ends the handler before csc_4442, so no presentation is attempted on a
        ' card with no tries left.
        If wp = 0 Then                                                  '验证错误次数是否已用完
            lbResultAdd("Error Counter is 0, card cannot write！")
            Exit Sub
        Else
            lbResultAdd("Error Counter: " & wp.ToString())
        End If

        st = Reader.csc_4442(icdev, 3, New Byte(2) {&HFF, &HFF, &HFF})        '检验密码（3位）
        If st Then
            lbResultAdd("csc_4442 failed！")
            Exit Sub
        Else
            lbResultAdd("csc_4442 success！")
        End If

        databuf = System.Text.Encoding.Default.GetBytes("ABCDEFG1234567890")
        ' databuf holds 17 bytes from the 17-character string, and the read below asks for the
        ' same 17 bytes at the same address, 32.
        st = Reader.swr_4442(icdev, 32, databuf.Length, databuf)         '写FRAM，地址32，17个字节
        If st Then
            lbResultAdd("swr_4442 failed！")
            Exit Sub
        Else
            lbResultAdd("swr_4442 success！")
        End If

        st = Reader.srd_4442(icdev, 32, 17, buf)                        '读FRAM，地址32，17个字节
        If st Then
            lbResultAdd("srd_4442 failed！")
            Exit Sub
        Else
            ' buf has 257 elements and GetString decodes all of them, so the logged text also
            ' includes whatever lies after the 17 bytes read.
            lbResultAdd("srd_4442 success！ " & System.Text.Encoding.Default.GetString(buf))
        End If

        key = New Byte(2) {&HFF, &HFF, &HFF}                            '恢复认证密码为ffffff
        ' wsc_4442 is reached only after csc_4442 succeeded in this handler, and it writes back
        ' the same three 0xFF bytes that were presented earlier.
        st = Reader.wsc_4442(icdev, key.Length, key)
        If st Then
            lbResultAdd("wsc_4442 failed！")
            Exit Sub
        Else
            lbResultAdd("wsc_4442 success！")
        End If
    End Sub

    '----------AT88SC102   ------------
    Private Sub btn_102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_102.Click
        Dim buf(256), key(), databuf() As Byte
        Dim wp As Short
        Dim st As Short

        ' Unlike chk_4442, success here logs nothing; only a failure is reported.
        st = Reader.chk_102(icdev)                                 '验证插卡
        If st Then
            lbResultAdd("chk_102 failed！")
            Exit Sub
        End If

        wp = 0
        st = Reader.rsct_102(icdev, wp)                            '读出AT88SC102卡错误次数
        If st Then
            lbResultAdd("rsct_102 failed！")
            Exit Sub
        End If

        ' Zero attempts left ends the handler before csc_102 presents the code.
        If wp = 0 Then                                              '验证错误次数是否已用完
            lbResultAdd("Security Code Attempts Counter is 0, card cannot write！")
            Exit Sub
        Else
            lbResultAdd("Security Code Attempts Counter: " & wp.ToString())
        End If

        st = Reader.csc_102(icdev, 2, New Byte(1) {&HFF, &HFF})        '检验密码（2位）
        If st Then
            lbResultAdd("csc_102 failed！")
            Exit Sub
        Else
            lbResultAdd("csc_102 success！")
        End If

        databuf = System.Text.Encoding.Default.GetBytes("ABCDEFG1234567890")
        ' ser_102 gets the same first three arguments as the swr_102 call that follows, and the
        ' handler moves on to swr_102 whatever ser_102 returns.
        Reader.ser_102(icdev, 1, 1, databuf.Length)
        st = Reader.swr_102(icdev, 1, 1, databuf.Length, databuf)      '写FRAM，地址1，17个字节
        If st Then
            lbResultAdd("swr_102 failed！")
            Exit Sub
        Else
            lbResultAdd("swr_102 success！")
        End If

        ' Reads 17 bytes back, using the same two leading arguments as the write.
        st = Reader.srd_102(icdev, 1, 1, 17, buf)                     '读FRAM，地址1，17个字节
        If st Then
            lbResultAdd("srd_102 failed！")
            Exit Sub
        Else
            lbResultAdd("srd_102 success！ " & System.Text.Encoding.Default.GetString(buf))
        End If

        key = New Byte(1) {&HFF, &HFF}                                '恢复认证密码为ffff
        ' A failure here only logs, without Exit Sub, since this is the last step.
        st = Reader.wsc_102(icdev, key.Length, key)
        If st Then
            lbResultAdd("wsc_102 failed！")
        Else
            lbResultAdd("wsc_102 success！")
        End If
    End Sub

    '----------磁条卡/ ID卡  -------------
    Private Sub btnMagc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMagc.Click
        Dim s As Short
        ' timeout is passed as given to read_magnetic_card.
        Dim timeout As Byte = 30                '读表的超时时间

        Dim outputlen1 As Byte
        Dim data1(256) As Byte

        Dim outputlen2 As Byte
        Dim data2(256) As Byte

        Dim outputlen3 As Byte
        Dim data3(256) As Byte

        '-----------磁条卡  -------------
        s = Reader.read_magnetic_card(icdev, timeout, outputlen1, data1, outputlen2, data2, outputlen3, data3)

        ' Each track is decoded only up to its returned length; the lengths are Byte values, so at
        ' most 255 of the 257 buffer elements are used per track.
        If s = 0 Then
            lbResultAdd("track1_data: " & System.Text.Encoding.Default.GetString(data1, 0, outputlen1))
            lbResultAdd("track2_data: " & System.Text.Encoding.Default.GetString(data2, 0, outputlen2))
            lbResultAdd("track3_data: " & System.Text.Encoding.Default.GetString(data3, 0, outputlen3))
        Else
            lbResultAdd("read_magnetic_card failed！")
        End If
    End Sub

    Private Sub btnID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnID.Click
        Dim st As Short, path As String
        Dim len As Integer, buf(128), bmp_buf() As Byte

        '-----------ID卡  -------------
        st = Reader.hc_ID_Read(icdev)                           '身份证读取
        If st Then
            lbResultAdd("hc_ID_Read failed！")
            Exit Sub
        End If

        ' len is set only once; each getter below fills buf and len again, and only the first len
        ' bytes of buf are decoded.
        len = 0
        st = Reader.hc_ID_GetName(buf, len)                     '获取姓名
        If st Then
            lbResultAdd("hc_ID_GetName failed！")
            Exit Sub
        Else
            lbResultAdd("姓名: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        ' Clears the first 128 of buf's 129 elements so that bytes from the previous field are not
        ' left in the buffer.
        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetNation(buf, len)                   '获取民族
        If st Then
            lbResultAdd("hc_ID_GetNation failed！")
            Exit Sub
        Else
            lbResultAdd("民族: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetSex(buf, len)                          '获取性别
        If st Then
            lbResultAdd("hc_ID_GetSex failed！")
            Exit Sub
        Else
            lbResultAdd("性别: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetNumber(buf, len)                   '获取身份证号
        If st Then
            lbResultAdd("hc_ID_GetNumber failed！")
            Exit Sub
        Else
            lbResultAdd("身份证号: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetBirthday(buf, len)                 '获取出生日期
        If st Then
            lbResultAdd("hc_ID_GetBirthday failed！")
            Exit Sub
        Else
            lbResultAdd("出生日期: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetAddress(buf, len)                  '获取住址
        If st Then
            lbResultAdd("hc_ID_GetAddress failed！")
            Exit Sub
        Else
            lbResultAdd("地址: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetDepartment(buf, len)               '获取签发机关
        If st Then
            lbResultAdd("hc_ID_GetDepartment failed！")
            Exit Sub
        Else
            lbResultAdd("签发机关: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        Array.Clear(buf, 0, 128)
        st = Reader.hc_ID_GetExpiryDate(buf, len)               '获取有效期
        If st Then
            lbResultAdd("hc_ID_GetExpiryDate failed！")
            Exit Sub
        Else
            lbResultAdd("有效期: " & System.Text.Encoding.Default.GetString(buf, 0, len))
        End If

        ' The photo is written to img.bmp in the current directory, and the same path is read back
        ' below.
        path = System.Environment.CurrentDirectory & "\\img.bmp"
        st = Reader.hc_ID_GetPhoto_Bmp(path)                     '图片路径
        If st Then
            lbResultAdd("hc_ID_GetPhoto_Bmp failed！")
            Exit Sub
        End If

        ' Loading the image from bytes through a MemoryStream leaves the file unlocked, which a
        ' Bitmap built straight from the path would not; the stream stays open because a Bitmap
        ' needs its source stream for its whole lifetime.
        bmp_buf = IO.File.ReadAllBytes(path)
        Dim stream As IO.Stream = New IO.MemoryStream(bmp_buf)
        PictureBox1.Image = New Bitmap(stream)
    End Sub

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisconnect.Click
        ' Skips hc_exit when there is no valid handle, so Disconnect before Connect, or a second
        ' Disconnect, does nothing.
        If icdev.ToInt32() <= 0 Then Exit Sub '指针报错，指针地址小于等于0

        Reader.hc_exit(icdev)
        ' Resetting to zero makes the guard above and the connect check treat the reader as
        ' closed.
        icdev = IntPtr.Zero
        lbResultAdd("hc_exit success！")
    End Sub

    'E5557卡 
    Private Sub btnE5557_Click(sender As System.Object, e As System.EventArgs) Handles btnE5557.Click
        Dim s As Short
        ' Open_Mod must succeed before the E5557 read and writes; any nonzero result ends the
        ' handler.
        s = Reader.Open_Mod(icdev)
        If s <> 0 Then
            lbResultAdd("Antenna power Failure.")
            Return
        End If

        Const option_flag1 As Byte = 0  '0x00----控制位中包含服务等级信息   0x80----控制位中不包含服务等级信息
        Const nibbles As Byte = &H1   '有效半字节的个数（当block=0时，1<= b <= 4;  When Block is not 0, 9<= b <= 12.）
        Const Block As Byte = &H0     '0x00~0x07  Block值，仅Block=0时可以使用选项0x80；仅当Block在0x01~0x07范围内
        '0x08  本函数表示读取"config word"
        Dim read_data(5) As Byte '如果Block=8 说明读的是config word ,此时第一个字节是固定0x38,第2个字节是加密标识位（0x14:未加密;0x15:已加密） version(1byte) CID(2byte)

        Dim nPWD() As Byte = {&H1, &H2, &H3, &H4}  '要读的密码      Block=0时密码自动填0x00

        ' read_data has 6 elements; nPWD is the four-byte array that E5557_Write_Pwd also uses at
        ' the end.
        s = Reader.E5557_Direct_Read(icdev, option_flag1, nibbles, Block, nPWD, read_data)
        If s <> 0 Then
            lbResultAdd("Failed to read card data.")
            Return
        End If

        lbResultAdd("Read Data successful.")

        '在写函数中,如果PWD_and_Lock_Bit不为空(即附加密码值), option_flag取0x00则在函数内部自动填上0x00,不能在参数指定为0x40 
        Dim write_data() As Byte = {&H12, &H34, &H56, &H78}

        ' Writes the four bytes of write_data with the same option, nibble and block values used
        ' for the read.
        s = Reader.E5557_Write_Free(icdev, option_flag1, nibbles, Block, write_data)
        If s <> 0 Then
            lbResultAdd("Failed to write data.")
            Return
        End If

        lbResultAdd("Write Data successful.")

        '设置密码(密码等于1-2-3-4)时使能lock   请小心使用
        s = Reader.E5557_Write_Pwd(icdev, option_flag1, nibbles, Block, nPWD, write_data)
        ' E5557_Write_Pwd repeats the write with nPWD added, so it runs only after the plain write
        ' succeeded; both success paths log the same text.
        If s <> 0 Then
            lbResultAdd("Failed to write data.")
            Return
        End If

        lbResultAdd("Write Data successful.")
    End Sub

End Class
