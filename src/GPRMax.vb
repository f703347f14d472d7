Imports System
Imports System.IO
Module GPRMax
    Dim FileName As String, LittleEnd As Boolean = False, byteArray(3) As Byte
    Dim Traces As Long, Size_Titel As Int16
    Dim Iter_sampl As Integer
    Dim Range As Single, StartData As Long
    Public AmountBoxes As Int16, TransmAmount As Int16, ReceivAmount As Int16
    Private myFileStream As System.IO.FileStream
    Dim lngLoop As Long, bytMCONVAL() As Byte
    Public MaxArray() As Single 'array for max values

    Private AmBytes1 As Integer, AmBytes2 As Integer, AmBytes3 As Integer
    Public Sub ReadGPRMAX()
        FileName = OpenFileRealPath 'String containing the name of the file to copy to.
        ' FileGet positions are 1-based, so position 1 is the first byte.
        Dim fileNum As Integer = FreeFile() ' to hold the next file handle.
        FileOpen(fileNum, FileName, OpenMode.Binary) ' Open the file as BINARY.
        Dim nchar As Byte
        FileGet(fileNum, nchar, 1) ' Get a single character from the file.
        FileClose(fileNum)
        Sp_Ch_N = 1
        ' Only a file whose first byte is hex 67 is read. Every other file is rejected.
        LittleEnd = (Hex(nchar) = "67")
        If LittleEnd Then
            ReadHeder()
        Else
            MsgBox("Big endian or ASCII file")
            NotCorrupted = False
            FileClose(fileNum)
            MDIParent1.PrBar.Visible = False
            MyTmpFile = ""

        End If
    End Sub
    Private Sub ReadHeder()
        Dim FileNum As Integer = FreeFile()
        FileOpen(FileNum, FileName, OpenMode.Binary) ' Open the file as BINARY.
        Dim SValue As Single
        Dim Pos As Long
        Dim AmountMark As Int32
        Dim AmountTrH As Single
        Dim itmp16 As Int16, AmountUserH As Int16, AmountRecH As Int16, AmountBoxH As Int16
        ' Position 9 is byte offset 8, where the title length is stored.
        Pos = 9 : FileGet(FileNum, itmp16, Pos) 'Size of the title
        Size_Titel = itmp16
        Dim FileLength As Long = LOF(FileNum)
        ' Rejects a negative title length, and a title too long for the fixed 32-byte block after
        ' it to fit in the file.
        If Size_Titel < 0 OrElse 16L + Size_Titel + 32 > FileLength Then
            RejectHeader(FileNum)
            Exit Sub
        End If
        Pos = 16 + Size_Titel + 1 'Iterations per sample
        FileGet(FileNum, SValue, Pos)
        ' Each iteration takes 12 bytes per scan (three Singles), so a count above a twelfth of
        ' the file length cannot be right.
        If Single.IsNaN(SValue) OrElse SValue < 0 OrElse 12.0 * SValue > FileLength Then
            RejectHeader(FileNum)
            Exit Sub
        End If
        ' Rounds the Single to Integer. Sp_Samples keeps the unrounded value.
        Iter_sampl = SValue


        Sp_Samples = SValue 'samples in scan 
        Pos = 16 + Size_Titel + 4 + 1 : FileGet(FileNum, SValue, Pos) 'step in meter
        Dim StepMeter As Single = SValue
        ' Offset 23 is already 1-based, unlike the "+ n + 1" form used for the other fields.
        Pos = 16 + Size_Titel + 23 : FileGet(FileNum, itmp16, Pos) 'Amount of traces
        AmountTrH = itmp16

        Pos = 16 + Size_Titel + 12 + 1 : FileGet(FileNum, SValue, Pos) 'distance between samples in metres
        ' Example: 2E-12 × 1000 iterations × 1E9 gives 2.
        Time_Range = SValue * Iter_sampl * 1000000000.0 'Time range ns
        Pos = 16 + Size_Titel + 16 + 1 : FileGet(FileNum, itmp16, Pos) 'Amount of scans
        Traces = itmp16
        Sp_Amount = itmp16
        ' Example: 100 scans / (2 × 0.01 × 115) is about 43.5.
        SP_ScansMeter = Sp_Amount / (AmountTrH * StepMeter * 115) 'Scans per meter

        Pos = 16 + Size_Titel + 26 + 1 : FileGet(FileNum, itmp16, Pos) 'Amount of user headers
        AmountUserH = itmp16
        Pos = 16 + Size_Titel + 28 + 1 : FileGet(FileNum, itmp16, Pos) 'Amount of nmbr of rx
        AmountRecH = itmp16
        Pos = 16 + Size_Titel + 30 + 1 : FileGet(FileNum, itmp16, Pos) 'Amount of nmbr of markers
        AmountBoxH = itmp16
        AmBytes1 = 0 : AmBytes2 = 0 : AmBytes3 = 0

        If AmountUserH > 0 Then
            ' Position 11 is byte offset 10, the size of each user header.
            FileGet(FileNum, itmp16, 11) 'Amount of user bytes in header
            AmountMark = itmp16
            ' A negative user-byte size makes this negative. StartData can then fall below 1,
            ' which is rejected below, as are scans that pass the end of the file.
            AmBytes1 = (AmountMark + 12) * AmountUserH 'Size of user headers in bytes
        End If
        If AmountRecH > 0 Then
            AmBytes2 = 4 * AmountRecH 'Size of user rx headers in bytes
        End If
        If AmountBoxH > 0 Then
            AmBytes3 = AmountBoxH * 6 'Size of boxes in bytes
        End If
        DConst = 9
        'Start of the data: header, title, user headers, rx headers and boxes
        Pos = 16 + Size_Titel + 32 + AmBytes1 + AmBytes2 + AmBytes3 : StartData = Pos
        If StartData < 1 OrElse StartData + 12L * Iter_sampl * Sp_Amount > FileLength Then
            RejectHeader(FileNum)
            Exit Sub
        End If

        FileClose(FileNum)
        Max2Sp()
    End Sub
    Private Sub RejectHeader(ByVal FileNum As Integer)
        FileClose(FileNum)
        MsgBox("Corrupted file header")
        NotCorrupted = False
        MDIParent1.PrBar.Visible = False
        MyTmpFile = ""
    End Sub
    Private Sub Max2Sp()
        'Conversion to Scan profile and maxi
        Dim fileI As Long, Gate As Long, Position As Long
        fileI = 0
        Dim NotEn As Boolean = False
        ' From here on any runtime error ends the load at ErrMax as a corrupted file.
        On Error GoTo ErrMax
        With MDIParent1.PrBar
            .Minimum = 0
            .Maximum = Sp_Amount + 1
            .Value = 1
            .Visible = True
        End With
        MDIParent1.SpAm.Text = "Amount of scans " & Sp_Amount
        MDIParent1.MaAm.Text = ""

        MDIParent1.FileNa.Text = My.Computer.FileSystem.GetName(OpenFileName)


        Dim ftfile As Integer
        ftfile = FreeFile() 'from Max file
        FileOpen(ftfile, OpenFileRealPath, OpenMode.Binary, OpenAccess.Read, OpenShare.Default)

        Dim file45 As Integer, fileR1 As Long, Xcoord As Long  ' File to read
        file45 = FreeFile() : myFileStream = System.IO.File.OpenWrite(MyTmpFile)   'real file

        Position = 1 : Sp_bits = 16
        MaxB_y = 0
        ' If StopLoad is set, the temp file holds only the scans written so far and NotCorrupted
        ' is left unchanged.
        For fileI = 0 To Sp_Amount - 1
            Application.DoEvents()
            If StopLoad = True Then
                Exit For
            End If
            MDIParent1.PrBar.Value = fileI + 1
            Dim yMaxF As Single
            ' Each sample is three Singles. Only the first of each triple is kept.
            fileR1 = Sp_Samples * 3 'Amount of points in scan for read
            ReDim MaxArray(fileR1 - 1)
            ' Scan stride is 12 × Iter_sampl bytes. The + 1 makes the 0-based offset usable by
            ' FileGet.
            Position = StartData + 12 * Iter_sampl * fileI + 1
            FileGet(ftfile, MaxArray, Position)
            For Gate = 0 To Sp_Samples * 3 - 1 Step 3
                yMaxF = MaxArray(Gate)
                ' MaxB_y starts at 0, so only positive values can raise it.
                If yMaxF > MaxB_y Then MaxB_y = yMaxF

                ' GetBytes uses the machine's byte order.
                bytMCONVAL = System.BitConverter.GetBytes(yMaxF)
                lngLoop = 0
                Do
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                    lngLoop = lngLoop + 1
                Loop Until lngLoop > 3


            Next Gate
            ' Four zero Singles pad each scan, so a record is (Sp_Samples + 4) × 4 bytes. For
            ' example, 500 samples give 2016 bytes.
            For Gate = 0 To 3
                yMaxF = 0
                bytMCONVAL = System.BitConverter.GetBytes(yMaxF)
                lngLoop = 0
                Do
                    myFileStream.WriteByte(bytMCONVAL(lngLoop))
                    lngLoop = lngLoop + 1
                Loop Until lngLoop > 3
            Next Gate

        Next fileI
        FileClose(ftfile)
        myFileStream.Close()
        Dim fmax As Integer, ymax As Single
        fmax = FreeFile()
        FileOpen(fmax, MyTmpFile, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
        'WRITE MARKERs
        ymax = 0
        ' Clears the first sample of every scan except the last, before markers are placed, so
        ' markers are not overwritten.
        For fileI = 0 To Sp_Amount - 2
            Xcoord = fileI * ((Sp_Samples + 4) * 4) + 1
            FilePut(fmax, ymax, Xcoord)

        Next fileI
        ymax = MaxB_y
        If RecMarker <> 0 Then
            For fileI = 0 To RecMarker - 1
                ' A marker scan gets MaxB_y as its first sample, so it shows as a full-height
                ' peak.
                Xcoord = TrMarker(fileI) * (Sp_Samples + 4) * 4 + 1
                FilePut(fmax, ymax, Xcoord)

            Next fileI
        End If
        ymax = MaxB_y * -1 'set negative

        MDIParent1.PrBar.Visible = False
        FileClose(fmax)
        MDIParent1.PrBar.Visible = False
        ' NotCorrupted is set to True only when loading was not stopped.
        If StopLoad = False Then NotCorrupted = True
        Exit Sub
ErrMax:
        MsgBox("File corrupted!", MsgBoxStyle.Critical, "PelmeLin®")
        NotCorrupted = False
        MDIParent1.PrBar.Visible = False
        MyTmpFile = ""
        FileClose(ftfile)
        FileClose(fmax)
        If myFileStream IsNot Nothing Then myFileStream.Close()
    End Sub
End Module
