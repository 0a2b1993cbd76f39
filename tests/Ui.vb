Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program on one UI thread, starts it as My.Application does, and plays the user's part
' in its dialogs.
Friend Module Ui
    Private host As Control

    Friend Sub Run(ByVal action As Action)
        If host Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    host = New Control()
                                    host.CreateControl()
                                    ready.Set()
                                    Application.Run()
                                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        Finally
                            Quit()
                        End Try
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Starts the program: Form1, the main form, shown with its settings file removed first.
    Friend Function Start(Optional ByVal keepConfig As Boolean = False) As GEtScreen.Form1
        If Not keepConfig Then IO.File.Delete(Application.StartupPath & "\Config.ini")
        Dim f As GEtScreen.Form1 = GEtScreen.My.MyProject.Forms.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Closes the program's forms, the main form last.
    Friend Sub Quit()
        Dim main As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is GEtScreen.Form1)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open IsNot main AndAlso open.Text <> "Google Earth" Then open.Close()
        Next
        If main IsNot Nothing Then main.Close()
    End Sub

    ' A new empty folder for the files a test saves.
    Friend Function Folder() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "GEtScreen.Tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(path)
        Return path
    End Function

    ' The fields of a mosaic's record, read from its ImageDescription tag.
    Friend Function Record(ByVal file As String) As String()
        Using mosaic As New Bitmap(file)
            Return Text.Encoding.ASCII.GetString(mosaic.GetPropertyItem(270).Value).TrimEnd(ChrW(0)).Split(","c)
        End Using
    End Function

    ' A JPEG that carries no record.
    Friend Function PlainJpeg() As String
        Dim file As String = IO.Path.Combine(Folder(), "plain.jpg")
        Using picture As New Bitmap(8, 8)
            picture.Save(file, Imaging.ImageFormat.Jpeg)
        End Using
        Return file
    End Function

    Friend Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(owner)
    End Function

    Friend Function Invoke(ByVal owner As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return owner.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(owner, args)
    End Function

    Friend Sub Click(ByVal owner As Object, ByVal name As String)
        CType(Field(owner, name), Button).PerformClick()
    End Sub

    ' Types text into a box and leaves it, as a user tabbing on would.
    Friend Sub Type(ByVal owner As Object, ByVal name As String, ByVal text As String)
        Dim box As TextBox = Field(owner, name)
        box.Text = text
        owner.GetType().GetMethod(name & "_Leave", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(owner, {box, EventArgs.Empty})
    End Sub

    ' Runs the action and answers each message box it shows (the messages are returned); a file
    ' dialog, when given, is answered with fileName and its open/save button.
    Friend Function Answering(ByVal answer As DialogResult, ByVal action As Action, Optional ByVal dialog As FileDialog = Nothing, Optional ByVal fileName As String = "") As List(Of String)
        Dim said As New List(Of String)
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        Dim shownFor As Integer = 0
        ' An empty folder spares the dialog's thumbnail thread, which Mono may deadlock on a quick answer.
        If dialog IsNot Nothing Then dialog.InitialDirectory = IO.Path.GetDirectoryName(fileName)
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If open.GetType().Name = "MessageBoxForm" AndAlso open.Visible Then
                                           said.Add(open.GetType().GetProperty("UIAMessage", flags).GetValue(open))
                                           open.DialogResult = answer
                                       End If
                                   Next
                                   If dialog IsNot Nothing AndAlso CType(GetType(CommonDialog).GetField("form", flags).GetValue(dialog), Form).Visible Then shownFor += 1 Else shownFor = 0
                                   If shownFor = 10 Then
                                       CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = fileName
                                       CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                                   End If
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return said
    End Function
End Module
