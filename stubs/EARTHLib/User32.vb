' Part of the Google Earth stand-in: does the work of the user32 stand-in (stubs/user32) on the
' WinForms controls behind the window handles.
Imports System.Runtime.InteropServices

Friend Module User32
    Friend Delegate Function Handler(ByVal [call] As Integer, ByVal hwnd As IntPtr, ByVal a As IntPtr, ByVal b As IntPtr, ByVal rect As IntPtr) As Integer
    Private Declare Sub RegisterUser32Handler Lib "user32" (ByVal h As Handler)
    Private ReadOnly kept As Handler = AddressOf Handle

    Friend Sub Register()
        RegisterUser32Handler(kept)
    End Sub

    Private Function Handle(ByVal [call] As Integer, ByVal hwnd As IntPtr, ByVal a As IntPtr, ByVal b As IntPtr, ByVal rect As IntPtr) As Integer
        Dim c As Control = Control.FromHandle(hwnd)
        If c Is Nothing Then Return 0
        Dim form As Form = TryCast(c, Form)
        Select Case [call]
            Case 1 ' GetParent
                Return If(c.Parent Is Nothing, 0, CInt(c.Parent.Handle))
            Case 2 ' SetParent
                Dim before As Integer = If(c.Parent Is Nothing, 0, CInt(c.Parent.Handle))
                Dim parent As Control = Control.FromHandle(a)
                ' A zero or unknown parent handle leaves the control where it is, where user32's
                ' SetParent makes the window top-level for a null parent.
                If parent IsNot Nothing Then parent.Controls.Add(c)
                Return before
            Case 3 ' ShowWindow: 0 hide, 2 minimize, 3 maximize (a child fills its parent), else show
                Select Case a.ToInt32()
                    Case 0
                        c.Hide()
                    Case 2
                        If form IsNot Nothing Then form.WindowState = FormWindowState.Minimized
                    Case 3
                        If form IsNot Nothing Then form.WindowState = FormWindowState.Maximized Else c.Dock = DockStyle.Fill
                        c.Show()
                    Case Else
                        c.Show()
                End Select
                ' Always 1 here, where user32's ShowWindow returns whether the window was visible
                ' before the call.
                Return 1
            Case 4 ' GetWindowRect
                Dim r As Rectangle = If(c.Parent Is Nothing, c.Bounds, c.Parent.RectangleToScreen(c.Bounds))
                Marshal.Copy(New Integer() {r.Left, r.Top, r.Right, r.Bottom}, 0, rect, 4)
                Return 1
            Case 5 ' SetForegroundWindow
                If form IsNot Nothing Then form.Activate() Else c.BringToFront()
                Return 1
            Case 6 ' SendMessage: only the mouse wheel (0x20A) is understood
                If a.ToInt32() = &H20A AndAlso TypeOf c Is RenderView Then CType(c, RenderView).Zoom(b.ToInt32())
                Return 0
        End Select
        Return 0
    End Function
End Module
