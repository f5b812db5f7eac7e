''' <summary>
''' Builds a game data file from frmMAIN's settings and from the text, bitmap and wave files in the
''' txtDIRi folder, then writes it out behind a header file. Make checks both folders and starts
''' WriteBuffer with the 4-character name. It then hands each later section to DataCopy in a fixed
''' order, so that order defines the byte layout. WriteData pads WriteBuffer to 97800 bytes and
''' writes it as MEMORY_BLOCK slices of 8 KB, each preceded by a 128-byte header: wad.dat with icon
''' data for the first slice, and BlockInf for the rest. BMAX, MCOL and SMAP must be set before
''' Make, because Block and Map size their output from them.
''' </summary>
Public Class clsIWAD
    ''' <summary>
    ''' intBMAX and intMCOL together size the Block section at intBMAX * intMCOL bytes; with either
    ''' at zero that section is an empty array.
    ''' </summary>
    Private intBMAX As Integer                          'ブロック数
    Private intMCOL As Integer                          'ブロック列数
    ''' <summary>
    ''' Map writes exactly intSMAP bytes, read as two hex digits each from map.txt.
    ''' </summary>
    Private intSMAP As Integer                          'マップ数
    ''' <summary>
    ''' Serves both as the number of images in each wall and barrel set and as the number of 8 KB
    ''' slices WriteData writes, so changing it moves the file layout in several places at once;
    ''' BlockInf also treats this value as the last slice.
    ''' </summary>
    Private Const MEMORY_BLOCK As Integer = 12

    Public WriteOnly Property BMAX() As Integer
        Set(ByVal value As Integer)
            intBMAX = value
        End Set
    End Property

    Public WriteOnly Property MCOL() As Integer
        Set(ByVal value As Integer)
            intMCOL = value
        End Set
    End Property

    Public WriteOnly Property SMAP() As Integer
        Set(ByVal value As Integer)
            intSMAP = value
        End Set
    End Property
    ''' <summary>
    ''' WADファイルの作成処理を行う
    ''' </summary>
    Public Function Make() As Boolean

        ' Both checks run before anything is read, and each failure shows its message and returns
        ' False without touching the output file.
        If IO.Directory.Exists(frmMAIN.txtDIRi.Text) = False Then MessageBox.Show(strMSG(2)) : Return False
        If IO.Directory.Exists(GetDIR(frmMAIN.txtFLEi.Text)) = False Then MessageBox.Show(strMSG(1)) : Return False

        ' Assigning WriteBuffer here replaces any earlier contents, so a second Make starts from a
        ' fresh buffer holding only these 4 bytes.
        WriteBuffer = VER_NM()                          'WADファイルの名称
        DataCopy(VER_NO)                                'バージョン番号
        DataCopy(ReadBGM)                               'BGM再生情報
        ReadWAV()                                       '効果音再生情報

        ' The image sections follow in the order MainPIC, WallPic, ObjePIC, MonsPic; because
        ' WriteData slices WriteBuffer at fixed offsets, moving or resizing any section here
        ' shifts every section after it.
        MainPIC()                                       'メイン画像
        WallPic()                                       '壁画像
        ObjePIC()                                       '物体画像
        MonsPic()                                       'モンスター画像
        DataCopy(MonsInf)
        DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "map.bmp", PicFormat.NORMAL)) '表示マップ
        DataCopy(MAP_NM)                                'マップ名
        EndPic()                                        'エンディング画像
        DataCopy(Map)                                   '使用マップ
        DataCopy(Block)                                 '使用ブロック
        DataCopy(Warp)                                  'ワープ情報
        DataCopy(MAP_INF)                               '使用マップ情報

        ' The companion file from WriteBinary2 is produced only when WriteData reports that every
        ' block was written.
        Dim bolRES As Boolean = WriteData()
        If bolRES = True Then
            WriteBinary2("_iwad.mcs")
        End If

        Return bolRES

    End Function
    ''' <summary>
    ''' ファイルの名称を返す
    ''' </summary>
    Private Function VER_NM() As Byte()

        ' Padding with four spaces and cutting to four characters always yields exactly four
        ' characters: "AB" becomes "AB  " and "ABCDEF" becomes "ABCD".
        Dim strBUF As String = Mid(frmMAIN.txtVERNM.Text & "    ", 1, 4), bytRES(0) As Byte
        StrToByte(strBUF, bytRES)
        Return bytRES

    End Function
    ''' <summary>
    ''' バージョン番号を返す
    ''' </summary>
    Private Function VER_NO() As Byte()

        Dim bytBUF(3) As Byte
        ' Val reads the leading number of the text, so "12a" gives 12 and an empty box gives 0;
        ' CUInt rounds a fraction to the nearest even integer and raises OverflowException on a
        ' negative value.
        IntToByte(CUInt(Val(frmMAIN.txtVER.Text)), bytBUF)
        Return bytBUF

    End Function
    ''' <summary>
    ''' BGM再生情報を返す
    ''' </summary>
    Private Function ReadBGM() As Byte()

        ' bytBUF holds 300 values of 4 bytes each; a missing or unreadable bgm.txt returns it all
        ' zero.
        Dim intCNT As Integer, strDAT As String = "", bytTMP(3) As Byte, bytBUF(300 * 4 - 1) As Byte

        If TxtRead(frmMAIN.txtDIRi.Text & "\bgm.txt", strDAT) = False Then Return bytBUF
        ' Line breaks are removed rather than turned into commas, so values must be separated by
        ' commas even across lines: "10" ending one line and "20" starting the next read as 1020.
        strDAT = Replace(strDAT, vbCrLf, "")            '改行は削除
        ' The limit of 300 leaves any text past the 299th comma inside the last element, and ReDim
        ' Preserve then pads a shorter list to exactly 300 entries.
        Dim strLIN() As String = Split(strDAT, ",", bytBUF.Length / 4)

        ReDim Preserve strLIN(bytBUF.Length / 4 - 1)

        ' The last two entries are always replaced by 0 and 9, whatever the file held there, so
        ' only the first 298 values come from bgm.txt.
        strLIN(bytBUF.Length / 4 - 2) = 0
        strLIN(bytBUF.Length / 4 - 1) = 9

        For Each strVAL As String In strLIN
            IntToByte(Val(strVAL), bytTMP)              'タイムスタンプはミリ秒固定
            ' Entry n lands at bytes 4n to 4n+3; entry 2, for example, fills bytes 8 to 11.
            ByteCopy(bytTMP, bytBUF, intCNT)
            intCNT += 4
        Next strVAL

        Return bytBUF

    End Function
    ''' <summary>
    ''' 効果音再生情報を書く
    ''' </summary>
    Private Sub ReadWAV()

        Dim intPTR As Integer, bytWAV() As Byte, bytFQ(3) As Byte, bytSZ(3) As Byte, bytSE(4799) As Byte
        ReDim bytWAV(0)

        If BinRead(frmMAIN.txtDIRi.Text & "\se.wav", bytWAV) = True Then

            IntToByte(Val(frmMAIN.txtFQ.Text), bytFQ)   '再生周波数
            ' Scanning stops at the first "data" marker; if none is found, intPTR stays 0 and
            ' copying starts from the very first byte of the file, header included.
            For intCNT As Integer = 0 To bytWAV.Length - 4   'データブロック位置検索
                If bytWAV(intCNT) = AscW("d") And bytWAV(intCNT + 1) = AscW("a") And bytWAV(intCNT + 2) = AscW("t") And bytWAV(intCNT + 3) = AscW("a") Then
                    ' This skips the 4-byte marker and the 4 bytes after it; for example, "data"
                    ' at offset 36 puts intPTR at 44.
                    intPTR = intCNT + 4 + 4     '"data" + 不明４バイト
                    Exit For
                End If
            Next intCNT
            ' With that example and a 10044-byte file, 10000 bytes remain, so the stored size is
            ' Min(10000, 4800) = 4800.
            IntToByte(Math.Min(bytWAV.Length - intPTR, bytSE.Length), bytSZ)    'データサイズ
            For intCNT As Integer = intPTR To bytWAV.Length - 1
                bytSE(intCNT - intPTR) = bytWAV(intCNT)
                ' The loop ends either at the last byte of the file or once bytSE's last index,
                ' 4799, has been filled.
                If intCNT - intPTR = (bytSE.Length - 1) Then Exit For
            Next intCNT
        End If

        ' These always write 4 + 4 + 4800 bytes, all zero when se.wav is missing. Sound longer
        ' than 4800 bytes is cut off, and its stored size is then 4800.
        DataCopy(bytFQ)                                 '再生周波数
        DataCopy(bytSZ)                                 'データサイズ
        DataCopy(bytSE)                                 '効果音データ

    End Sub
    ''' <summary>
    ''' 壁画像を書く
    ''' </summary>
    Private Sub WallPic()

        ' Each set reads twelve files, wallA01.bmp to wallA12.bmp and likewise for B, C and D,
        ' always in set order A, B, C, D.
        For intCNT As Integer = 1 To MEMORY_BLOCK       '壁画像ブロックA(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "wallA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To MEMORY_BLOCK       '壁画像ブロックB(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "wallB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To MEMORY_BLOCK       '壁画像ブロックC(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "wallC" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To MEMORY_BLOCK       '壁画像ブロックD(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "wallD" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT

    End Sub
    ''' <summary>
    ''' メイン画像を書く
    ''' </summary>
    Private Sub MainPIC()

        For intCNT As Integer = 1 To 5                  'メニュー(320*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "menu" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 25                 'メニュースペーサー(80*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "menus" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 8                  'エラー(320*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "error" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        ' Only the HUD images use PicFormat.Hud; the 24 zero bytes after them are written
        ' unconditionally, whatever files exist, so the size of this section does not change.
        For intCNT As Integer = 1 To 50                 'HUD(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "hud" & Format(intCNT, "00") & ".bmp", PicFormat.Hud))
        Next intCNT
        DataCopy(New Byte(24 - 1) {})
        For intCNT As Integer = 1 To 6                  '面クリア(320*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "lose" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 10                 '武器・持ち物A(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "armsA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 10                 '武器・持ち物B(80*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "armsB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT

    End Sub
    ''' <summary>
    ''' 物体画像を書く
    ''' </summary>
    Private Sub ObjePIC()

        For intCNT As Integer = 1 To 16                 '柱(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "post" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  'スイッチA(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "swiA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  'スイッチB(80*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "swiB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 2                  'アイテム・出口・敵(128*128)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "ext" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  'ドア・シャッターA(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "doorA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  'ドア・シャッターB(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "doorB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 10                 'アイテムA(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "itemA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 10                 'アイテムB(64*64&16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "itemB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  '床(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "floor" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 5                  'ワープ(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "warp" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 15                 'オブジェクトA(16*16)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "objA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 15                 'オブジェクトB(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "objB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To MEMORY_BLOCK       '破壊可能オブジェクト(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "barrelA" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To MEMORY_BLOCK       '破壊可能オブジェクト(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "barrelB" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT

    End Sub
    ''' <summary>
    ''' モンスター画像を書く
    ''' </summary>
    Private Sub MonsPic()

        For intCNT As Integer = 1 To 2                  '平面攻撃(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackE" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 2                  '平面攻撃(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackF" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        ' The 32*32 sets here and below use PicFormat.HALF, the rest PicFormat.NORMAL.
        For intCNT As Integer = 1 To 24                 '平面攻撃(32*32)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackA" & Format(intCNT, "00") & ".bmp", PicFormat.HALF))
        Next intCNT
        For intCNT As Integer = 1 To 24                 '平面攻撃(32*32)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackB" & Format(intCNT, "00") & ".bmp", PicFormat.HALF))
        Next intCNT
        For intCNT As Integer = 1 To 24                 '平面攻撃(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackC" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 24                 '平面攻撃(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "attackD" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT

        ' From here on the file numbers have three digits, such as monsE001.bmp and monsA120.bmp,
        ' unlike the two-digit names elsewhere.
        For intCNT As Integer = 1 To 2                  '停止画像(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "monsE" & Format(intCNT, "000") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 120                'モンスター画像A(32*32)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "monsA" & Format(intCNT, "000") & ".bmp", PicFormat.HALF))
        Next intCNT
        For intCNT As Integer = 1 To 120                'モンスター画像B(32*32)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "monsB" & Format(intCNT, "000") & ".bmp", PicFormat.HALF))
        Next intCNT
        For intCNT As Integer = 1 To 120                'モンスター画像C(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "monsC" & Format(intCNT, "000") & ".bmp", PicFormat.NORMAL))
        Next intCNT
        For intCNT As Integer = 1 To 120                'モンスター画像D(64*64)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "monsD" & Format(intCNT, "000") & ".bmp", PicFormat.NORMAL))
        Next intCNT

    End Sub
    ''' <summary>
    ''' モンスター情報を返す
    ''' </summary>
    Private Function MonsInf() As Byte()

        ' bytBUF is 384 bytes; a missing monster.txt leaves it all zero.
        Dim intCNT As Integer, strDAT As String = "", bytBUF(383) As Byte

        If TxtRead(frmMAIN.txtDIRi.Text & "\monster.txt", strDAT) = False Then Return bytBUF
        Dim strLIN() As String = Split(strDAT, vbCrLf)

        For Each strVAL As String In strLIN
            ' The first blank line ends reading, so lines after a gap, and the empty piece after a
            ' final line break, are ignored.
            If strVAL = "" Then Exit For
            Dim strSPL() As String = Split(strVAL, ",")
            For Each strVAR As String In strSPL
                ' Each comma-separated value becomes one byte in file order, continuing across
                ' lines; every value must fit in 0 to 255 and there may be at most 384 in total,
                ' or the assignment raises an exception.
                bytBUF(intCNT) = Val(strVAR)
                intCNT += 1
            Next strVAR
        Next strVAL

        Return bytBUF

    End Function
    ''' <summary>
    ''' マップ名を返す
    ''' </summary>
    Private Function MAP_NM() As Byte()

        ' Same padding rule as VER_NM, but to eight characters: "ABC" becomes "ABC" followed by
        ' five spaces.
        Dim strBUF As String = Mid(frmMAIN.txtMAP.Text & "        ", 1, 8), bytRES(0) As Byte
        StrToByte(strBUF, bytRES)
        Return bytRES

    End Function
    ''' <summary>
    ''' エンディング画像を書く
    ''' </summary>
    Private Sub EndPic()

        For intCNT As Integer = 1 To 6          '面クリア(320*180)
            DataCopy(ReadPIC(frmMAIN.txtDIRi.Text, "end" & Format(intCNT, "00") & ".bmp", PicFormat.NORMAL))
        Next intCNT

    End Sub
    ''' <summary>
    ''' 使用マップを返す
    ''' </summary>
    Private Function Map() As Byte()

        ' With SMAP left at 0 the buffer is empty and the loop below stores nothing.
        Dim strLIN As String = "", bytBUF(intSMAP - 1) As Byte

        If TxtRead(frmMAIN.txtDIRi.Text & "\map.txt", strLIN) = False Then Return bytBUF
        ' Commas and line breaks are removed, so map.txt is read as one run of hex digits: "01,0A"
        ' on one line and "FF" on the next become "010AFF".
        strLIN = Trim(Replace(Replace(strLIN, ",", ""), vbCrLf, ""))
        For intCNT As Integer = 0 To intSMAP - 1
            ' Byte n is taken from characters 2n+1 and 2n+2, so that example gives 1, 10 and 255;
            ' the file needs at least 2 * SMAP digits.
            bytBUF(intCNT) = Convert.ToUInt32(Mid(strLIN, intCNT * 2 + 1, 2), 16)
        Next intCNT
        Return bytBUF

    End Function
    ''' <summary>
    ''' 使用ブロックを返す
    ''' </summary>
    Private Function Block() As Byte()

        ' Block b owns bytes b * intMCOL up to b * intMCOL + intMCOL - 1.
        Dim intPTR As Integer = 0, strLIN As String = "", bytBUF(intMCOL * intBMAX - 1) As Byte

        For intBLOCK As Integer = 0 To intBMAX - 1
            ' The file number is the block index as two upper-case hex digits: block 10 reads
            ' block0A.txt and block 255 reads blockFF.txt.
            Dim strFLE As String = "block" & Right("0" & Hex(intBLOCK), 2) & ".txt"
            ' A missing file leaves its row zero, but intPTR still advances below, so later rows
            ' keep their positions.
            If TxtRead(frmMAIN.txtDIRi.Text & "\" & strFLE, strLIN) = True Then
                strLIN = Trim(Replace(Replace(strLIN, ",", ""), vbCrLf, ""))
                For intCNT As Integer = 0 To intMCOL - 1
                    ' Same two-hex-digits-per-byte reading as Map, with intMCOL bytes taken from
                    ' each file.
                    bytBUF(intPTR + intCNT) = Convert.ToUInt32(Mid(strLIN, intCNT * 2 + 1, 2), 16)
                Next intCNT
            End If
            intPTR += intMCOL
        Next intBLOCK
        Return bytBUF

    End Function
    ''' <summary>
    ''' ワープ情報を返す
    ''' </summary>
    Private Function Warp() As Byte()

        ' 68 bytes, all zero if warp.txt cannot be read.
        Dim bytRES(68 - 1) As Byte, strDAT As String = "", intCNT As Integer

        If TxtRead(frmMAIN.txtDIRi.Text & "\warp.txt", strDAT) = False Then Return bytRES
        ' Because each line break becomes a comma, an empty field yields a zero byte: a line "1,"
        ' followed by a line "2" turns into "1,,2" and stores 1, 0, 2.
        strDAT = Replace(strDAT, vbCrLf, ",")           '改行はカンマ変換
        Dim strLIN() As String = Split(strDAT, ",")

        For Each strVAL As String In strLIN
            bytRES(intCNT) = Val(strVAL)
            ' Values past the 68th are ignored.
            intCNT += 1 : If intCNT > 67 Then Exit For
        Next strVAL
        Return bytRES

    End Function
    ''' <summary>
    ''' 使用マップ情報を返す
    ''' </summary>
    Private Function MAP_INF() As Byte()

        Dim bytRES(3) As Byte

        ' Four bytes: the number from txtMEDI, then 1 or 0 for each of chkKEY1, chkKEY2 and
        ' chkMAP.
        bytRES(0) = Val(frmMAIN.txtMEDI.Text)
        If frmMAIN.chkKEY1.Checked = True Then bytRES(1) = 1
        If frmMAIN.chkKEY2.Checked = True Then bytRES(2) = 1
        If frmMAIN.chkMAP.Checked = True Then bytRES(3) = 1

        Return bytRES

    End Function

    ''' <summary>
    ''' Builds the 128-byte header that WriteData writes before slices 2 to 12. Byte 0 is "R", byte
    ''' 8 is the slice number plus 2, and byte 127 is a character chosen per slice; for slice 5 that
    ''' gives "R", 7 and "U". The last slice, MEMORY_BLOCK, instead gets "S" at bytes 0 and 127 and
    ''' 255 at bytes 8 and 9.
    ''' </summary>
    Private Function BlockInf(ByVal intCNT As Integer) As Byte()

        Dim bytBUF(127) As Byte

        bytBUF(0 * 8) = AscW("R")

        bytBUF(1 * 8) = (intCNT + 2)

        Select Case intCNT
            Case 2
                bytBUF(127) = AscW("V")
            Case 3
                bytBUF(127) = AscW("W")
            Case 4
                bytBUF(127) = AscW("T")
            Case 5
                bytBUF(127) = AscW("U")
            Case 6
                bytBUF(127) = AscW("Z")
            Case 7
                bytBUF(127) = AscW("[")
            Case 8
                bytBUF(127) = AscW("X")
            Case 9
                bytBUF(127) = AscW("Y")
            Case 10
                bytBUF(127) = AscW("^")
            Case 11
                bytBUF(127) = AscW("_")
            Case MEMORY_BLOCK
                bytBUF(0 * 8) = AscW("S")
                bytBUF(1 * 8) = 255
                bytBUF(9) = 255
                bytBUF(127) = AscW("S")
        End Select

        Return bytBUF

    End Function
    ''' <summary>
    ''' WADファイルを書き込む
    ''' </summary>
    Private Function WriteData() As Boolean

        ' wad.dat in strPATH supplies the first block's header and must exist before anything is
        ' deleted or written.
        Dim strFLE As String = strPATH & "\wad.dat"

        If Dir(strFLE) = "" Then MessageBox.Show(strFLE & " " & strMSG(0)) : Return False '内部データファイルがない
        If Dir(frmMAIN.txtFLEi.Text) <> "" Then Kill(frmMAIN.txtFLEi.Text)

        ' ReDim Preserve pads a shorter buffer with zeros to 97800 bytes and cuts a longer one
        ' down to that size.
        ReDim Preserve WriteBuffer(97799)               '余白を追加
        Dim intHEAD As Integer

        ' Each pass writes one 128-byte header and then one slice of WriteBuffer; a False from
        ' DataWrite leaves through Exit Function, which returns False.
        For intPTR As Integer = 1 To MEMORY_BLOCK
            Dim bytWRI() As Byte

            If intPTR = 1 Then
                ReDim bytWRI(0)
                BinRead(strFLE, bytWRI)

                ' The first 128 bytes from icon.bmp overwrite bytes 384 to 511 of the wad.dat
                ' copy, so wad.dat must be at least 512 bytes long.
                Array.Copy(ReadPIC(frmMAIN.txtDIRi.Text, "icon.bmp", PicFormat.NORMAL), 0, bytWRI, 384, 128)     'ブロック 1

                If DataWrite(bytWRI) = False Then Exit Function             'ファイルへ書く
                ' Everything in wad.dat except its last 128 bytes counts toward the first 8 KB
                ' slice, so that slice takes only 8192 - intHEAD bytes of WriteBuffer; a 640-byte
                ' wad.dat gives intHEAD 512 and a first slice of 7680 bytes.
                intHEAD = bytWRI.Length - 128
                ReDim bytWRI(8191 - intHEAD)
                Array.Copy(WriteBuffer, 0, bytWRI, 0, 8192 - intHEAD)
            Else
                If DataWrite(BlockInf(intPTR)) = False Then Exit Function   'ファイルへ書く
                ReDim bytWRI(8 * 1024 - 1)
                ' Subtracting intHEAD keeps the slices contiguous: in that example slice 2 starts
                ' at 8192 - 512 = 7680. All slices together read 98304 - intHEAD bytes, so with
                ' 97800 bytes in WriteBuffer, intHEAD must be at least 504, which means wad.dat
                ' must be at least 632 bytes.
                Array.Copy(WriteBuffer, (intPTR - 1) * 8 * 1024 - intHEAD, bytWRI, 0, 8 * 1024)
            End If
            If DataWrite(bytWRI) = False Then Exit Function
        Next intPTR

        Return True

    End Function

End Class
