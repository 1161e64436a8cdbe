Imports System.Reflection
Imports GaldaRo

''' <summary>
''' Starts GaldaRo's window as the program does and answers the dialogs that its handlers open
''' modally (password dialogs, file dialogs, SerialNo, About) from a timer on the UI thread.
''' </summary>
Public Module GaldaRoApp

    ''' <summary>The password that NewLogin defines when the board holds none.</summary>
    Public Const NewPwd As String = "secret"

    ''' <summary>Runs act on the next visible form of type T, once it has opened.</summary>
    Public Sub OnDialog(Of T As Form)(ByVal act As Action(Of T))
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                 If f Is Nothing Then Return
                                 tmr.Stop()
                                 tmr.Dispose()
                                 act(f)
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Answers the next password dialog of the start path: NewLogin defines NewPwd, Login gets pwd
    ''' (Nothing: the board's own password, HW_Pwd).
    ''' </summary>
    Public Sub AnswerLogin(Optional ByVal pwd As String = Nothing)
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                     If Not f.Visible Then Continue For
                                     If TypeOf f Is NewLogin Then
                                         tmr.Stop() : tmr.Dispose()
                                         CType(f, NewLogin).txt_new.Text = NewPwd
                                         CType(f, NewLogin).OK_Button.PerformClick()
                                     ElseIf TypeOf f Is Login Then
                                         tmr.Stop() : tmr.Dispose()
                                         CType(f, Login).txt_pwd.Text = If(pwd, HW_Pwd)
                                         CType(f, Login).OK_Button.PerformClick()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>Answers the file dialog dlg with path when it opens.</summary>
    Public Sub AnswerFile(ByVal dlg As FileDialog, ByVal path As String)
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim form = CType(GetType(CommonDialog).GetField("form", flags).GetValue(dlg), Form)
                                 If form Is Nothing OrElse Not form.Visible Then Return
                                 tmr.Stop() : tmr.Dispose()
                                 CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dlg), ComboBox).Text = path
                                 CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dlg), Button).PerformClick()
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>Moves a scroll bar as the user does: its value, then its Scroll event.</summary>
    Public Sub Scroll(ByVal bar As ScrollBar, ByVal value As Integer)
        bar.Value = value
        GetType(ScrollBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(bar, {New ScrollEventArgs(ScrollEventType.EndScroll, value)})
    End Sub

    ''' <summary>
    ''' Opens Main_Cfg with or without the simulated board; with it, answers the password dialog
    ''' and waits until the window shows the board ready.
    ''' </summary>
    Public Function Start(ByVal board As Boolean, Optional ByVal pwd As String = Nothing) As Main_Cfg
        For Each f In Application.OpenForms.OfType(Of Main_Cfg)().ToList()
            Close(f)
        Next
        Environment.SetEnvironmentVariable("USB_STUB_BOARD", If(board, Nothing, "none"))
        DEV_FLG = False
        PWD_FLG = False
        Serial_No = ""
        Ui.Boxes.Clear()
        If board Then AnswerLogin(pwd)
        Dim main = GaldaRo.My.MyProject.Forms.Main_Cfg
        main.Show()
        Dim ready = If(board, " Device initialized and ready to start! ", "Running without hardware")
        Assert.True(Ui.Pump(8000, Function() main.TSS_lbl_info.Text = ready), main.TSS_lbl_info.Text & " " & String.Join("|", Ui.Boxes))
        Return main
    End Function

    ''' <summary>Closes the window and lets the stand-in's thread of its board manager end.</summary>
    Public Sub Close(ByVal main As Main_Cfg)
        If Not main.IsDisposed Then main.Close()
        Ui.Pump(300)
    End Sub

End Module
