''' <summary>
''' Shows a mosaic image from the path in Pict1 next to a labelled list of its coordinate record.
''' The refresh handler is public, so a caller can set Pict1 and then load the form directly. The
''' record comes from the image's ImageDescription tag (0x10E) when present, or else from the first
''' line of a sidecar "&lt;image&gt;.log" file.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the image to show; it must be set before refresh is called.
    ''' </summary>
    Public Pict1 As String = ""

    Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Size = New System.Drawing.Size(460, 436)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(484, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(304, 400)
        Me.TextBox1.TabIndex = 1
        '
        'Button2
        '
        Me.Button2.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(688, 420)
        Me.Button2.Size = New System.Drawing.Size(100, 28)
        Me.Button2.TabIndex = 0
        Me.Button2.Text = "刷新"
        '
        'Form3
        '
        Me.ClientSize = New System.Drawing.Size(800, 460)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button2)
        Me.Name = "Form3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "拼图信息"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Public Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim sRecord As String = ""
        ' The old image is disposed first so repeated refreshes do not keep bitmaps alive.
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = Nothing
        If Trim(Pict1) = "" Or My.Computer.FileSystem.FileExists(Pict1) = False Then
            TextBox1.Text = Pict1 & vbCrLf & "文件不存在！"
            Exit Sub
        End If
        Try
            Using img As System.Drawing.Image = System.Drawing.Image.FromFile(Pict1)
                If Array.IndexOf(img.PropertyIdList, &H10E) >= 0 Then
                    sRecord = System.Text.Encoding.ASCII.GetString(img.GetPropertyItem(&H10E).Value)
                End If
                ' Copying into a new Bitmap lets the Using block dispose the original, which
                ' releases the file lock that Image.FromFile holds.
                PictureBox1.Image = New System.Drawing.Bitmap(img)
            End Using
        Catch ex As System.SystemException
            ' Image.FromFile reports invalid image data as OutOfMemoryException, which is a
            ' SystemException, so a non-image file ends here.
            TextBox1.Text = Pict1 & vbCrLf & "文件太大或者不是图片文件，无法打开"
            Exit Sub
        End Try
        If sRecord = "" And My.Computer.FileSystem.FileExists(Pict1 & ".log") Then
            Using sr As New System.IO.StreamReader(Pict1 & ".log")
                sRecord = sr.ReadLine()
            End Using
        End If
        ' The tag bytes can end in a NUL terminator; "One,1,2" followed by NUL is cut to
        ' "One,1,2".
        If InStr(sRecord, Chr(0)) > 0 Then sRecord = Microsoft.VisualBasic.Left(sRecord, InStr(sRecord, Chr(0)) - 1)
        ' Only records whose first field is "One" or "More" are shown.
        If Form1.datainstring(sRecord, ",", 1) <> "One" And Form1.datainstring(sRecord, ",", 1) <> "More" Then
            TextBox1.Text = Pict1 & vbCrLf & "未找到可用的坐标信息"
            Exit Sub
        End If
        Dim sHeader As String = "One,第一张小图片中心经度,纬度,截屏高度(米),地球分辨率X,Y,图片分辨率X,Y,横向M,纵向N,最左边经度,最上边纬度,最右边经度,最下边纬度,最后一张小图片中心经度,纬度"
        Dim sInfo As String = Pict1 & vbCrLf & vbCrLf
        ' The header has exactly 16 comma-separated labels, each paired with the record field at
        ' the same position.
        For i As Integer = 1 To 16
            sInfo = sInfo & Form1.datainstring(sHeader, ",", i) & "：" & Form1.datainstring(sRecord, ",", i) & vbCrLf
        Next
        TextBox1.Text = sInfo
    End Sub
End Class
