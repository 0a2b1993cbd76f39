' Holds the state for choosing a rectangular region on an EARTHLib globe view, together with the
' Win32 calls used to handle external windows. Three EARTHLib COM objects and the two corner
' coordinates are shared as fields. inputCoordinate checks the two corner text boxes and rounds
' the values. It stores them in lon1/la1/lon2/la2 only after every check passes, then calls
' CalMandN and unlocks the next step. Button13 then forwards to ComputeSheet, so a sheet is only
' computed after a corner pair has been accepted. Timer2 is a one-shot that brings this form and
' then the window in hMain to the front.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The COM objects below are created by field initialisers, so they exist before the
    ''' constructor body and InitializeComponent run.
    ''' </summary>
    Private kh As EARTHLib.KHInterface = New EARTHLib.KHInterfaceClass()
    Public khapp As EARTHLib.ApplicationGE = New EARTHLib.ApplicationGEClass()
    Public khv As EARTHLib.CameraInfoGE = New EARTHLib.CameraInfoGEClass()
    ''' <summary>
    ''' Window handles are kept as 32-bit Integer to match the Integer-typed user32 declarations
    ''' below. 0 means no handle has been stored yet.
    ''' </summary>
    Public hMain As Integer = 0
    Public hRender As Integer = 0
    ''' <summary>
    ''' Typed as Object, so any arithmetic on these values is late-bound and converted at run time.
    ''' </summary>
    Public rWidth As Object = 0
    Public rHeight As Object = 0
    Public SAll As String = ""
    Public InsRegion As String = ""
    Public InsLookAt As String = ""
    Public SEdit As System.Windows.Forms.ListBox = New System.Windows.Forms.ListBox()
    Public IfRegion As Boolean = False
    Public IfLookAt As Boolean = False
    Public hp As Integer = 0
    Public khstart As EARTHLib.CameraInfoGE = New EARTHLib.CameraInfoGEClass()
    ''' <summary>
    ''' The corner coordinates are written only by inputCoordinate, after validation. Once accepted,
    ''' longitudes lie in -179..179 and latitudes in -85..85. Both hold at most 13 decimal places,
    ''' and the two corners never form the same point.
    ''' </summary>
    Public lon1 As Decimal = 0D
    Public la1 As Decimal = 0D
    Public lon2 As Decimal = 0D
    Public la2 As Decimal = 0D
    Public range0 As Integer = 1000
    Public ifQuitGE As Boolean = False
    Public ifTerrain As Boolean = False
    Public ifStop As Boolean = False
    Public ifPtsc As Boolean = False
    Public ifCal As Boolean = False
    Public iSleep As Integer = 100
    Public iPoint As Integer = 0
    Public PtscFile As String = ""
    Public lsPX As Integer = 0
    Public lsPY As Integer = 0
    Public F4Sleep As Integer = 100
    Public adIfAd As Boolean = False
    Public adRatio As Decimal = 0.1D
    Public adAreaRatio As Decimal = 1D
    Public adLonRatio As Decimal = 0D
    Public adLaRatio As Decimal = 0D
    Public adLon1 As Decimal = 0D
    Public adLa1 As Decimal = 0D
    Public adLon2 As Decimal = 0D
    Public adLa2 As Decimal = 0D
    Public adGrid As Integer = 500
    Public NearKH As EARTHLib.CameraInfoGE = New EARTHLib.CameraInfoGEClass()
    Public NearM As Integer = 0
    Public NearN As Integer = 0
    Public NearX As Integer = 0
    Public NearY As Integer = 0
    Public NearX1 As Integer = 0
    Public NearY1 As Integer = 0
    Public NearPos As Integer = 0
    Public SplitX As Integer = 0
    Public SplitY As Integer = 0
    Public setifchange As Boolean = False
    ''' <summary>
    ''' Settings are kept as text, so any numeric use must convert them first. The SetChk values use
    ''' "1" and "0" as on/off flags.
    ''' </summary>
    Public SetChk1 As String = "1"
    Public SetChk2 As String = "0"
    Public SetChk3 As String = "0"
    Public SetTxt1 As String = "中华人民共和国"
    Public SetTxt2 As String = "35.206256"
    Public SetTxt3 As String = "101.521640"
    Public SetTxt4 As String = "0"
    Public SetTxt5 As String = "4551054"
    Public SetTxt6 As String = "6.88"
    Public SetTxt7 As String = "-0.3247"
    Public SetQuality As String = "100"
    Public newkmltags As System.Windows.Forms.ComboBox = New System.Windows.Forms.ComboBox()
    Public newanalysis As System.Windows.Forms.ListBox = New System.Windows.Forms.ListBox()
    Public newRegionLookAt As System.Windows.Forms.ListBox = New System.Windows.Forms.ListBox()
    Public newFind As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode()
    Public newfindi As Integer = 0
    Public newfindtoti As Integer = 0
    Public newkmzfile As String = ""
    Public newstring As String = ""
    Public newfilename As String = ""
    Public newfilepath As String = ""

    Public Bmp As System.Drawing.Bitmap
    Public memoryImage As System.Drawing.Bitmap
    Public newfilelength As Integer
    Public newlevel As Integer
    Public newstyle As String
    Public pPoint As System.Drawing.Point
    Public rMax As Integer
    Public rMin As Integer
    Public rRange As Integer
    Public rStandard As Object
    Public startpath As String

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Private Button1 As System.Windows.Forms.Button
    Private Button12 As System.Windows.Forms.Button
    Private Button13 As System.Windows.Forms.Button
    Private Button14 As System.Windows.Forms.Button
    Private Button15 As System.Windows.Forms.Button
    Private Button16 As System.Windows.Forms.Button
    Private Button17 As System.Windows.Forms.Button
    Private Button2 As System.Windows.Forms.Button
    Private Button21 As System.Windows.Forms.Button
    Private Button22 As System.Windows.Forms.Button
    Private Button23 As System.Windows.Forms.Button
    Private Button24 As System.Windows.Forms.Button
    Private Button25 As System.Windows.Forms.Button
    Private Button26 As System.Windows.Forms.Button
    Private Button27 As System.Windows.Forms.Button
    Private Button28 As System.Windows.Forms.Button
    Private Button3 As System.Windows.Forms.Button
    Private Button4 As System.Windows.Forms.Button
    Private Button5 As System.Windows.Forms.Button
    Private Button6 As System.Windows.Forms.Button
    Private Button8 As System.Windows.Forms.Button
    Private ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Private GroupBox1 As System.Windows.Forms.GroupBox
    Private GroupBox2 As System.Windows.Forms.GroupBox
    Private GroupBox3 As System.Windows.Forms.GroupBox
    Private GroupBox4 As System.Windows.Forms.GroupBox
    Private GroupBox5 As System.Windows.Forms.GroupBox
    Private GroupBox6 As System.Windows.Forms.GroupBox
    Private Label1 As System.Windows.Forms.Label
    Private Label2 As System.Windows.Forms.Label
    Private Label4 As System.Windows.Forms.Label
    Private Label5 As System.Windows.Forms.Label
    Private Label6 As System.Windows.Forms.Label
    Private Label7 As System.Windows.Forms.Label
    Private Label8 As System.Windows.Forms.Label
    Private MenuStrip1 As System.Windows.Forms.MenuStrip
    Private OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private Panel1 As System.Windows.Forms.Panel
    Private RadioButton1 As System.Windows.Forms.RadioButton
    Private RadioButton11 As System.Windows.Forms.RadioButton
    Private RadioButton12 As System.Windows.Forms.RadioButton
    Private RadioButton13 As System.Windows.Forms.RadioButton
    Private RadioButton14 As System.Windows.Forms.RadioButton
    Private RadioButton15 As System.Windows.Forms.RadioButton
    Private RadioButton2 As System.Windows.Forms.RadioButton
    Private SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend SplitContainer5 As System.Windows.Forms.SplitContainer
    Private StatusStrip1 As System.Windows.Forms.StatusStrip
    Private TextBox1 As System.Windows.Forms.TextBox
    Friend TextBox10 As System.Windows.Forms.TextBox
    Private TextBox2 As System.Windows.Forms.TextBox
    Private TextBox21 As System.Windows.Forms.TextBox
    Private TextBox22 As System.Windows.Forms.TextBox
    Private TextBox23 As System.Windows.Forms.TextBox
    Private TextBox6 As System.Windows.Forms.TextBox
    Friend TextBox7 As System.Windows.Forms.TextBox
    Friend TextBox8 As System.Windows.Forms.TextBox
    Friend TextBox9 As System.Windows.Forms.TextBox
    Private Timer1 As System.Windows.Forms.Timer
    Private Timer2 As System.Windows.Forms.Timer
    Private ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem14 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem15 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem16 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem17 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem18 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem19 As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Private ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Private ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Private toolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Private ToolTip1 As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' These user32 declarations take window handles as Integer, while SetParent takes IntPtr, so
    ''' callers must convert between the two forms.
    ''' </summary>
    Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Declared Auto, so string marshalling follows the platform default. The FindWindowExA and
    ''' GetWindowTextA declarations below are fixed to ANSI.
    ''' </summary>
    Declare Auto Function FindWindow Lib "user32" Alias "FindWindow" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer
    ''' <summary>
    ''' lpString is passed ByVal as a String, so the caller must supply a string already padded to
    ''' at least cch characters to receive the text.
    ''' </summary>
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Integer) As Integer
    Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer
    Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Boolean
    Declare Function GetWindow Lib "user32" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds. On the UI thread, the form stops
    ''' repainting and handling input until it returns.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    'Form 覆盖 Dispose 以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Shows the stored pPoint as "X,Y" in a message box.
    ''' </summary>
    Private Sub Button17_Click_1(ByVal sender As Object, ByVal e As EventArgs)
        MsgBox(CStr(pPoint.X) + "," + CStr(pPoint.Y))
    End Sub
    ''' <summary>
    ''' TopMost is switched on for about 18 ms and then off, which pulls this form above other
    ''' windows. ShowWindow with 4 (SW_SHOWNOACTIVATE) then shows hMain, and SetForegroundWindow
    ''' brings it forward. The timer disables itself, so each Enable gives exactly one tick.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Me.TopMost = True
        System.Threading.Thread.Sleep(18)
        Me.TopMost = False
        ShowWindow(hMain, 4)
        SetForegroundWindow(hMain)
        Me.Timer2.Enabled = False
    End Sub
    Public Sub New()


        MyBase.New()

        ' ElevationExaggeration is set both before and after InitializeComponent. The second
        ' assignment makes 0.01 the final value, whatever the designer initialisation does.
        Me.khapp.ElevationExaggeration = 0.01
        InitializeComponent()
        Me.khapp.ElevationExaggeration = 0.01
    End Sub
    ''' <summary>
    ''' Delegates to inputCoordinate, which holds all validation and state updates.
    ''' </summary>
    Private Sub Button17_Click(sender As Object, e As EventArgs)
        inputCoordinate()
    End Sub
    ''' <summary>
    ''' Validates the two corner boxes, rounds the coordinates, stores them in lon1/la1/lon2/la2 and
    ''' enables the next step. Any failed check leaves the fields at their last accepted values.
    ''' </summary>
    Private Sub inputCoordinate()
        ' Both boxes are trimmed, so whitespace-only input counts as empty. The fields are left
        ' untouched and only the status bar reports the problem (both corner coordinates must be
        ' filled in).
        If Trim(TextBox2.Text) = "" Or Trim(TextBox6.Text) = "" Then
            ToolStripStatusLabel1.Text = "左上角或者右下角两点坐标不得为空"
            Exit Sub

        End If
        ' Each box is read as "latitude,longitude": element 1 is taken as latitude and element 2
        ' as longitude, the same order written back after acceptance. For example, "35.2,101.5"
        ' gives latitude 35.2 and longitude 101.5.
        Dim newLon1 As String = datainstring(TextBox2.Text, ",", 2)
        Dim newLa1 As String = datainstring(TextBox2.Text, ",", 1)
        Dim newLon2 As String = datainstring(TextBox6.Text, ",", 2)
        Dim newLa2 As String = datainstring(TextBox6.Text, ",", 1)
        ' Every part must pass IsNumeric before any CDbl/CDec conversion below, so those
        ' conversions never see non-numeric text.
        If Not IsNumeric(newLon1) Or Not IsNumeric(newLa1) Or Not IsNumeric(newLon2) Or Not IsNumeric(newLa2) Then
            MsgBox("经纬度非数字型，请检查", , "提示")
            Exit Sub
        End If
        ' The bounds are exclusive beyond ±179. For example, 179.5 or -179.2 is refused with a
        ' message about the 180° meridian, while exactly 179 is allowed.
        If CDbl(newLon1) > 179 Or CDbl(newLon1) < -179 Or CDbl(newLon2) > 179 Or CDbl(newLon2) < -179 Then
            MsgBox("经度超出范围或者接近不能正常截屏的180经度附近，请检查", , "提示")
            Exit Sub
        End If
        ' The same rule applies to latitude at ±85. For example, 85.01 is refused as too near a
        ' pole.
        If CDbl(newLa1) > 85 Or CDbl(newLa1) < -85 Or CDbl(newLa2) > 85 Or CDbl(newLa2) < -85 Then
            MsgBox("纬度超出范围或者接近不能正常截屏南北极附近，请检查", , "提示")
            Exit Sub
        End If
        ' Rounds to 13 decimal places before storing as Decimal. For example,
        ' "35.20625612345678912" is stored as 35.2062561234568. Every later comparison and
        ' calculation uses these rounded values. A pair refused below puts the earlier pair back.
        Dim oldLon1 As Decimal = lon1, oldLa1 As Decimal = la1, oldLon2 As Decimal = lon2, oldLa2 As Decimal = la2
        lon1 = CDec(Format(CDec(newLon1), "###0.0000000000000"))
        la1 = CDec(Format(CDec(newLa1), "###0.0000000000000"))
        lon2 = CDec(Format(CDec(newLon2), "###0.0000000000000"))
        la2 = CDec(Format(CDec(newLa2), "###0.0000000000000"))
        ' Only an identical pair of corners is refused. Corners sharing just a latitude or just a
        ' longitude pass this check, and the previous pair is restored before the message.
        If lon1 = lon2 And la1 = la2 Then
            lon1 = oldLon1 : la1 = oldLa1 : lon2 = oldLon2 : la2 = oldLa2
            MsgBox("截图区域不能是同一个点，请重新输入", , "提示")
            Exit Sub
        End If
        ' LeftRight is evaluated on the newly stored corners. Any negative result restores the
        ' earlier pair and reports that polar or 180°-crossing regions are unsupported.
        If LeftRight() < 0 Then
            lon1 = oldLon1 : la1 = oldLa1 : lon2 = oldLon2 : la2 = oldLa2
            MsgBox("由于截图方式复杂，不支持在南北极附近或横跨180经度截图，请重新输入", , "提示")
            Exit Sub
        End If
        ' Runs only after the new corners have passed every check and remain stored in the fields.
        CalMandN()
        ' The rounded values are written back, so each box shows exactly the coordinates held in
        ' the fields, in latitude,longitude order.
        TextBox2.Text = CStr(la1) + "," + CStr(lon1)
        TextBox6.Text = CStr(la2) + "," + CStr(lon2)
        ToolStripStatusLabel1.Text = "两点定位完成，请点击 图片计算 ，开始计算拼图需要的横、纵截屏数量"
        ' The calculation button and GroupBox1 are enabled only on this success path. Every early
        ' exit above leaves them in their previous state.
        Button13.Enabled = True
        GroupBox1.Enabled = True
    End Sub
    ''' <summary>
    ''' Forwards its own sender and arguments to ComputeSheet. It is reachable only after
    ''' inputCoordinate has enabled Button13.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As Object, ByVal e As EventArgs)
        ComputeSheet(sender, e)
    End Sub

End Class
