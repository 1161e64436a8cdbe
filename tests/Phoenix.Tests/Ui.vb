Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the tests' steps on one thread that owns every form, as the program's own UI thread
''' does, and answers the modal message boxes that the code under test opens.
''' </summary>
Public Module Ui

    Private marshal As Control
    Private closer As System.Windows.Forms.Timer

    ''' <summary>Caption and text of each message box answered, in order.</summary>
    Public ReadOnly Boxes As New List(Of String)

    ''' <summary>The button that the next message boxes are answered with.</summary>
    Public Answer As DialogResult = DialogResult.OK

    Private Sub StartThread()
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                marshal = New Control()
                                marshal.CreateControl()
                                Dim h = marshal.Handle
                                closer = New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler closer.Tick, AddressOf CloseBoxes
                                closer.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>Runs action on the UI thread and rethrows what it throws.</summary>
    Public Sub Run(ByVal action As Action)
        SyncLock Boxes
            If marshal Is Nothing Then StartThread()
        End SyncLock
        Dim err As Exception = Nothing
        marshal.Invoke(New MethodInvoker(Sub()
                                             Try
                                                 action()
                                             Catch ex As Exception
                                                 err = ex
                                             End Try
                                         End Sub))
        If err IsNot Nothing Then Throw New Exception(err.GetType().Name & ": " & err.Message, err)
    End Sub

    ''' <summary>Lets the UI thread work for ms milliseconds, or until done() holds.</summary>
    Public Function Pump(ByVal ms As Integer, Optional ByVal done As Func(Of Boolean) = Nothing) As Boolean
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            Application.DoEvents()
            If done IsNot Nothing AndAlso done() Then Return True
            Thread.Sleep(20)
        Loop
        Return done Is Nothing OrElse done()
    End Function

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Boxes.Add(f.Text & ": " & If(fld IsNot Nothing, CStr(fld.GetValue(f)), ""))
                f.DialogResult = Answer
            End If
        Next
    End Sub

End Module
