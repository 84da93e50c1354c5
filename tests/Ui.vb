' Test helpers: every form lives on one UI thread; message boxes that open meanwhile are recorded
' and answered, file dialogs are given a path; buttons are clicked through their Click event.

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Ui

    Private ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private thread As Threading.Thread
    ''' <summary>The text of every message box shown during the last Run.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of DialogResult)
    ''' <summary>The path the next file dialog is given; Nothing cancels it.</summary>
    Public FilePath As String

    ''' <summary>Runs body on the UI thread; message boxes take the answers given in turn, then No.</summary>
    Public Sub Run(body As Action, ParamArray replies() As DialogResult)
        If thread Is Nothing Then
            thread = New Threading.Thread(AddressOf Pump) With {.IsBackground = True}
            thread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEvent(False)
        Dim runStep As Action = Sub()
                                 Messages.Clear()
                                 answers.Clear()
                                 For Each r In replies : answers.Enqueue(r) : Next
                                 body()
                             End Sub
        If Threading.Thread.CurrentThread Is thread Then runStep() : Return
        work.Add(Sub()
                     Try
                         runStep()
                     Catch ex As Exception
                         failure = ex
                     End Try
                     done.Set()
                 End Sub)
        If Not done.WaitOne(TimeSpan.FromMinutes(5)) Then Throw New TimeoutException("UI thread hangs")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    Private Sub Pump()
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
        For Each a As Action In work.GetConsumingEnumerable()
            a()
        Next
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Visible Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.No)
            Else
                Dim name = All(f).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                Dim ok = All(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open" Or b.Text.Replace("&", "") = "Save")
                If name Is Nothing Or ok Is Nothing Then Continue For
                If FilePath Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                Else
                    name.Text = FilePath
                    FilePath = Nothing
                    ok.PerformClick()
                End If
            End If
        Next
    End Sub

    Private Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    ''' <summary>Raises the named button's Click event, as a click on it does.</summary>
    Public Sub Click(f As Form, sButton As String)
        Dim b As Control = f.Controls.Find(sButton, True)(0)
        Try
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(b, {EventArgs.Empty})
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    ''' <summary>Calls a private method of the program, such as a timer's Tick handler.</summary>
    Public Function CallPrivate(o As Object, sMethod As String, ParamArray args() As Object) As Object
        Try
            Return o.GetType().GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>The program's main window (its default instance), loaded and shown.</summary>
    Public Function MainWindow() As frmBL2App
        Dim f As frmBL2App = Global.Zenlenor.BL2.My.MyProject.Forms.frmBL2App
        If Not f.Visible Then f.Show()
        Return f
    End Function

    ''' <summary>Shows a form of the program and returns it.</summary>
    Public Function Shown(Of T As Form)(f As T) As T
        f.Show()
        Return f
    End Function

    ''' <summary>Plugs a logger stand-in in as COM7 beside the program, runs body, unplugs it.</summary>
    Public Sub WithLogger(dev As BL2Device.Logger, body As Action)
        Dim plug As New BL2Device.UsbPlug(dev, 7, Environment.CurrentDirectory)
        plug.PlugIn()
        Try
            body()
        Finally
            plug.Unplug()
        End Try
    End Sub

    ''' <summary>A logger with the given revision and sensor holding these records.</summary>
    Public Function NewLogger(sRevision As String, nSensor As Byte, ParamArray records()() As Double) As BL2Device.Logger
        Dim dev As New BL2Device.Logger With {.Revision = sRevision, .SerialNumber = 1234,
            .LogStart = New Date(2026, 3, 1, 10, 0, 0), .Interval = 2}
        dev.Mem(BL2Device.Logger.SENSOR) = nSensor
        For Each r In records
            dev.LogRecord(r)
        Next
        Return dev
    End Function

    Public Function Ini() As String
        Return IO.File.ReadAllText(IO.Path.Combine(sAppPath, "BL2.INI"))
    End Function

End Module
