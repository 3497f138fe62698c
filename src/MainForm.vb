''' <summary>
''' Shows live video fields from capture port 0 in a window. Load initializes the port, configures
''' it, registers the callback and starts capture, in that order. The driver then calls
''' Field_Arrived on its own thread, which copies each frame into a new 24-bit bitmap and hands it
''' to the UI thread. Show_Field disposes the previous bitmap and stores the new one for Paint, and
''' closing the form stops and closes the port.
''' </summary>
Public Class MainForm
    Inherits Form

    Private Const PortNo As Short = 0

    ' Held for as long as callbacks can arrive: the driver keeps only its pointer.
    Private ReadOnly FieldCallBack As AngeloRTV.CallBack = AddressOf Field_Arrived
    Private Field As Bitmap

    Public Sub New()
        Text = "Single Field"
        ClientSize = New Size(640, 240)
        DoubleBuffered = True
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AngeloRTV_Initial(PortNo)
        AngeloRTV_Capture_Config(PortNo, 0)
        AngeloRTV_Set_Callback(PortNo, FieldCallBack)
        AngeloRTV_Capture_Start(PortNo, 0)
    End Sub

    ' Called on the driver's thread.
    Private Sub Field_Arrived(VideoBufferaddress As IntPtr, PortNo As Short)
        Dim Start_Address As IntPtr, Width, Height, Size_byte As Integer
        AngeloRTV_Get_Frame(PortNo, Start_Address, Width, Height, Size_byte)
        Dim Buffer(Size_byte - 1) As Byte
        AngeloRTV_Copy_Frame(PortNo, Buffer(0), Size_byte)
        Dim Picture As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
        Dim Bits = Picture.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, Picture.PixelFormat)
        For Line = 0 To Height - 1
            ' Rows are copied one at a time because the buffer packs rows at Width * 3 bytes,
            ' while bitmap rows start Stride bytes apart.
            Marshal.Copy(Buffer, Line * Width * 3, Bits.Scan0 + Line * Bits.Stride, Width * 3)
        Next
        Picture.UnlockBits(Bits)
        ' BeginInvoke gives the bitmap to the UI thread without blocking the driver's thread.
        BeginInvoke(Sub() Show_Field(Picture))
    End Sub

    Private Sub Show_Field(Picture As Bitmap)
        ' This runs on the UI thread, so Paint never draws a bitmap after it has been disposed
        ' here.
        If Field IsNot Nothing Then Field.Dispose()
        Field = Picture
        Invalidate()
    End Sub

    Private Sub MainForm_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        If Field IsNot Nothing Then e.Graphics.DrawImage(Field, 0, 0, Field.Width, Field.Height)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        AngeloRTV_Capture_Stop(PortNo)
        AngeloRTV_Close(PortNo)
    End Sub
End Class
