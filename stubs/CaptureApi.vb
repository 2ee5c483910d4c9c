' Stand-in for the webcam API of avicap32.dll (capCreateCaptureWindowA, capGetDriverDescriptionA)
' and the user32.dll calls made on its capture window (SendMessage, SetWindowPos, DestroyWindow).
' There is no camera here: driver 0 is a stand-in camera that draws a changing test picture (a
' moving bar and the frame number in black and white cells). While it previews, the picture is
' shown in the parent control (found by the handle passed as hWndParent); WM_CAP_EDIT_COPY puts the
' current frame on the Clipboard as a Bitmap.
Imports System.Threading

Public NotInheritable Class CaptureApi

    Public Const WM_CAP_DRIVER_CONNECT As Integer = 1034
    Public Const WM_CAP_DRIVER_DISCONNECT As Integer = 1035
    Public Const WM_CAP_EDIT_COPY As Integer = 1054
    Public Const WM_CAP_SET_PREVIEW As Integer = 1074
    Public Const WM_CAP_SET_PREVIEWRATE As Integer = 1076
    Public Const WM_CAP_SET_SCALE As Integer = 1077

    Private Const StandInDriverName As String = "Stand-in Camera (test picture)"
    Private Const StandInDriverVersion As String = "1.0"
    Private Const SWP_NOSIZE As Integer = 1

    Private Shared ReadOnly _windows As New Dictionary(Of Integer, CaptureWindow)
    Private Shared _lastHandle As Integer = &H7C00

    ' The thread that last copied a frame to the Clipboard (it reads the frame back next).
    Private Shared ReadOnly _clipboardLock As New Object()
    Private Shared _clipboardUser As Thread

    Private Sub New()
    End Sub

    Private NotInheritable Class CaptureWindow
        Public ParentHandle As Integer
        Public Width As Integer
        Public Height As Integer
        Public FrameWidth As Integer
        Public FrameHeight As Integer
        Public Connected As Boolean
        Public Scale As Boolean
        Public PreviewRate As Integer = 66
        Public Preview As Threading.Timer
        Public Frame As Integer
    End Class

    Public Shared Function capGetDriverDescriptionA(ByVal wDriver As Short, ByRef lpszName As String, ByVal cbName As Integer, ByRef lpszVer As String, ByVal cbVer As Integer) As Boolean
        If wDriver <> 0 Then Return False
        lpszName = Clip(StandInDriverName, cbName)
        lpszVer = Clip(StandInDriverVersion, cbVer)
        Return True
    End Function

    Public Shared Function capCreateCaptureWindowA(ByVal lpszWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As Integer, ByVal nID As Integer) As Integer
        Dim window As New CaptureWindow()
        window.ParentHandle = hWndParent
        window.Width = Math.Max(1, nWidth)
        window.Height = Math.Max(1, nHeight)
        ' The camera's frames have the size the capture window was made with.
        window.FrameWidth = window.Width
        window.FrameHeight = window.Height
        SyncLock _windows
            _lastHandle += 4
            _windows(_lastHandle) = window
            Return _lastHandle
        End SyncLock
    End Function

    Public Shared Function SendMessage(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim window As CaptureWindow = Find(hWnd)
        If window Is Nothing Then Return 0
        Select Case wMsg
            Case WM_CAP_DRIVER_CONNECT
                ' Driver 0 is the only device.
                If wParam <> 0 Then Return 0
                window.Connected = True
                Return 1
            Case WM_CAP_DRIVER_DISCONNECT
                If Not window.Connected Then Return 0
                StopPreview(window)
                window.Connected = False
                Return 1
            Case WM_CAP_SET_SCALE
                If Not window.Connected Then Return 0
                window.Scale = wParam <> 0
                Return 1
            Case WM_CAP_SET_PREVIEWRATE
                If Not window.Connected OrElse wParam <= 0 Then Return 0
                window.PreviewRate = wParam
                SyncLock window
                    If window.Preview IsNot Nothing Then window.Preview.Change(0, wParam)
                End SyncLock
                Return 1
            Case WM_CAP_SET_PREVIEW
                If Not window.Connected Then Return 0
                If wParam <> 0 Then StartPreview(window) Else StopPreview(window)
                Return 1
            Case WM_CAP_EDIT_COPY
                If Not window.Connected Then Return 0
                ' Under Mono's X11 clipboard only a DataObject made from the bitmap (format
                ' "System.Drawing.Bitmap") reads back through GetData(GetType(Bitmap)).
                TakeClipboard()
                Clipboard.SetDataObject(New DataObject(NextFrame(window)), True)
                Return 1
            Case Else
                Return 0
        End Select
    End Function

    Public Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        Dim window As CaptureWindow = Find(hWnd)
        If window Is Nothing Then Return 0
        If (wFlags And SWP_NOSIZE) = 0 Then
            window.Width = Math.Max(1, cx)
            window.Height = Math.Max(1, cy)
        End If
        Return 1
    End Function

    Public Shared Function DestroyWindow(ByVal hWnd As Integer) As Boolean
        Dim window As CaptureWindow = Nothing
        SyncLock _windows
            If Not _windows.TryGetValue(hWnd, window) Then Return False
            _windows.Remove(hWnd)
        End SyncLock
        StopPreview(window)
        window.Connected = False
        Return True
    End Function

    ' The Clipboard has one user at a time, as OpenClipboard makes it on Windows; Mono's clipboard
    ' state is shared by the whole process and breaks when two threads read it at once (as two
    ' copies of the program in one test process do). A copy waits until the thread of the previous
    ' copy has ended, at most 5 seconds.
    Private Shared Sub TakeClipboard()
        Dim deadline As Date = Date.Now.AddSeconds(5)
        Do
            SyncLock _clipboardLock
                Dim user As Thread = _clipboardUser
                If user Is Nothing OrElse user Is Thread.CurrentThread OrElse Not user.IsAlive OrElse Date.Now > deadline Then
                    _clipboardUser = Thread.CurrentThread
                    Return
                End If
            End SyncLock
            Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Find(ByVal hWnd As Integer) As CaptureWindow
        SyncLock _windows
            Dim window As CaptureWindow = Nothing
            _windows.TryGetValue(hWnd, window)
            Return window
        End SyncLock
    End Function

    Private Shared Function Clip(ByVal text As String, ByVal bufferSize As Integer) As String
        ' The buffer holds bufferSize characters including the terminating zero.
        If bufferSize <= 1 Then Return String.Empty
        If text.Length < bufferSize Then Return text
        Return text.Substring(0, bufferSize - 1)
    End Function

    Private Shared Sub StartPreview(ByVal window As CaptureWindow)
        SyncLock window
            If window.Preview IsNot Nothing Then Return
            window.Preview = New Threading.Timer(AddressOf ShowFrame, window, 0, window.PreviewRate)
        End SyncLock
    End Sub

    Private Shared Sub StopPreview(ByVal window As CaptureWindow)
        SyncLock window
            If window.Preview Is Nothing Then Return
            window.Preview.Dispose()
            window.Preview = Nothing
        End SyncLock
    End Sub

    ' One preview tick: the next frame goes into the parent control (a PictureBox), scaled to the
    ' capture window when scaling is on.
    Private Shared Sub ShowFrame(ByVal state As Object)
        Dim window As CaptureWindow = CType(state, CaptureWindow)
        Dim target As PictureBox = TryCast(Control.FromHandle(New IntPtr(window.ParentHandle)), PictureBox)
        If target Is Nothing OrElse target.IsDisposed OrElse Not target.IsHandleCreated Then Return
        Dim frame As Bitmap = NextFrame(window)
        If window.Scale AndAlso (window.Width <> frame.Width OrElse window.Height <> frame.Height) Then
            Dim scaled As New Bitmap(frame, window.Width, window.Height)
            frame.Dispose()
            frame = scaled
        End If
        Try
            target.BeginInvoke(New MethodInvoker(Sub() ShowInTarget(window, target, frame)))
        Catch ex As Exception
            ' The control went away meanwhile.
            frame.Dispose()
        End Try
    End Sub

    Private Shared Sub ShowInTarget(ByVal window As CaptureWindow, ByVal target As PictureBox, ByVal frame As Bitmap)
        ' A tick already queued when the preview stopped is dropped.
        If window.Preview Is Nothing OrElse target.IsDisposed Then
            frame.Dispose()
            Return
        End If
        Dim previous As Image = target.Image
        frame.Tag = window
        target.Image = frame
        If previous IsNot Nothing AndAlso previous.Tag Is window Then previous.Dispose()
    End Sub

    ' The test picture: colour bars, a white bar moving across them and the frame number as a row of
    ' 16 cells (white = 1). No text: frames are drawn on timer and caller threads, and under Mono text
    ' drawn off the UI threads (libgdiplus through pango) corrupts memory when windows draw theirs.
    Private Shared Function NextFrame(ByVal window As CaptureWindow) As Bitmap
        Dim number As Integer = Interlocked.Increment(window.Frame)
        Dim w As Integer = window.FrameWidth
        Dim h As Integer = window.FrameHeight
        Dim frame As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(frame)
            Dim bars As Color() = {Color.White, Color.Yellow, Color.Cyan, Color.Lime, Color.Magenta, Color.Red, Color.Blue, Color.Black}
            For i As Integer = 0 To bars.Length - 1
                Using brush As New SolidBrush(bars(i))
                    g.FillRectangle(brush, i * w \ bars.Length, 0, (i + 1) * w \ bars.Length - i * w \ bars.Length, h)
                End Using
            Next
            Dim barWidth As Integer = Math.Max(2, w \ 16)
            g.FillRectangle(Brushes.White, (number * barWidth \ 2) Mod (w + barWidth) - barWidth, 0, barWidth, h)
            Dim cell As Integer = Math.Max(2, w \ 32)
            For bit As Integer = 0 To 15
                g.FillRectangle(If(((number >> bit) And 1) = 1, Brushes.White, Brushes.Black), bit * cell, h - 2 * cell, cell, 2 * cell)
            Next
        End Using
        Return frame
    End Function

End Class
