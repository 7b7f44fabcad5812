Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes a survey in a temporary folder, drives the main window as a user would, answers its file
''' dialogs and message boxes, and reads back the csv that it writes.
''' </summary>
Module Survey
    ''' <summary>Transect rows of the .cas file: name, start x, start y, end x, end y.</summary>
    Public ReadOnly Transects As String() = {"D1,20,30,180,30", "T2,20,70,180,70", "S3,40,20,120,80", "W4,20,40,180,40"}

    ''' <summary>
    ''' Writes survey.cas at resolution 0.5, survey.csv unless csvRows is Nothing (missing rows are
    ''' empty), and a 200 by 100 image per row: white then black above y 50; yellow, blue, then
    ''' black below it.
    ''' </summary>
    Function Make(imageCount As Integer, csvRows As String(), Optional ratioRow As String = "Ratio,10") As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, "survey.cas"),
            {"Resolution,0.5", "Transects," & Transects.Length, "Images," & imageCount, "Name,Sx,Sy,Ex,Ey"}.Concat(Transects))
        For f = 1 To imageCount
            Using bmp As New Bitmap(200, 100), g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.FillRectangle(Brushes.Black, 100, 0, 100, 50)
                g.FillRectangle(New SolidBrush(Color.FromArgb(255, 255, 100)), 0, 50, 100, 50)
                g.FillRectangle(New SolidBrush(Color.FromArgb(50, 50, 200)), 100, 50, 60, 50)
                g.FillRectangle(Brushes.Black, 160, 50, 40, 50)
                bmp.Save(Path.Combine(folder, "im" & f & ".png"), Imaging.ImageFormat.Png)
            End Using
        Next
        If csvRows IsNot Nothing Then
            Dim rows = Enumerable.Range(1, imageCount).Select(Function(f) f & ",im" & f & ".png," & If(f <= csvRows.Length, csvRows(f - 1), ",,,"))
            File.WriteAllLines(Path.Combine(folder, "survey.csv"), {"Image no,Image name,D1,T2,S3,W4"}.Concat(rows).Concat({ratioRow}))
        End If
        Return folder
    End Function

    ''' <summary>
    ''' Until the returned function is called, answers each dialog that opens: a file dialog with
    ''' casFile (Cancel where it is Nothing), a message box with OK. That function returns the count
    ''' of message boxes answered.
    ''' </summary>
    Function Answer(casFile As String) As Func(Of Integer)
        Dim messages = 0
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not dialog.Visible OrElse TypeOf dialog Is CASPER.交互识别 Then Continue For
                    Dim controls = dialog.Controls.Cast(Of Control)
                    Dim name = controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                    If name IsNot Nothing Then
                        name.Text = casFile
                        controls.OfType(Of Button).First(Function(b) b.Text = If(casFile Is Nothing, "Cancel", "Open")).PerformClick()
                    Else
                        messages += 1
                        controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                    End If
                Next
            End Sub
        t.Start()
        Return Function()
                   t.Stop()
                   Return messages
               End Function
    End Function

    ''' <summary>Runs an action that shows one message box, such as a click or closing, and answers it.</summary>
    Sub Confirm(action As Action)
        Dim done = Answer("")
        action()
        Assert.Equal(1, done())
    End Sub

    ''' <summary>Shows a main window, unless one is given, and opens the survey in folder through OpenFile.</summary>
    Function Open(folder As String, Optional form As CASPER.交互识别 = Nothing) As CASPER.交互识别
        If form Is Nothing Then
            form = New CASPER.交互识别()
            form.Show()
        End If
        Dim done = Answer(Path.Combine(folder, "survey.cas"))
        form.OpenCSV.PerformClick()
        done()
        Return form
    End Function

    ''' <summary>Delivers a window message (a key or a mouse press) to a control as the system would.</summary>
    Sub Send(target As Control, msg As Integer, wParam As Integer, Optional lParam As Integer = 0)
        target.WindowTarget.OnMessage(Message.Create(target.Handle, msg, New IntPtr(wParam), New IntPtr(lParam)))
    End Sub

    ''' <summary>Presses a key on a button of the window; KeyPreview hands it to the window.</summary>
    Sub Press(form As CASPER.交互识别, key As Keys)
        Send(form.Button31, &H100, key)
    End Sub

    ''' <summary>The view's point of image point (x, y), as Draw maps it around the centre (cx, cy).</summary>
    Function Screen(form As CASPER.交互识别, cx As Integer, cy As Integer, x As Single, y As Single) As Point
        Dim ratio = CInt(form.Ra.Text)
        Dim rx As Integer = form.P2.Width / ratio / 2, ry As Integer = form.P2.Height / ratio / 2
        Return New Point(rx * ratio + (x - cx) * ratio, ry * ratio + (y - cy) * ratio)
    End Function

    Function PixelAt(form As CASPER.交互识别, cx As Integer, cy As Integer, x As Single, y As Single) As Color
        Dim p = Screen(form, cx, cy, x, y)
        Return CType(form.P2.Image, Bitmap).GetPixel(p.X, p.Y)
    End Function

    ''' <summary>Presses the mouse on the view at image point (x, y).</summary>
    Sub ClickAt(form As CASPER.交互识别, cx As Integer, cy As Integer, x As Single, y As Single)
        Dim p = Screen(form, cx, cy, x, y)
        Send(form.P2, &H201, 1, (p.Y << 16) Or p.X)
    End Sub

    ''' <summary>Cells of the saved csv; row 1 is the first image.</summary>
    Function Saved(folder As String) As String()()
        Return File.ReadAllLines(Path.Combine(folder, "survey.csv")).Select(Function(l) l.Split(","c)).ToArray()
    End Function
End Module
