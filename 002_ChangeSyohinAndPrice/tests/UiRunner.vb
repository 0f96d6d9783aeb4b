Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' 画面テストの共通処理。開いたメッセージボックスの文言を記録して閉じる。
''' </summary>
Public Module UiRunner

    ''' <summary>
    ''' 日本語の地域設定 (日付の書式) で act を実行し、表示されたメッセージ (表題|本文) を返す。
    ''' DSN は外さない: unixODBC は最初に読んだ ODBCSYSINI / ODBCINI を覚えるので、途中で変えると後のテストの接続が壊れる
    ''' </summary>
    Public Function GF_RunAndCloseMessages(ByVal act As Action) As List(Of String)
        Dim culOld As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' ja-JP makes Date-to-text conversions produce yyyy/MM/dd, the format the forms parse.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
            Return GF_Messages(Sub()
                                   act()
                                   ' DoEvents lets UI work still pending when act returns, such as
                                   ' a box it queued, appear while the timer is still running.
                                   Application.DoEvents()
                               End Sub, blnWithTitle:=True)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culOld
        End Try
    End Function

    Public Function GF_NewTempFolder() As String
        ' A GUID-named folder under the temp path gives each call its own empty folder.
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "ChangeSyohinAndPrice.Tests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strPath)
        Return strPath
    End Function

#Region " X サーバーのトップレベルウィンドウ名 "
    <DllImport("libX11.so.6")> Private Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XCloseDisplay(ByVal dpy As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XDefaultRootWindow(ByVal dpy As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XQueryTree(ByVal dpy As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFetchName(ByVal dpy As IntPtr, ByVal w As IntPtr, ByRef name As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XFree(ByVal p As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XGetWindowAttributes(ByVal dpy As IntPtr, ByVal w As IntPtr, ByRef attr As XWindowAttributes) As Integer
    End Function

    'Xlib の XWindowAttributes (map_state が IsViewable = 2 なら表示中)
    <StructLayout(LayoutKind.Sequential)> Private Structure XWindowAttributes
        ''' <summary>
        ''' Field order and widths follow Xlib's C structure, with long and pointer fields as
        ''' IntPtr, so map_state falls at the right offset on 64-bit.
        ''' </summary>
        Public x, y, width, height, border_width, depth As Integer
        Public visual, root As IntPtr
        Public [class], bit_gravity, win_gravity, backing_store As Integer
        Public backing_planes, backing_pixel As IntPtr
        Public save_under As Integer
        Public colormap As IntPtr
        Public map_installed, map_state As Integer
        Public all_event_masks, your_event_mask, do_not_propagate_mask As IntPtr
        Public override_redirect As Integer
        Public screen As IntPtr
    End Structure

    ''' <summary>画面に表示されているトップレベルウィンドウのうち、表題が strName で始まるもの (無ければ IntPtr.Zero)</summary>
    Public Function GF_ShownWindow(ByVal strName As String) As IntPtr
        ' Only viewable windows are searched, and when none matches, Key of the default pair is
        ' IntPtr.Zero.
        Return PF_TopWindows(True).FirstOrDefault(Function(w) w.Value.StartsWith(strName)).Key
    End Function

    ''' <summary>画面 (DISPLAY) に出ているトップレベルウィンドウの表題。Mono は UTF-8 のまま WM_NAME に書く</summary>
    Public Function GF_TopWindowNames() As List(Of String)
        ' Returns every top-level title, whether or not the window is mapped.
        Return PF_TopWindows(False).Select(Function(w) w.Value).ToList()
    End Function

    'トップレベルウィンドウとその表題 (blnShownOnly なら表示中のものだけ)
    Private Function PF_TopWindows(ByVal blnShownOnly As Boolean) As List(Of KeyValuePair(Of IntPtr, String))
        Dim lstName As New List(Of KeyValuePair(Of IntPtr, String))
        ' IntPtr.Zero opens the display named by the DISPLAY variable.
        Dim dpy As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim root, parent, children, namePtr As IntPtr
        Dim intCnt As Integer
        Try
            ' XQueryTree returns the root's direct children, that is the top-level windows, as an
            ' array of window IDs that must be freed with XFree.
            XQueryTree(dpy, XDefaultRootWindow(dpy), root, parent, children, intCnt)
            For i As Integer = 0 To intCnt - 1
                ' Each window ID is pointer-sized, so entry i is read at i * IntPtr.Size.
                Dim w As IntPtr = Marshal.ReadIntPtr(children, i * IntPtr.Size)
                Dim attr As New XWindowAttributes
                ' XGetWindowAttributes returns 0 on failure, and map_state 2 is IsViewable, so
                ' unmapped and hidden windows are skipped.
                If blnShownOnly AndAlso (XGetWindowAttributes(dpy, w, attr) = 0 OrElse attr.map_state <> 2) Then Continue For
                ' Windows without a name are skipped.
                If XFetchName(dpy, w, namePtr) <> 0 AndAlso namePtr <> IntPtr.Zero Then
                    Dim bytName As New List(Of Byte)
                    ' The name is read byte by byte up to its terminating zero, then decoded as
                    ' UTF-8, the encoding Mono writes titles in.
                    Do While Marshal.ReadByte(namePtr, bytName.Count) <> 0
                        bytName.Add(Marshal.ReadByte(namePtr, bytName.Count))
                    Loop
                    lstName.Add(New KeyValuePair(Of IntPtr, String)(w, Encoding.UTF8.GetString(bytName.ToArray())))
                    XFree(namePtr)
                End If
            Next
            ' The children array is freed only when XQueryTree returned one.
            If children <> IntPtr.Zero Then XFree(children)
        Finally
            ' The display is closed even if reading a window fails.
            XCloseDisplay(dpy)
        End Try
        Return lstName
    End Function
#End Region

End Module
