Imports System.Reflection
Imports System.Runtime.ExceptionServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program through Sub Main with a test's steps once the window is shown, answering
''' each message box (from Answers, else OK) and the save dialog (SavePath, or Cancel when it
''' is Nothing). The settings live under the HOME that the test command gives the test host.
''' </summary>
Friend Module TestProgram
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of MsgBoxResult)
    Public SavePath As String
    Private Window As FrmCal_Dust
    Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Sub ClearSettings()
        For Each app As String In {"PS_DSP", "DS-DSP"}
            If GetAllSettings(app, "SYSTEM") IsNot Nothing OrElse GetAllSettings(app, "Settings") IsNot Nothing Then DeleteSetting(app)
        Next
        Messages.Clear()
        Answers.Clear()
        SavePath = Nothing
    End Sub

    Sub Run(ByVal steps As Action(Of FrmCal_Dust))
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim closer As New Timer With {.Interval = 50}

        Window = FrmCal_Dust.DefInstance
        AddHandler Window.Shown, Sub()
                                     Try
                                         steps(Window)
                                     Catch ex As Exception
                                         failure = ExceptionDispatchInfo.Capture(ex)
                                     End Try
                                     If Not Window.IsDisposed Then Window.Dispose()
                                 End Sub
        AddHandler closer.Tick, AddressOf CloseDialogs
        closer.Start()
        Try
            modMain.Main()
        Finally
            closer.Dispose()
        End Try
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form

        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.Visible AndAlso open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(open.GetType().GetField("msgbox_text", Hidden).GetValue(open)))
                open.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), MsgBoxResult.Ok)
                Return
            End If
        Next
        dialog = SaveDialogPart(Of Form)("form")
        If dialog IsNot Nothing AndAlso dialog.Visible Then
            If SavePath Is Nothing Then
                SaveDialogPart(Of Button)("cancelButton").PerformClick()
            Else
                SaveDialogPart(Of ComboBox)("fileNameComboBox").Text = SavePath
                SaveDialogPart(Of Button)("openSaveButton").PerformClick()
            End If
        End If
    End Sub

    ' A part of Mono's own save dialog window.
    Private Function SaveDialogPart(Of T)(ByVal name As String) As T
        Return CType(GetType(FileDialog).GetField(name, Hidden).GetValue(Window.DlgFileSave), T)
    End Function

    ' A click on a control that has no PerformClick, such as a label.
    Sub Click(ByVal target As Control)
        GetType(Control).GetMethod("OnClick", Hidden).Invoke(target, {EventArgs.Empty})
    End Sub

    ' Types into a box, then moves the focus on as Tab does, so that the box is validated.
    Sub TypeInto(ByVal form As FrmCal_Dust, ByVal name As String, ByVal text As String)
        Dim box As TextBox = Find(Of TextBox)(form, name)
        box.Focus()
        box.Text = text
        form.SelectNextControl(box, True, True, True, True)
    End Sub

    ' A key press as the window sends it to the focused control.
    Sub PressEnter(ByVal target As Control)
        Dim key As Message = Message.Create(target.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
        GetType(Control).GetMethod("WndProc", Hidden).Invoke(target, {key})
    End Sub

    ' References 0 and 0.5 mg, measured 20 and 270 typed in, as in the straight-line example.
    Sub EnterStraightLine(ByVal form As FrmCal_Dust, ByVal measured1 As String, ByVal measured2 As String)
        TypeInto(form, "TxtStdDust_2", "0.5")
        Click(form.LblMeasureDustTitle)
        TypeInto(form, "TxtDust_1", measured1)
        TypeInto(form, "TxtDust_2", measured2)
    End Sub

    Function Find(Of T As Control)(ByVal form As FrmCal_Dust, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function
End Module
