Imports System.IO
Imports System.Reflection
Imports System.Threading

' The forms under test share globals and the one stand-in TNC, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers
    Friend Const intStandInPort As Integer = 48515
    Private thrStandIn As Thread

    ''' <summary>
    ''' Shows Chat1's main window as the program starts it, with Chat.ini holding strIniLines and,
    ''' unless it names another, the stand-in TNC's port.
    ''' </summary>
    Friend Function OpenChat(ParamArray strIniLines() As String) As Chat1.Main
        If thrStandIn Is Nothing Then
            thrStandIn = New Thread(Sub() TNC.TNC.Main({intStandInPort.ToString}))
            thrStandIn.IsBackground = True
            thrStandIn.Start()
            Thread.Sleep(500)
        End If
        File.WriteAllLines(ChatFile("Chat.ini"), {"[ARDOP Chat]", "TCPIP Port=" & intStandInPort}.Concat(strIniLines))
        Chat1.queSessionEvents.Clear()
        Dim objMain As New Chat1.Main
        objMain.Show()
        Return objMain
    End Function

    Friend Function ChatFile(strName As String) As String
        Return Path.Combine(Application.StartupPath, strName)
    End Function

    ''' <summary>
    ''' Pumps the message loop until fncDone holds or intSeconds pass.
    ''' </summary>
    Friend Function PumpUntil(fncDone As Func(Of Boolean), Optional intSeconds As Integer = 15) As Boolean
        Dim dttEnd As Date = Now.AddSeconds(intSeconds)
        Do Until fncDone()
            If Now > dttEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs objAction on the newest open dialog of type T once it is shown, from a timer on this
    ''' thread, so a ShowDialog (or, with T Form, a message box) that the test starts next can be answered.
    ''' </summary>
    Friend Sub WhenShown(Of T As Form)(objAction As Action(Of T))
        Dim tmrDrive As New Windows.Forms.Timer
        tmrDrive.Interval = 100
        AddHandler tmrDrive.Tick, Sub()
                                      Dim objForm As T = Application.OpenForms.OfType(Of T).LastOrDefault
                                      If objForm Is Nothing OrElse Not objForm.Visible Then Exit Sub
                                      tmrDrive.Dispose()
                                      objAction(objForm)
                                  End Sub
        tmrDrive.Start()
    End Sub

    ''' <summary>
    ''' Enter in the chat window's text box, as the user presses it.
    ''' </summary>
    Friend Sub PressEnter(objMain As Chat1.Main)
        GetType(Chat1.Main).GetMethod("txtSend_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(objMain, {objMain.txtSend, New KeyEventArgs(Keys.Enter)})
    End Sub
End Module
