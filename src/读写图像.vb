' Loads an image file into a shared bitmap and unpacks its 24-bit pixels into module arrays for
' processing. The arrays can then be packed back into the same bitmap as colour, grey or
' black-and-white. The call order is 读入图像, then 图像数据RGB; the grey and black-and-white conversions
' read D, and every writer relies on the row stride set while reading.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Module 读写图像
    Public YBitmap As System.Drawing.Bitmap
    Public D(,,) As Byte '三维数组代表一幅图像，第一二维是象素坐标，第三维是三个颜色值
    Public DG(,) As Byte '二维表示灰度图象
    ''' <summary>
    ''' True marks a pixel whose channel average is below 200, that is, a black pixel.
    ''' </summary>
    Public DB(,) As Boolean
    Public bmpdata(1) As Byte '一维数组，按照图片的格式存放所有颜色值或者灰度值
    Public hd(500), sd(500), vd(500) As Single
    Public W, H As Integer
    ''' <summary>
    ''' This is set only by ReadBitmap and reused by WriteBitmap and all three writers.
    ''' </summary>
    Public stride As Integer
    Sub 读入图像(ByRef Filename As String)
        Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Dim Previous As Bitmap = YBitmap
        YBitmap = New System.Drawing.Bitmap(Filename)
        ' The image replaced is released, so that its file is not held open.
        If Previous IsNot Nothing Then Previous.Dispose()
        W = YBitmap.Width
        H = YBitmap.Height
    End Sub
    Sub 图像数据RGB()
        ReDim D(W - 1, H - 1, 2)
        ' Locking as Format24bppRgb fixes three bytes per pixel whatever the file's own format,
        ' and also sets stride.
        ReadBitmap(YBitmap, bmpdata)
        Dim X, Y, P As Integer
        For Y = 0 To H - 1
            ' Each row starts at a multiple of stride, which may be padded past W*3 bytes, so P is
            ' reset per row rather than carried on.
            P = Y * stride
            For X = 0 To W - 1
                For I = 0 To 2
                    ' In this format the bytes run blue, green, red, so I=0 is blue.
                    D(X, Y, I) = bmpdata(P) : P += 1
                Next
            Next
        Next
    End Sub
    Sub 图像数据G()
        ReDim DG(W - 1, H - 1)
        Dim X, Y, G As Integer
        For Y = 0 To H - 1
            For X = 0 To W - 1
                G = D(X, Y, 0)
                G += D(X, Y, 1)
                G += D(X, Y, 2)
                ' Assigning the division to an Integer rounds to nearest, e.g. (200+201+201)/3 =
                ' 200.67 gives 201.
                G /= 3
                DG(X, Y) = G
            Next
            Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Next
    End Sub
    ''' <summary>
    ''' 按固定阈值200将彩色图片转换为黑白图片
    ''' </summary>
    Sub 图像数据B()
        ' ReDim clears every cell to False, so only dark pixels need setting.
        ReDim DB(W - 1, H - 1)
        Dim X, Y, G As Integer
        For Y = 0 To H - 1
            For X = 0 To W - 1
                G = D(X, Y, 0)
                G += D(X, Y, 1)
                G += D(X, Y, 2)
                G /= 3
                ' An average of 199 becomes black, and 200 stays white.
                If G < 200 Then
                    DB(X, Y) = True
                End If
            Next
            Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Next
    End Sub
    Sub 写图像RGB()
        ' Row padding bytes are left zero.
        Dim BB(H * stride - 1) As Byte
        Dim X, Y, P, I As Integer
        For Y = 0 To H - 1
            P = Y * stride
            For X = 0 To W - 1
                For I = 0 To 2
                    BB(P) = D(X, Y, I) : P += 1
                Next
            Next
            Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Next
        WriteBitmap(YBitmap, BB)
    End Sub
    Sub 写图像G()
        ReDim bmpdata(H * stride - 1)
        Dim X, Y, P, I As Integer
        For Y = 0 To H - 1
            P = Y * stride
            For X = 0 To W - 1
                For I = 0 To 2
                    ' The same grey value goes into all three channels.
                    bmpdata(P) = DG(X, Y) : P += 1
                Next
            Next
            Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Next
        WriteBitmap(YBitmap, bmpdata)
    End Sub
    Sub 写图像B()
        ReDim bmpdata(H * stride - 1)
        Dim X, Y, P, I As Integer
        For Y = 0 To H - 1
            P = Y * stride
            For X = 0 To W - 1
                For I = 0 To 2
                    If DB(X, Y) Then
                        bmpdata(P) = 0 : P += 1
                    Else
                        bmpdata(P) = 255 : P += 1
                    End If
                Next
            Next
            Application.DoEvents() '暂时放弃控制权,否则会假死，trick
        Next
        WriteBitmap(YBitmap, bmpdata)
    End Sub
    Sub ReadBitmap(ByRef Bmp As Bitmap, ByRef BmpData() As Byte)
        Dim BmpRect As Rectangle = New Rectangle(0, 0, Bmp.Width, Bmp.Height)
        Dim bmpdt As BitmapData = Bmp.LockBits(BmpRect, ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        Dim Length As Integer
        Dim Scan As IntPtr
        stride = bmpdt.Stride
        Scan = bmpdt.Scan0
        Length = (Bmp.Height * stride) - 1
        ReDim BmpData(Length)
        Marshal.Copy(Scan, BmpData, 0, Length + 1)
        Bmp.UnlockBits(bmpdt)
    End Sub
    Sub WriteBitmap(ByRef Bmp As Bitmap, ByVal BmpData() As Byte)
        Dim BmpRect As Rectangle = New Rectangle(0, 0, Bmp.Width, Bmp.Height)
        Dim bmpdt As BitmapData = Bmp.LockBits(BmpRect, ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        Dim Length As Integer
        Dim Scan As IntPtr
        Scan = bmpdt.Scan0
        ' The copy length uses the module stride, so the buffer must hold at least H*stride bytes.
        Length = (Bmp.Height * stride) - 1
        Marshal.Copy(BmpData, 0, Scan, Length + 1)
        Bmp.UnlockBits(bmpdt)
    End Sub
End Module
