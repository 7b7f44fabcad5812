' Lets a user mark a position along each of a set of straight transects on every image of a
' survey, and can propose positions automatically from the colour profile along a transect.
' Opening a setup file loads the resolution, the counts and the transect endpoints, then the
' companion csv of positions. SaveCSV writes that csv back in the same layout when the user saves,
' before another survey is opened, and when the form closes. The current image fno and the current
' transect pno are shared fields: navigation handlers change them, the combo handlers load the
' image or recentre the view, and Draw paints a zoomed view centred on (Cx, Cy). Findbestpoint
' samples the loaded pixel buffer along one transect and leaves its results in dwlpos and wlpos,
' which Draw and AutoRec read.
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.Drawing.Drawing2D

Public Class 交互识别
    ''' <summary>
    ''' Full path of the setup file chosen in OpenCSV; Out_Click appends data.csv to it to name the
    ''' profile export.
    ''' </summary>
    Dim CSVfilename As String
    ''' <summary>
    ''' Pathname is the setup file's folder with its trailing separator, and it also serves as the
    ''' loaded flag: while it is empty several handlers exit and nothing is saved. dataname is the
    ''' companion positions csv.
    ''' </summary>
    Dim Pathname, dataname As String
    ''' <summary>
    ''' Samples per image pixel along a transect: stored positions and Findbestpoint's sample
    ''' indices are pixel distances multiplied by this value, and Draw divides by it to place
    ''' markers.
    ''' </summary>
    Dim resolution As Single
    ''' <summary>
    ''' Image and transect counts from the setup file; every per-image and per-transect array is
    ''' indexed from 1 up to these values.
    ''' </summary>
    Dim fsum, psum As Integer
    ''' <summary>
    ''' Current image and transect, both 1-based; nearly every handler reads them, and they must
    ''' stay within 1..fsum and 1..psum.
    ''' </summary>
    Dim fno, pno As Integer
    ''' <summary>
    ''' Start and end image coordinates of each transect, indexed 1..psum; a position is measured
    ''' from the start point towards the end point.
    ''' </summary>
    Dim Sx() As Single, Sy() As Single, Ex() As Single, Ey() As Single
    Dim Traname() As String
    ''' <summary>
    ''' Coral suggestion from the last Findbestpoint call, as a sample index along the transect it
    ''' scanned.
    ''' </summary>
    Dim wlpos As Integer
    ''' <summary>
    ''' Cyan suggestion from the last Findbestpoint call, also a sample index; AutoRec stores it
    ''' directly for transects whose name starts with D.
    ''' </summary>
    Dim dwlpos As Integer
    Dim imagenames() As String
    Dim filename As String
    ''' <summary>
    ''' Positions(f, p) is the mark on image f for transect p, as pixel distance times resolution,
    ''' and negative when it lies before the start point. The value has meaning only where PosOK(f,
    ''' p) is True.
    ''' </summary>
    Dim Positions(,) As Single
    Dim PosOK(,) As Boolean
    ''' <summary>
    ''' True while OpenCSV fills the arrays and controls; Draw returns at once while it is set, so
    ''' events raised by those updates do not paint half-loaded state.
    ''' </summary>
    Dim initing As Boolean
    ''' <summary>
    ''' Image pixel shown at the centre of the view, set to the midpoint of the current transect
    ''' whenever the transect changes.
    ''' </summary>
    Dim Cx, Cy As Integer
    ''' <summary>
    ''' Zoom factor in screen pixels per image pixel, kept within 1..30 by the loader and the zoom
    ''' buttons.
    ''' </summary>
    Dim ratio As Single
    ''' <summary>
    ''' Shared scratch pixel coordinates that Findbestpoint and Out_Click overwrite for each sample
    ''' they read.
    ''' </summary>
    Dim x As Integer
    Dim y As Integer
    ''' <summary>
    ''' Transect length: in image pixels when transect navigation sets it, and in samples (times
    ''' resolution, capped at 8999) when Findbestpoint or Out_Click sets it. Each of these
    ''' recomputes it before use.
    ''' </summary>
    Dim dist As Single
    ''' <summary>
    ''' Off-screen bitmap shown in P2, with G drawing into it. Both are created only when a survey
    ''' is opened, so Draw must not run before that.
    ''' </summary>
    Dim BBitmap As Bitmap
    Dim G As Graphics
    ''' <summary>
    ''' Size of the view bitmap in screen pixels, fixed when a survey is opened.
    ''' </summary>
    Dim Bw As Integer
    Dim Bh As Integer

    ''' <summary>
    ''' Opens a setup file and its positions csv, resets the view to image 1 and transect 1, and
    ''' draws it. A survey that is already open is saved first so its marks are kept.
    ''' </summary>
    Private Sub OpenCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenCSV.Click
        initing = True
        Dim n As Integer
        If Pathname <> "" Then
            SaveCSV()
        End If
        Try

            If OpenCSVDialog.ShowDialog() <> DialogResult.Cancel Then
                CSVfilename = OpenCSVDialog.FileName
                Pathname = OpenCSVDialog.SafeFileName
                ' Pathname becomes the folder part: SafeFileName is found inside the full path and
                ' everything before it is kept. For data\run.txt, run.txt starts at character 6,
                ' so Pathname is data\.
                n = InStr(CSVfilename, Pathname)
                Pathname = Mid(CSVfilename, 1, n - 1)

                n = Len(CSVfilename) - 3
                dataname = Mid(CSVfilename, 1, n) & "csv"

                Dim sarray(100) As String
                Dim Line As String
                ' Setup layout: the second cell of the first three rows holds resolution, transect
                ' count and image count. One header row follows, then one row per transect with
                ' name, Sx, Sy, Ex and Ey.
                Using SR As New IO.StreamReader(CSVfilename, System.Text.Encoding.GetEncoding("gb2312"))
                    Line = SR.ReadLine
                    sarray = Split(Line, ",")
                    resolution = Val(sarray(1))

                    Line = SR.ReadLine
                    sarray = Split(Line, ",")
                    psum = Val(sarray(1))

                    Line = SR.ReadLine
                    sarray = Split(Line, ",")
                    fsum = Val(sarray(1))

                    ' Arrays are sized one past the counts because every loop starts at 1, which
                    ' leaves index 0 unused.
                    ReDim Sx(psum + 1)
                    ReDim Sy(psum + 1)
                    ReDim Ex(psum + 1)
                    ReDim Ey(psum + 1)
                    ReDim Traname(psum + 1)
                    ReDim imagenames(fsum + 1)
                    ReDim Positions(fsum + 1, psum + 1)
                    ReDim PosOK(fsum + 1, psum + 1)

                    'Read Transects name
                    SR.ReadLine()
                    Dim p As Integer
                    ' Items are added in transect order, so TransectCombo.SelectedIndex + 1 later
                    ' gives the transect number.
                    TransectCombo.Items.Clear()
                    For p = 1 To psum
                        Line = SR.ReadLine
                        sarray = Split(Line, ",")
                        Traname(p) = sarray(0)
                        TransectCombo.Items.Add(Traname(p))
                        Sx(p) = Val(sarray(1))
                        Sy(p) = Val(sarray(2))
                        Ex(p) = Val(sarray(3))
                        Ey(p) = Val(sarray(4))
                    Next p
                End Using

                'Read Position & imagenames
                ' The companion csv must hold a header row, then fsum rows of number, image name
                ' and one cell per transect. An empty cell means no position. A short row throws
                ' and lands in the Catch below.
                Using SR2 As New IO.StreamReader(dataname, System.Text.Encoding.GetEncoding("gb2312"))
                    Line = SR2.ReadLine()
                    sarray = Split(Line, ",")

                    For fno = 1 To fsum
                        Line = SR2.ReadLine()
                        sarray = Split(Line, ",")
                        ' Column 0, the image number, is ignored and images are taken in row
                        ' order. Column 1 is the image file name relative to Pathname.
                        imagenames(fno) = Trim(sarray(1))
                        For pno = 1 To psum
                            If sarray(1 + pno) = "" Then
                                PosOK(fno, pno) = False
                                Positions(fno, pno) = 0
                            Else
                                PosOK(fno, pno) = True
                                Positions(fno, pno) = Val(sarray(1 + pno))
                            End If
                        Next
                    Next
                    ' The row after the images holds the saved zoom in its second cell, as SaveCSV
                    ' writes it.
                    Line = SR2.ReadLine
                    sarray = Split(Line, ",")
                    If UBound(sarray) >= 1 Then
                        ratio = Val(sarray(1))
                    End If
                    ' A zoom outside 1..30, such as 0 from an empty or non-numeric cell, falls
                    ' back to 10.
                    If ratio < 1 Or ratio > 30 Then
                        ratio = 10
                    End If
                End Using

                fno = 1
                pno = 1

                Ra.Text = ratio.ToString()

                ' The view takes the form size minus 150 pixels of width and 50 of height. Bw and
                ' Bh are read from it and fix the bitmap size until the next open.
                P2.Width = Me.Width - 150
                P2.Height = Me.Height - 50
                Bw = P2.Width
                Bh = P2.Height
                BBitmap = New Bitmap(Bw, Bh)
                P2.Image = BBitmap
                G = Graphics.FromImage(BBitmap)
                ' G's interpolation mode decides how DrawImage scales the image by ratio in Draw,
                ' and Chazhi lets the user switch it.
                G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                Chazhi.Items.Clear()
                Chazhi.Items.Add("NearestNeighbor")
                Chazhi.Items.Add("Bilinear")
                Chazhi.Items.Add("Bicubic")
                Filecombo.Items.Clear()
                Dim i As Integer
                For i = 1 To fsum
                    Filecombo.Items.Add(i)
                Next

                ' initing is still True here, so any Draw reached through events raised by these
                ' assignments returns at once. The single Draw below paints only after all state
                ' is set.
                Filecombo.Text = fno
                TransectCombo.Text = 1
                TransectCombo.Text = Traname(1)
                Chazhi.Text = "NearestNeighbor"
                Panel1.Visible = True
                initing = False
                Draw()
            End If
        Catch exc As Exception
            ' Cleared so that Save, closing and the next open do not write over the csv of a
            ' survey that failed to load, and its half-loaded panel is hidden as at the start.
            Pathname = ""
            Panel1.Visible = False
            MsgBox(exc.Message)
        Finally
            ' A cancelled or failed open draws again, as a finished one does.
            initing = False
        End Try
    End Sub

    ''' <summary>
    ''' Marks the current transect at its point nearest the click. The click is mapped back to image
    ''' coordinates, projected perpendicularly onto the transect's line, and stored as a signed
    ''' distance from the start point.
    ''' </summary>
    Private Sub P2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles P2.MouseDown
        If Pathname = "" Then Exit Sub
        Dim newx, newy, p1dist, p2dist, p12dist As Single
        Dim Rx, Ry As Integer
        ' Rx and Ry are the view's half-width and half-height in image pixels, rounded to integers
        ' the same way Draw rounds them, so this mapping inverts Draw's. With Bw 800 and ratio 10,
        ' Rx is 40 and a click at X 400 maps to tmpx = Cx.
        Rx = Bw / ratio / 2
        Ry = Bh / ratio / 2
        Dim tmpx, tmpy As Single
        tmpx = (e.X - Rx * ratio) / ratio + Cx
        tmpy = (e.Y - Ry * ratio) / ratio + Cy
        ' Vertical and horizontal transects are handled separately: for them, the slope k1 would
        ' divide by zero, or k2 = -1/k1 would.
        If Sx(pno) = Ex(pno) Then
            newx = Sx(pno)
            newy = tmpy
        ElseIf Sy(pno) = Ey(pno) Then
            newx = tmpx
            newy = Sy(pno)
        Else
            Dim k1, k2 As Single
            k1 = (Ey(pno) - Sy(pno)) / (Ex(pno) - Sx(pno))
            k2 = -1 / k1
            ' Intersection of the transect line y = Sy + k1(x - Sx) with the perpendicular through
            ' the click, y = tmpy + k2(x - tmpx), solved for x.
            newx = (Sy(pno) - tmpy - (k1 * Sx(pno) - k2 * tmpx)) / (k2 - k1)
            newy = k1 * (newx - Sx(pno)) + Sy(pno)
        End If
        p1dist = Sqrt((Sx(pno) - newx) * (Sx(pno) - newx) + (Sy(pno) - newy) * (Sy(pno) - newy))
        p2dist = Sqrt((Ex(pno) - newx) * (Ex(pno) - newx) + (Ey(pno) - newy) * (Ey(pno) - newy))
        p12dist = Sqrt((Sx(pno) - Ex(pno)) * (Sx(pno) - Ex(pno)) + (Sy(pno) - Ey(pno)) * (Sy(pno) - Ey(pno)))
        ' A foot beyond the start point is farther from the end than the whole transect length and
        ' nearer the start, so its distance is made negative. With S (0,0) and E (10,0), a foot at
        ' (-3,0) gives -3, while a foot at (13,0) stays 13.
        If p2dist > p12dist And p1dist < p2dist Then
            p1dist = p1dist * -1
        End If
        ' Stored in samples (pixel distance times resolution), the unit that Findbestpoint and
        ' Draw use.
        Positions(fno, pno) = p1dist * resolution
        PosOK(fno, pno) = True
        Draw()
    End Sub

    ''' <summary>
    ''' Next image, wrapping from the last back to the first. Only fno and the combo text change
    ''' here; loading the image and drawing it are done in Filecombo_SelectedIndexChanged.
    ''' </summary>
    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        fno = fno + 1
        If fno > fsum Then
            fno = 1
        End If
        Filecombo.Text = fno
    End Sub

    ''' <summary>
    ''' Previous image, wrapping from the first to the last; the Z key clamps at the first image
    ''' instead.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        fno = fno - 1
        If fno < 1 Then
            fno = fsum
        End If
        Filecombo.Text = fno
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        deletepoint()
    End Sub

    ''' <summary>
    ''' Clears the mark for the current image and transect; SaveCSV then writes an empty cell for
    ''' it.
    ''' </summary>
    Private Sub deletepoint()
        Positions(fno, pno) = 0
        PosOK(fno, pno) = False
        Draw()
    End Sub

    ''' <summary>
    ''' Previous transect, clamped at 1, recentred on its midpoint. This handler does not call Draw
    ''' itself.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        pno = pno - 1
        If pno < 1 Then
            pno = 1
        End If
        TransectCombo.Text = Traname(pno)
        Cx = (Sx(pno) + Ex(pno)) / 2
        Cy = (Sy(pno) + Ey(pno)) / 2
        dist = Sqrt((Sx(pno) - Ex(pno)) * (Sx(pno) - Ex(pno)) + (Sy(pno) - Ey(pno)) * (Sy(pno) - Ey(pno)))
    End Sub

    ''' <summary>
    ''' Next transect, clamped at psum; otherwise the same as Button8_Click.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        pno = pno + 1
        If pno > psum Then
            pno = psum
        End If
        TransectCombo.Text = Traname(pno)
        Cx = (Sx(pno) + Ex(pno)) / 2
        Cy = (Sy(pno) + Ey(pno)) / 2
        dist = Sqrt((Sx(pno) - Ex(pno)) * (Sx(pno) - Ex(pno)) + (Sy(pno) - Ey(pno)) * (Sy(pno) - Ey(pno)))
    End Sub

    ''' <summary>
    ''' Draws every transect in red on a copy of 读写图像.YBitmap and saves the copy as Transects.png in
    ''' the survey folder; the displayed image is not changed.
    ''' </summary>
    Private Sub B剖面线_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B剖面线.Click
        Dim TCX As New Bitmap(读写图像.YBitmap)
        Dim Tpen As New Pen(Color.Red)
        Tpen.Width = 1
        Dim p As Integer
        For p = 1 To psum
            Dim tg As Graphics
            tg = Graphics.FromImage(TCX)
            tg.DrawLine(Tpen, Sx(p), Sy(p), Ex(p), Ey(p))
            tg.Dispose()
        Next
        TCX.Save(Pathname & "Transects.png", Imaging.ImageFormat.Png)
        TCX.Dispose()
        Tpen.Dispose()
        MsgBox("Transects.png has been created and saved.")
    End Sub

    ''' <summary>
    ''' Zoom in one step, capped at 30; Draw rebuilds the view around the same centre.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ratio = ratio + 1
        If ratio >= 30 Then
            ratio = 30
        End If
        Ra.Text = ratio
        Draw()
    End Sub

    ''' <summary>
    ''' Zoom out one step, with 1 as the floor.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        ratio = ratio - 1
        If ratio <= 1 Then
            ratio = 1
        End If
        Ra.Text = ratio
        Draw()
    End Sub

    ''' <summary>
    ''' Writes the companion csv in the layout OpenCSV reads: a header row of transect names, one
    ''' row per image with number, name and one cell per transect, then the Ratio row. Unmarked
    ''' cells stay empty so they load back as PosOK False, and the whole file is rewritten each
    ''' time.
    ''' </summary>
    Private Sub SaveCSV()
        Try
            Dim strNewData As String
            Dim sw As New StreamWriter(dataname, False, System.Text.Encoding.GetEncoding("gb2312"))
            Dim p, f As Integer
            strNewData = "Image no,Image name"
            For p = 1 To psum
                strNewData = strNewData & "," & Traname(p)
            Next
            sw.WriteLine(strNewData)
            For f = 1 To fsum
                strNewData = f & "," & imagenames(f)
                For p = 1 To psum
                    If PosOK(f, p) = False Then
                        strNewData = strNewData & ","
                    Else
                        strNewData = strNewData & "," & Positions(f, p)
                    End If
                Next
                sw.WriteLine(strNewData)
            Next
            strNewData = "Ratio" & "," & ratio
            sw.WriteLine(strNewData)
            sw.Close()
        Catch exc As Exception
            MsgBox(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' KeyPreview is set on the form, so these letters work whichever control has focus, once a
    ''' survey is open.
    ''' </summary>
    Private Sub 交互识别_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Pathname = "" Then Exit Sub
        If e.KeyCode = Keys.Q Then
            deletepoint()
        End If
        If e.KeyCode = Keys.Z Then
            fno = fno - 1
            If fno < 1 Then
                fno = 1
            End If
            Filecombo.Text = fno
        End If
        If e.KeyCode = Keys.X Then
            fno = fno + 1
            If fno > fsum Then
                fno = fsum
            End If
            Filecombo.Text = fno
        End If
        If e.KeyCode = Keys.A Then
            pno = pno - 1
            If pno < 1 Then
                pno = 1
            End If
            TransectCombo.Text = Traname(pno)
        End If
        If e.KeyCode = Keys.S Then
            pno = pno + 1
            If pno > psum Then
                pno = psum
            End If
            TransectCombo.Text = Traname(pno)
        End If
    End Sub

    ''' <summary>
    ''' Loads the image whose number is in Filecombo and redraws. Text that is not a number in
    ''' 1..fsum leaves fno unchanged, and that image is loaded again.
    ''' </summary>
    Private Sub Filecombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filecombo.SelectedIndexChanged
        Dim tmp As Integer
        tmp = Val(Filecombo.Text)
        If tmp >= 1 And tmp <= fsum Then
            fno = tmp
        End If
        ' The image path is the survey folder plus the name from the companion csv. The two 读写图像
        ' calls that follow receive it before Draw, which shows 读写图像.YBitmap and, through
        ' Findbestpoint, samples 读写图像.bmpdata.
        filename = Pathname & imagenames(fno)
        Me.Text = "CASPRS " & filename
        读写图像.读入图像(filename)
        读写图像.ReadBitmap(读写图像.YBitmap, 读写图像.bmpdata)
        Draw()
        Button31.Focus()
    End Sub

    Private Sub TransectCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransectCombo.SelectedIndexChanged
        Dim tmp As Integer
        ' SelectedIndex is 0-based while transects are 1-based; with no selection it is -1, which
        ' gives 0 and leaves pno unchanged. The view then recentres on the transect midpoint at
        ' the current zoom.
        tmp = TransectCombo.SelectedIndex + 1
        If tmp >= 1 And tmp <= psum Then
            pno = tmp
        End If
        Cx = (Sx(pno) + Ex(pno)) / 2
        Cy = (Sy(pno) + Ey(pno)) / 2
        dist = Sqrt((Sx(pno) - Ex(pno)) * (Sx(pno) - Ex(pno)) + (Sy(pno) - Ey(pno)) * (Sy(pno) - Ey(pno)))
        Draw()
        Button31.Focus()
    End Sub

    ''' <summary>
    ''' Proposes marks, image by image, for every transect that has no mark on any image, then
    ''' saves. A transect with even one manual mark is skipped entirely, and existing marks are
    ''' never overwritten.
    ''' </summary>
    Private Sub AutoRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoRec.Click
        Dim Autopoint(psum) As Integer
        Dim p, f As Integer
        For p = 1 To psum
            f = 1
            ' Autopoint(p) becomes 1 only when this scan runs past fsum, meaning no image has a
            ' mark on transect p.
            Do While f <= fsum And (PosOK(f, p) = False)
                f = f + 1
            Loop
            If f <= fsum Then
                Autopoint(p) = 0
            Else
                Autopoint(p) = 1
            End If
        Next
        For f = 1 To fsum
            filename = Pathname & imagenames(f)
            读写图像.读入图像(filename)
            读写图像.ReadBitmap(读写图像.YBitmap, 读写图像.bmpdata)
            AutoRec.Text = f.ToString()
            For p = 1 To psum
                If PosOK(f, p) = False And Autopoint(p) = 1 Then
                    Dim tmpmg As Single
                    Dim tmpwlpos As Integer
                    ' Findbestpoint reports its positions through the fields dwlpos and wlpos;
                    ' only maxgrad is used from its ByRef results. Transects whose name starts
                    ' with D take the cyan point in every case, while the others take the coral
                    ' point only when the hue step exceeds 5.
                    Findbestpoint(p, tmpmg, tmpwlpos)
                    If Mid(Traname(p), 1, 1) = "D" Then
                        Positions(f, p) = dwlpos
                        PosOK(f, p) = True
                    ElseIf tmpmg > 5 Then
                        Positions(f, p) = wlpos
                        PosOK(f, p) = True
                    End If
                End If
            Next
        Next
        AutoRec.Text = "Auto Rec"
        SaveCSV()
        ' Reloads the image that was on screen, because the loop left the last image loaded.
        filename = Pathname & imagenames(fno)
        读写图像.读入图像(filename)
        读写图像.ReadBitmap(读写图像.YBitmap, 读写图像.bmpdata)
        Draw()
        MsgBox("Auto recognization has been fulfilled.")
    End Sub

    ''' <summary>
    ''' Finds two candidate points along transect Apno in the loaded image. It samples colour at
    ''' each step and finds the brightest stretch and the darkest stretch after it. dwlpos goes
    ''' where brightness first falls a tenth of the way from the bright level to the dark one, and
    ''' wlpos goes near the strongest hue rise between them. The shared fields dist, x and y are
    ''' overwritten.
    ''' </summary>
    Public Sub Findbestpoint(ByVal Apno As Integer, ByRef maxgrad As Single, ByRef curpos As Integer)
        ' Buffers hold one entry per sample index, which limits a transect to 9000 samples; for
        ' that reason dist is capped at 8999 below.
        Dim avals(9000) As Single
        Dim valsr(9000) As Single
        Dim valsg(9000) As Single
        Dim valsb(9000) As Single
        Dim hues(9000) As Single
        Dim grads(9000) As Single
        Dim maxa As Single
        Dim w0 As Integer
        Dim w1 As Integer
        Dim firstpos As Integer
        Dim lastpos As Integer
        Dim minpos As Integer
        Dim maxpos As Integer
        Dim Dsum As Single
        Dim Ssum As Single
        Dim Si, Di As Integer
        Dim S, V As Single

        Dim g00, g01, g10, g11 As Single
        Dim r00, r01, r10, r11 As Single
        Dim b00, b01, b10, b11 As Single
        Dim r0, g0, b0, r1, g1, b1 As Single

        ' dist counts samples: pixel length times resolution. Sample w lies at fraction w/dist
        ' from start to end, so its index equals the stored position unit. For a 50-pixel transect
        ' at resolution 2, dist is 100 and sample 30 lies 15 pixels along.
        dist = Sqrt((Sx(Apno) - Ex(Apno)) * (Sx(Apno) - Ex(Apno)) + (Sy(Apno) - Ey(Apno)) * (Sy(Apno) - Ey(Apno))) * resolution
        If dist > 8999 Then
            dist = 8999
        End If
        firstpos = 1
        lastpos = dist - 1
        ' Samples 1 to dist-1 are read, and entries 0 and dist stay 0. Each read also takes the
        ' pixel to the right and the pixel below, so those must lie inside bmpdata.
        For w0 = lastpos To firstpos Step -1
            Dim tmpx, tmpy As Single
            tmpx = Sx(Apno) + w0 / dist * (Ex(Apno) - Sx(Apno))
            tmpy = Sy(Apno) + w0 / dist * (Ey(Apno) - Sy(Apno))
            x = Int(tmpx)
            y = Int(tmpy)
            ' bmpdata holds 3 bytes per pixel with rows stride bytes apart; offset 2 is read as
            ' red, 1 as green and 0 as blue.
            r00 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
            g00 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
            b00 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)

            x = Int(tmpx) + 1
            y = Int(tmpy)
            r01 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
            g01 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
            b01 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)

            x = Int(tmpx)
            y = Int(tmpy) + 1
            r10 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
            g10 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
            b10 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)

            x = Int(tmpx) + 1
            y = Int(tmpy) + 1
            r11 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
            g11 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
            b11 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)

            ' Bilinear blend per channel: r0, g0 and b0 blend the top row and r1, g1 and b1 the
            ' bottom row. Each pair is then blended by the vertical fraction.
            x = Int(tmpx)
            y = Int(tmpy)
            r0 = r00 + (r01 - r00) * (tmpx - x)
            g0 = g00 + (g01 - g00) * (tmpx - x)
            b0 = b00 + (b01 - b00) * (tmpx - x)
            r1 = r10 + (r11 - r10) * (tmpx - x)
            g1 = g10 + (g11 - g10) * (tmpx - x)
            b1 = b10 + (b11 - b10) * (tmpx - x)
            valsr(w0) = r0 + (r1 - r0) * (tmpy - y)
            valsg(w0) = g0 + (g1 - g0) * (tmpy - y)
            valsb(w0) = b0 + (b1 - b0) * (tmpy - y)

            avals(w0) = (valsr(w0) + valsg(w0) + valsb(w0)) / 3
            ' Only the hue is kept; S and V are overwritten and unused.
            Call hsv(valsr(w0), valsg(w0), valsb(w0), hues(w0), S, V)
        Next
        ' Brightest 3-sample window: curpos ends at its centre and maxa at its sum. The seed is
        ' the single sample avals(1), compared against three-sample sums.
        curpos = 1
        maxa = avals(1)
        For w0 = firstpos + 1 To lastpos - 1
            If maxa < (avals(w0 - 1) + avals(w0) + avals(w0 + 1)) Then
                curpos = w0
                maxa = avals(w0 - 1) + avals(w0) + avals(w0 + 1)
            End If
        Next

        ' minpos holds the brightest window found above. The search for the darkest window starts
        ' after it, so maxpos is never before minpos.
        minpos = curpos
        curpos = minpos
        Dim currentmax As Single
        currentmax = maxa
        For w0 = minpos + 1 To lastpos - 1
            If currentmax > (avals(w0 - 1) + avals(w0) + avals(w0 + 1)) Then
                curpos = w0
                currentmax = avals(w0 - 1) + avals(w0) + avals(w0 + 1)
            End If
        Next
        maxpos = curpos

        ' dwlpos is the first window centre after minpos whose sum is at or below 90% of the
        ' bright sum plus 10% of the dark sum, stopping at maxpos. With maxa 600 and currentmax
        ' 150 the threshold is 555.
        curpos = minpos + 1
        Do While curpos < maxpos And avals(curpos - 1) + avals(curpos) + avals(curpos + 1) > maxa * 0.9 + currentmax * 0.1
            curpos = curpos + 1
        Loop
        dwlpos = curpos

        ' grads(w0) is the mean hue of up to five samples after w0 minus the mean of up to five
        ' before. Only hues strictly between 5 and 180 on the 0..255 scale count, and -100 marks a
        ' side with no such hue. Entries outside minpos+5..maxpos-5 stay 0.
        For w0 = minpos + 5 To maxpos - 5
            Dsum = 0
            Ssum = 0
            Si = 0
            Di = 0
            For w1 = 1 To 5
                If hues(w0 - w1) < 180 And hues(w0 - w1) > 5 Then
                    Ssum = Ssum + hues(w0 - w1)
                    Si = Si + 1
                End If
                If hues(w0 + w1) < 180 And hues(w0 + w1) > 5 Then
                    Dsum = Dsum + hues(w0 + w1)
                    Di = Di + 1
                End If
            Next w1
            ' Example: before-hues 20, 20, 200, 30, 30 average 25 over four (200 is ignored),
            ' after-hues of 60 five times average 60, so grads is 35.
            If Si > 0 And Di > 0 Then
                Ssum = Ssum / Si
                Dsum = Dsum / Di
                grads(w0) = Dsum - Ssum
            Else
                grads(w0) = -100
            End If
        Next w0

        ' curmax starts at dwlpos so that wlpos stays at dwlpos when no later grads is larger.
        curpos = dwlpos
        Dim curmax As Integer
        curmax = curpos
        ' maxgrad is the largest of grads from dwlpos up to maxpos-1. wlpos is the first position
        ' from dwlpos where grads reaches half of it, or curmax if none does earlier.
        maxgrad = grads(curpos)
        Do While curpos < maxpos
            If maxgrad < grads(curpos) Then
                maxgrad = grads(curpos)
                curmax = curpos
            End If
            curpos = curpos + 1
        Loop
        curpos = dwlpos
        Do While (curpos < curmax And grads(curpos) < maxgrad / 2)
            curpos = curpos + 1
        Loop
        wlpos = curpos
    End Sub

    ''' <summary>
    ''' Converts a colour to hue, saturation and value, with h and s scaled to 0..255. The Single
    ''' channels passed in are rounded to Integer on the call. Pure red gives h 0, pure green is 120
    ''' degrees and gives 85, and pure blue is 240 degrees and gives 170.
    ''' </summary>
    Private Sub hsv(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer, ByRef h As Single, ByRef s As Single, ByRef v As Single)
        Dim max, min As Integer

        max = Math.Max(Math.Max(R, G), B)
        min = Math.Min(Math.Min(R, G), B)

        v = max

        If max = 0 Then
            s = 0
        Else
            s = (max - min) / max * 255
        End If

        ' Grey has no hue and would divide by zero below, so h is 0, which Findbestpoint's filter
        ' excludes because it keeps only hues above 5.
        If max = min Then
            h = 0
        Else
            ' When channels tie for max, the later branch wins; R = G = 200, B = 0 gives 1 from
            ' either branch, so yellow is 60 degrees in both cases.
            If R = max Then
                h = (G - B) / (max - min)
            End If
            If G = max Then
                h = 2 + (B - R) / (max - min)
            End If
            If B = max Then
                h = 4 + (R - G) / (max - min)
            End If

            h = h * 60

            ' A red-dominant colour with B above G gives a negative sector, which is wrapped into
            ' 0..360 before scaling.
            If h < 0 Then
                h = h + 360
            End If

            h = h / 360 * 255

        End If

    End Sub

    ''' <summary>
    ''' Repaints the view: the part of the loaded image around (Cx, Cy) scaled by ratio, the current
    ''' transect in blue, a cross for each marked transect on this image, and Findbestpoint's
    ''' suggestion for the current transect. Because it calls Findbestpoint every time, each redraw
    ''' rescans the current transect.
    ''' </summary>
    Sub Draw()
        If initing Then
            Exit Sub
        End If
        G.Clear(Color.White)
        Dim Rx, Ry As Integer
        Rx = Bw / ratio / 2
        Ry = Bh / ratio / 2
        ' The source is a 2Rx by 2Ry block of image pixels centred on (Cx, Cy), and the
        ' destination is that block times ratio from the bitmap's top-left. With Bw 800, Bh 600
        ' and ratio 10, an 80 by 60 block fills 800 by 600.
        G.DrawImage(读写图像.YBitmap, New Rectangle(0, 0, Rx * ratio * 2, Ry * ratio * 2), New Rectangle(Cx - Rx, Cy - Ry, Rx * 2, Ry * 2), GraphicsUnit.Pixel)
        Dim Lx1, Lx2, Ly1, Ly2 As Integer
        ' Image coordinates map to view coordinates as Rx*ratio + (u - Cx)*ratio, the inverse of
        ' P2_MouseDown's mapping.
        Lx1 = Rx * ratio + (Sx(pno) - Cx) * ratio
        Lx2 = Rx * ratio + (Ex(pno) - Cx) * ratio
        Ly1 = Ry * ratio + (Sy(pno) - Cy) * ratio
        Ly2 = Ry * ratio + (Ey(pno) - Cy) * ratio
        Dim mypen As Pen
        mypen = New Pen(Color.Blue)
        mypen.Width = 1
        G.DrawLine(mypen, Lx1, Ly1, Lx2, Ly2)
        mypen = New Pen(Color.Red)
        mypen.Width = 1

        Rx = Bw / ratio / 2
        Ry = Bh / ratio / 2
        Dim p As Integer
        For p = 1 To psum
            If PosOK(fno, p) Then
                Dim tmppos As Single
                Dim mx, my As Single
                Dim curdist As Single
                ' The stored value is shown as is in TDist for the current transect, then divided
                ' by resolution to get pixels along the transect.
                tmppos = Positions(fno, p)
                If p = pno Then
                    TDist.Text = tmppos
                End If
                tmppos = tmppos / resolution
                curdist = Sqrt((Sx(p) - Ex(p)) * (Sx(p) - Ex(p)) + (Sy(p) - Ey(p)) * (Sy(p) - Ey(p)))
                mx = Sx(p) + tmppos / curdist * (Ex(p) - Sx(p))
                mx = Rx * ratio + (mx - Cx) * ratio
                my = Sy(p) + tmppos / curdist * (Ey(p) - Sy(p))
                my = Ry * ratio + (my - Cy) * ratio
                ' The current transect's mark is a larger red cross with arms of 30 pixels; the
                ' others are blue with arms of 20.
                If p = pno Then
                    mypen = New Pen(Color.Red)
                    G.DrawLine(mypen, mx, my - 30, mx, my + 30)
                    G.DrawLine(mypen, mx - 30, my, mx + 30, my)
                Else
                    mypen = New Pen(Color.Blue)
                    G.DrawLine(mypen, mx, my - 20, mx, my + 20)
                    G.DrawLine(mypen, mx - 20, my, mx + 20, my)
                End If
            Else
                If p = pno Then
                    TDist.Text = ""
                End If
            End If
        Next
        'Draw Max and wl Grad
        Dim tmpgrad As Single
        Dim tmpcurpos As Integer
        ' The marker positions are read from dwlpos and wlpos, which are in samples, and are
        ' converted to pixels as stored marks are. GRAD shows maxgrad only for transects not
        ' starting with D.
        Findbestpoint(pno, tmpgrad, tmpcurpos)
        If Mid(Traname(pno), 1, 1) = "D" Then
            Dim mx, my As Single
            Dim curdist As Single
            Dim tmppos As Single
            tmppos = dwlpos / resolution
            p = pno
            curdist = Sqrt((Sx(p) - Ex(p)) * (Sx(p) - Ex(p)) + (Sy(p) - Ey(p)) * (Sy(p) - Ey(p)))
            mx = Sx(p) + tmppos / curdist * (Ex(p) - Sx(p))
            mx = Rx * ratio + (mx - Cx) * ratio
            my = Sy(p) + tmppos / curdist * (Ey(p) - Sy(p))
            my = Ry * ratio + (my - Cy) * ratio
            mypen = New Pen(Color.Cyan)
            G.DrawLine(mypen, mx, my - 10, mx, my + 10)
            G.DrawLine(mypen, mx - 10, my, mx + 10, my)
        Else
            GRAD.Text = tmpgrad
            Dim mx, my As Single
            Dim curdist As Single
            Dim tmppos As Single
            tmppos = wlpos / resolution
            p = pno
            curdist = Sqrt((Sx(p) - Ex(p)) * (Sx(p) - Ex(p)) + (Sy(p) - Ey(p)) * (Sy(p) - Ey(p)))
            mx = Sx(p) + tmppos / curdist * (Ex(p) - Sx(p))
            mx = Rx * ratio + (mx - Cx) * ratio
            my = Sy(p) + tmppos / curdist * (Ey(p) - Sy(p))
            my = Ry * ratio + (my - Cy) * ratio
            mypen = New Pen(Color.Coral)
            G.DrawLine(mypen, mx, my - 10, mx, my + 10)
            G.DrawLine(mypen, mx - 10, my, mx + 10, my)
        End If
        ' Refresh makes P2 repaint from the bitmap it already shows, because drawing into that
        ' bitmap does not invalidate the control.
        P2.Refresh()
    End Sub

    ''' <summary>
    ''' Manual save, skipped while no survey is open.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If Pathname <> "" Then
            SaveCSV()
        End If
    End Sub

    ''' <summary>
    ''' For every marked position, exports the bilinearly sampled colour within 100 samples on
    ''' either side along its transect. The file name is the setup path with data.csv appended, so
    ''' run.txt writes run.txtdata.csv. Each row holds the image name and transect number, then red,
    ''' green and blue runs as three blocks separated by an empty column, matching the R, G and B
    ''' header blocks for offsets -100..100.
    ''' </summary>
    Private Sub Out_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Out.Click
        Dim p, f As Integer
        Dim rvals(9000), gvals(9000), bvals(9000) As Single
        Dim strdataline As String
        Dim strdatalinec As String
        Dim strdatalinel As String
        Dim w As Integer
        Dim x1, x2, x3 As Single
        Dim rx1, rx2, rx3 As Single
        Dim gx1, gx2, gx3 As Single
        Dim bx1, bx2, bx3 As Single
        Dim curRv, curRr, curGv, curGr, curBv, curBr As Single
        Dim sw As New StreamWriter(CSVfilename & "data.csv", False, System.Text.Encoding.GetEncoding("gb2312"))
        strdataline = "Filename" & "," & "Transect" & ","
        strdatalinec = "Filename" & "," & "Transect" & ","
        strdatalinel = "Filename" & "," & "Transect" & ","
        For w = -100 To 100
            strdataline = strdataline & "," & "R" & w
            strdatalinec = strdatalinec & "," & "G" & w
            strdatalinel = strdatalinel & "," & "B" & w
        Next
        sw.WriteLine(strdataline & "," & "," & strdatalinec & "," & "," & strdatalinel)
        For f = 1 To fsum
            filename = Pathname & imagenames(f)
            读写图像.读入图像(filename)
            读写图像.ReadBitmap(读写图像.YBitmap, 读写图像.bmpdata)
            Out.Text = f.ToString()
            For p = 1 To psum
                dist = Sqrt((Sx(p) - Ex(p)) * (Sx(p) - Ex(p)) + (Sy(p) - Ey(p)) * (Sy(p) - Ey(p))) * resolution
                If dist > 8999 Then
                    dist = 8999
                End If

                If PosOK(f, p) Then
                    Dim minposi, maxposi As Integer
                    ' The window is clipped to the transect: below 0 to 0, and past dist to
                    ' dist-1. Rows are written only when minposi stays above 0, so marks within
                    ' about 100 samples of the start, including negative ones, are left out. A
                    ' window cut at the far end holds fewer than 201 values per block.
                    minposi = Positions(f, p) - 100
                    If minposi < 0 Then
                        minposi = 0
                    End If
                    maxposi = Positions(f, p) + 100
                    If maxposi > dist Then
                        maxposi = dist - 1
                    End If

                    If minposi > 0 Then
                        strdataline = imagenames(f) & "," & p & ","
                        strdatalinec = imagenames(f) & "," & p & ","
                        strdatalinel = imagenames(f) & "," & p & ","
                        For w = minposi To maxposi
                            Dim tmpx, tmpy As Single
                            tmpx = Sx(p) + w / dist * (Ex(p) - Sx(p))
                            tmpy = Sy(p) + w / dist * (Ey(p) - Sy(p))
                            x = Int(tmpx)
                            y = Int(tmpy)
                            x1 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
                            x2 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
                            x3 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)
                            x = Int(tmpx) + 1
                            y = Int(tmpy)
                            rx1 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
                            rx2 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
                            rx3 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)
                            x = Int(tmpx)
                            y = Int(tmpy) + 1
                            gx1 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
                            gx2 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
                            gx3 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)
                            x = Int(tmpx) + 1
                            y = Int(tmpy) + 1
                            bx1 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 2)
                            bx2 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 1)
                            bx3 = 读写图像.bmpdata(y * 读写图像.stride + x * 3 + 0)
                            ' curRv, curRr and curGv blend red, green and blue along the top row,
                            ' and curGr, curBv and curBr along the bottom row. Each pair is then
                            ' blended vertically into rvals, gvals and bvals.
                            x = Int(tmpx)
                            y = Int(tmpy)
                            curRv = x1 + (rx1 - x1) * (tmpx - x)
                            curRr = x2 + (rx2 - x2) * (tmpx - x)
                            curGv = x3 + (rx3 - x3) * (tmpx - x)
                            curGr = gx1 + (bx1 - gx1) * (tmpx - x)
                            curBv = gx2 + (bx2 - gx2) * (tmpx - x)
                            curBr = gx3 + (bx3 - gx3) * (tmpx - x)

                            rvals(w) = curRv + (curGr - curRv) * (tmpy - y)
                            gvals(w) = curRr + (curBv - curRr) * (tmpy - y)
                            bvals(w) = curGv + (curBr - curGv) * (tmpy - y)
                            strdataline = strdataline & "," & rvals(w)
                            strdatalinec = strdatalinec & "," & gvals(w)
                            strdatalinel = strdatalinel & "," & bvals(w)
                        Next
                        sw.WriteLine(strdataline & "," & "," & strdatalinec & "," & "," & strdatalinel)
                    End If
                End If
            Next
        Next
        sw.Close()
        Out.Text = "Output"
    End Sub

    ''' <summary>
    ''' Changes how G scales the image in Draw; any other text leaves the mode unchanged.
    ''' </summary>
    Private Sub Chazhi_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chazhi.SelectedIndexChanged
        If Chazhi.Text = "NearestNeighbor" Then
            G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        End If
        If Chazhi.Text = "Bilinear" Then
            G.InterpolationMode = Drawing2D.InterpolationMode.Bilinear
        End If
        If Chazhi.Text = "Bicubic" Then
            G.InterpolationMode = Drawing2D.InterpolationMode.Bicubic
        End If
        Draw()
    End Sub

    ''' <summary>
    ''' For each transect, clears marks that lie more than three standard deviations from the mean
    ''' over its marked images, using the population form that divides by the count. Marks are only
    ''' flagged off here, not redrawn or saved; SaveCSV later writes them as empty cells.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim p, f As Integer
        For p = 1 To psum
            Dim fsum1 As Integer
            Dim total As Single
            Dim mean As Single
            Dim s2 As Single
            fsum1 = 0
            total = 0
            mean = 0
            s2 = 0
            For f = 1 To fsum
                If PosOK(f, p) = True Then
                    fsum1 = fsum1 + 1
                    total = total + Positions(f, p)
                End If
            Next
            ' A single marked image is its own mean with s2 0, so it stays. When all positions are
            ' equal, none is cleared.
            If fsum1 > 0 Then
                mean = total / fsum1
                For f = 1 To fsum
                    If PosOK(f, p) = True Then
                        s2 = s2 + (Positions(f, p) - mean) * (Positions(f, p) - mean)
                    End If
                Next
                s2 = s2 / fsum1
                s2 = Sqrt(s2)
            End If
            For f = 1 To fsum
                If PosOK(f, p) = True Then
                    ' Among n marks, no mark can lie more than sqrt(n - 1) deviations from the
                    ' mean, so nothing is cleared with fewer than 11 marks. With nine marks of 10
                    ' and one of 100, the mean is 19 and the deviation 27, so 100 lies exactly 81
                    ' away and stays.
                    If Abs(Positions(f, p) - mean) > 3 * s2 Then
                        PosOK(f, p) = False
                    End If
                End If
            Next
        Next
        MsgBox("Check OK!")
    End Sub

    ''' <summary>
    ''' Saves the open survey when the form closes, so marks are kept even without pressing Save.
    ''' </summary>
    Private Sub 交互识别_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
        If Pathname <> "" Then
            SaveCSV()
            MsgBox("File has been saved. For any problems about CASPRS please contact to contact@mail.example.")
        Else
            MsgBox("For any problems about CASPRS please contact to contact@mail.example.")
        End If
    End Sub

    ''' <summary>
    ''' Maximising is disabled; the view bitmap's size is taken from the form size only when a
    ''' survey is opened.
    ''' </summary>
    Private Sub 交互识别_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MaximizeBox = False
        Button9.Focus()
    End Sub
End Class
