' Builds a 256-entry RGB color table by blending linearly between 17 anchor colors held in
' Shadow16_R/G/B. Each anchor sits at a position in PosIndPal_Contr. ReadPaletteContr must run
' before ContrArray, because it allocates GradArray, which ContrArray writes into. ContrArray
' turns the positions into band widths, band starts and band middles. ContrGradient then walks the
' anchors in order. For each pair it sets shared module fields (LastColor, NewColor, StartByte,
' EndByte, stepN) and calls TwoColors_FunContr, which fills R/G/B_ArrayRes from those fields.
Imports System.IO
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Color
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Module Contrast
    Public PC_path As String, ContrPath As String 'PC path to file.
    ''' <summary>
    ''' The *_ArrayRes tables have 257 entries, 0 to 256, and receive the blended channel values.
    ''' R_Array, G_Array, B_Array and GradArray stay unallocated until ReadPaletteContr sizes them.
    ''' </summary>
    Public R_Array() As Byte, G_Array() As Byte, B_Array() As Byte, R_ArrayRes(256) As Byte, G_ArrayRes(256) As Byte, B_ArrayRes(256) As Byte 'ARRAY FOR ALL 256 COLORS 
    Private SelColors() As Int16 'SELECTED COLORS FROM PALETTE 1-16
    Public Amount_Colors As Int16 = 16
    Public IndexPal(18) As Int16 ' LENGHT OF THE FULL PALETTE 
    ''' <summary>
    ''' PosIndPal_Contr holds each color's boundary position in the table. ContrArray reads indices
    ''' 0 to 18, and ContrGradient uses them as segment start and end.
    ''' </summary>
    Public ContrRGB(10000) As Int16, PosIndPal_Contr(18) As Int16
    Public PalFile As String = "C:\pal.pal" 'Default palette file
    ''' <summary>
    ''' Shadow16_R/G/B hold anchors 0 to 16, which ContrGradient blends between.
    ''' </summary>
    Public Shadow_r(256) As Int16, Shadow_g(256) As Int16, Shadow_b(256) As Int16, Shadow16_R(17) As Byte, Shadow16_G(17) As Byte, Shadow16_B(17) As Byte 'Palette for Gradient

    Private workFile_T As String, fileInd As Integer
    Public NewColorR As Byte, NewColorG As Byte, NewColorB As Byte
    Public StartInsexte As Long
    Public StartInsex(17) As Int16, StartInsex16(17) As Int16
    Private incrInd As Int16
    Public ContSt As Int16, EndByte As Int16, StartByte As Int16, GradArray() As Int16
    Private Indd As Int32
    Public ContPlus As Boolean, LastColorR As Byte, LastColorG As Byte, LastColorB As Byte
    Private EndIndArray(16) As Integer, stepN As Int16, LastStepIndex As Int16 = 0


    Public Sub ReadPaletteContr()
        'THIS IS IMPORTANT 
        Dim j As Int16
        j = Amount_Colors

        ' With Amount_Colors = 16 each array gets slots 0 to 16, which covers ContrArray's writes
        ' to GradArray(0) through GradArray(14).
        ReDim R_Array(j), G_Array(j), B_Array(j), GradArray(j)

        Dim Gradient(j) As Int16

        ReDim SelColors(j)

    End Sub
    Public Sub ContrArray()
        Dim j As Int16, strt_i As Int16, i As Int16
        strt_i = 0
        StartInsex(0) = 0
        PosIndPal_Contr(0) = 0

        ' IndexPal(j) is the width of band j: positions 0, 16, 32 give widths 16 and 16. Position
        ' 0 is forced to 0 first, so the first band starts at the table start.
        For j = 0 To 17
            IndexPal(j) = PosIndPal_Contr(j + 1) - PosIndPal_Contr(j)
            strt_i = strt_i + IndexPal(j)
        Next
        StartInsex16(0) = 0
        For i = 1 To Amount_Colors - 1
            ' StartInsex16 sums widths into band starts, StartInsex is the band middle, and
            ' GradArray is the distance between neighbouring middles. With widths 16 and 10 these
            ' are 16, 21 and 13. Halves are rounded to even when stored, so a width of 5 gives 2.
            StartInsex16(i) = StartInsex16(i - 1) + IndexPal(i - 1)
            StartInsex(i) = StartInsex16(i) + IndexPal(i) / 2
            GradArray(i - 1) = (IndexPal(i - 1) / 2) + (IndexPal(i) / 2)
        Next

    End Sub
    Public Sub ContrGradient()
        LastColorR = Shadow16_R(0)
        LastColorG = Shadow16_G(0)
        LastColorB = Shadow16_B(0)
        StartByte = PosIndPal_Contr(0)
        LastStepIndex = 0
        Dim j As Int16, colorInd As Int16, p As Int16
        p = 1
        ' Each pass blends anchor colorInd - 1 into anchor colorInd. Passes must run in order,
        ' because each segment starts at the previous anchor's position and overwrites the tail
        ' the previous pass wrote.
        For colorInd = 1 To 16
            Application.DoEvents()
            p = 2
            LastColorR = Shadow16_R(colorInd - 1)
            LastColorG = Shadow16_G(colorInd - 1)
            LastColorB = Shadow16_B(colorInd - 1)
            NewColorR = Shadow16_R(colorInd)
            NewColorG = Shadow16_G(colorInd)
            NewColorB = Shadow16_B(colorInd)
            If LastStepIndex = 0 And colorInd = 15 Then stepN = 256
            stepN = 0
            ' LastStepIndex always equals colorInd - 1 here, so this loop is empty. stepN then
            ' reduces to two halves of IndexPal(colorInd - 1): a width of 16 gives 8 + 8 = 16
            ' steps.
            For j = LastStepIndex + 1 To colorInd - 1
                stepN = stepN + IndexPal(j)
            Next
            stepN = stepN + IndexPal(LastStepIndex) / p + IndexPal(colorInd - 1) / p


            ' At colorInd 15 the step count joins half of band 14 and half of band 15 instead;
            ' widths 16 and 10 give 8 + 5 = 13.
            If LastStepIndex > 0 And colorInd = 15 Then
                stepN = 0
                For j = LastStepIndex + 1 To 13
                    stepN = stepN + IndexPal(j)
                Next
                stepN = stepN + IndexPal(LastStepIndex) / p + IndexPal(15) / p


            End If

            EndByte = PosIndPal_Contr(colorInd + 1)

            ' The last pass keeps the color unchanged, so the table ends flat on anchor 15.
            If colorInd = 16 Then
                NewColorR = LastColorR
                NewColorG = LastColorG
                NewColorB = LastColorB
            End If
            TwoColors_FunContr()
            StartByte = PosIndPal_Contr(colorInd)
            LastStepIndex = colorInd
        Next
        For colorInd = 0 To 255
        Next ' CROSS TABLE
    End Sub
    ''' <summary>
    ''' Each channel steps from LastColor toward NewColor by difference / stepN per entry, clamped
    ''' to 0..255 so the Byte conversion cannot overflow. Equal colors fill flat. From 200 to 100
    ''' with stepN 16 the step is 6.25, giving 200, 194, 188 after rounding. A stepN of zero makes
    ''' the step infinite, so after the first entry the channel sits at 0 or 255.
    ''' </summary>
    Public Sub TwoColors_FunContr()
        Dim Color As Byte, ColorBr As Single, differ As Int16, increm As Single, ColN As Int16
        If LastColorR > NewColorR Then
            differ = LastColorR - NewColorR
            increm = differ / stepN
            ColorBr = LastColorR
            For ColN = StartByte To EndByte
                Color = ColorBr
                R_ArrayRes(ColN) = Color
                If ColorBr - increm < 0 Then ColorBr = 0 Else ColorBr = ColorBr - increm

            Next
        End If
        If LastColorR < NewColorR Then
            differ = NewColorR - LastColorR
            increm = differ / stepN
            ColorBr = LastColorR
            For ColN = StartByte To EndByte
                Color = ColorBr
                R_ArrayRes(ColN) = Color
                If ColorBr + increm > 255 Then ColorBr = 255 Else ColorBr = ColorBr + increm
            Next
        End If
        If LastColorR = NewColorR Then
            For ColN = StartByte To EndByte
                Color = LastColorR
                R_ArrayRes(ColN) = Color
            Next
        End If
        If LastColorG > NewColorG Then
            differ = LastColorG - NewColorG
            increm = differ / stepN
            ColorBr = LastColorG
            For ColN = StartByte To EndByte
                Color = ColorBr
                G_ArrayRes(ColN) = Color
                If ColorBr - increm < 0 Then ColorBr = 0 Else ColorBr = ColorBr - increm
            Next
        End If
        If LastColorG < NewColorG Then
            differ = NewColorG - LastColorG
            increm = differ / stepN
            ColorBr = LastColorG
            For ColN = StartByte To EndByte
                Color = ColorBr
                G_ArrayRes(ColN) = Color
                If ColorBr + increm > 255 Then ColorBr = 255 Else ColorBr = ColorBr + increm
            Next
        End If
        If LastColorG = NewColorG Then
            For ColN = StartByte To EndByte
                Color = LastColorG
                G_ArrayRes(ColN) = Color
            Next
        End If
        If LastColorB > NewColorB Then
            differ = LastColorB - NewColorB
            increm = differ / stepN
            ColorBr = LastColorB
            For ColN = StartByte To EndByte
                Color = ColorBr
                B_ArrayRes(ColN) = Color
                If ColorBr - increm < 0 Then ColorBr = 0 Else ColorBr = ColorBr - increm
            Next
        End If
        If LastColorB < NewColorB Then
            differ = NewColorB - LastColorB
            increm = differ / stepN
            ColorBr = LastColorB
            For ColN = StartByte To EndByte
                Color = ColorBr
                B_ArrayRes(ColN) = Color
                If ColorBr + increm > 255 Then ColorBr = 255 Else ColorBr = ColorBr + increm
            Next
        End If
        If LastColorB = NewColorB Then
            For ColN = StartByte To EndByte
                Color = LastColorB
                B_ArrayRes(ColN) = Color
            Next
        End If
    End Sub
End Module

''' <summary>
''' Holds bitmap defaults of 256 by 50 pixels in 8-bit indexed format, plus a second set of
''' 256-entry channel tables.
''' </summary>
Module CotrastVar
    Public Bred_bmp As Long = 256 'bmp width
    Public Height_bmp As Long = 50
    Public format_Pix As System.Drawing.Imaging.PixelFormat = PixelFormat.Format8bppIndexed
    Public R_ArrayResC(255) As Byte, g_ArrayResC(255) As Byte, B_ArrayResC(255) As Byte
End Module
