Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The forms share the port, the registry and the files beside the programs.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the forms as a user would: lets them run, answers their message boxes, raises their events.
''' </summary>
Public Module Gui

    Public Sub Pump(intMs As Integer)
        Dim dtmEnd As Date = Now.AddMilliseconds(intMs)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < dtmEnd
    End Sub

    ''' <summary>Lets the forms run until the condition holds; False when it does not hold in time.</summary>
    Public Function PumpUntil(objCondition As Func(Of Boolean), Optional intMs As Integer = 10000) As Boolean
        Dim dtmEnd As Date = Now.AddMilliseconds(intMs)
        Do Until objCondition()
            If Now > dtmEnd Then Return False
            Pump(20)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs the action and answers the first message box that opens within a second of it; gives
    ''' back the box's text, or Nothing when none opened.
    ''' </summary>
    Public Function Answer(objAction As Action, eResult As DialogResult) As String
        Dim strText As String = Nothing
        Dim objTimer As New Timer With {.Interval = 50}
        AddHandler objTimer.Tick,
            Sub()
                For Each objForm As Form In Application.OpenForms
                    If objForm.GetType().Name = "MessageBoxForm" Then
                        objTimer.Stop()
                        strText = CStr(objForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objForm))
                        objForm.DialogResult = eResult
                        Exit For
                    End If
                Next
            End Sub
        objTimer.Start()
        objAction()
        PumpUntil(Function() strText IsNot Nothing, 1000)
        objTimer.Dispose()
        Return strText
    End Function

    ''' <summary>Raises an event as the control itself does, through its On... method.</summary>
    Public Sub Raise(objTarget As Object, strMethod As String)
        objTarget.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objTarget, New Object() {EventArgs.Empty})
    End Sub

End Module
