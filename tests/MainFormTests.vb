' Run with the card's stand-in from stubs/, which captures a moving 640 x 240 field.
Public Class MainFormTests

    Private Shared Function PortOpen() As Boolean
        Dim Start_Address As IntPtr, Width, Height, Size_byte As Integer
        ' Port 0 counts as open when Get_Frame returns 0.
        Return AngeloRTV_Get_Frame(0, Start_Address, Width, Height, Size_byte) = 0
    End Function

    ' Lets the form take the fields that arrive for a while, then draws it.
    Private Shared Function Drawn(Form As MainForm) As Bitmap
        Dim Until = Now.AddMilliseconds(300)
        ' Pumping messages lets queued BeginInvoke calls and repaints run before the snapshot.
        Do While Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Dim Picture As New Bitmap(Form.ClientSize.Width, Form.ClientSize.Height)
        Form.DrawToBitmap(Picture, New Rectangle(Point.Empty, Picture.Size))
        Return Picture
    End Function

    <Fact>
    Public Sub ShowingTheWindowOpensPort0()
        Dim Form As New MainForm
        Form.Show()
        Assert.True(PortOpen())
        Form.Close()
    End Sub

    <Fact>
    Public Sub TheWindowDrawsEachFieldAtTheCardsSize()
        ' The client area is larger than 640 x 240, so pixels outside the field still show the
        ' background.
        Dim Form As New MainForm With {.ClientSize = New Size(700, 300)}
        Form.Show()
        Dim First = Drawn(Form), Second = Drawn(Form)
        Form.Close()
        Dim Background = Form.BackColor.ToArgb
        ' (639, 239) is the last pixel of the field, while (640, 0) and (0, 240) lie just outside
        ' it.
        Assert.NotEqual(Background, First.GetPixel(639, 239).ToArgb)
        Assert.Equal(Background, First.GetPixel(640, 0).ToArgb)
        Assert.Equal(Background, First.GetPixel(0, 240).ToArgb)
        ' The pixel at the origin differs between the two snapshots, showing that a later field
        ' replaced the first.
        Assert.NotEqual(First.GetPixel(0, 0), Second.GetPixel(0, 0))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowStopsTheCard()
        Dim Form As New MainForm
        Form.Show()
        Drawn(Form)
        Form.Close()
        Assert.False(PortOpen())
        Dim Fields = 0
        ' After closing, the port is reopened with a counting callback but capture is not started,
        ' so no field may arrive within 300 ms.
        Dim Counter As AngeloRTV.CallBack = Sub(VideoBufferaddress, PortNo) Interlocked.Increment(Fields)
        AngeloRTV_Initial(0)
        AngeloRTV_Set_Callback(0, Counter)
        Thread.Sleep(300)
        AngeloRTV_Close(0)
        ' Keeps the delegate reachable while the driver may still hold its pointer.
        GC.KeepAlive(Counter)
        Assert.Equal(0, Fields)
    End Sub
End Class
