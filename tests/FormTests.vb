Imports System.Reflection
Imports System.Threading
Imports Xunit

' Form1 run as Main runs it, on a thread of its own. The module's device is one per process and the
' render loop never ends, so the tests share this one form.
Public Class RunningProgram
    Public Form As Form1
    Public ReadOnly AtStart As Single()

    Public Sub New()
        Dim ui As New Thread(Sub()
                                 Form = New Form1()
                                 Application.Run(Form)
                             End Sub)
        ui.IsBackground = True
        ui.Start()
        AtStart = Registers(0.015F)
    End Sub

    ' c0 to c8 once the time in c0 has reached time. A frame sets c0 first, so those of the frame
    ' before are whole.
    Public Function Registers(time As Single) As Single()
        Dim deadline As Date = Date.Now.AddSeconds(30)
        While device Is Nothing OrElse device.GetPixelShaderSingleConstant(0, 1)(0) < time
            Assert.True(Date.Now < deadline, "the render loop drew no frame")
            Thread.Sleep(5)
        End While
        Return device.GetPixelShaderSingleConstant(0, 9)
    End Function
End Class

Public Class FormTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(program As RunningProgram)
        Me.program = program
    End Sub

    <Fact>
    Public Sub StartHandsTheShaderTheStartingValuesAndAGrowingTime()
        Dim expected As Single() = {18.6F, 0.05F, 0.03F, 0.57F, 0.24F, 0.6F, 1.5F, 0.6F}
        Dim r As Single() = program.AtStart
        Assert.True(r(0) > 0)
        For i As Integer = 0 To 35
            Assert.Equal(If(i < 4, r(0), expected(i \ 4 - 1)), r(i))
        Next
        program.Registers(r(0) + 0.015F) ' the time grows
    End Sub

    <Fact>
    Public Sub ArrowKeysChooseAndChangeTheParameters()
        Dim onKeyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The keys, the register that they change and by how much; the others stay.
        Dim cases As (keys As Keys(), register As Integer, change As Double)() = {
            ({Keys.Down, Keys.Right}, 2, 0.01),
            ({Keys.Up, Keys.Up, Keys.Left}, 8, -0.1),
            ({Keys.Down, Keys.Right}, 1, 0.1)}
        Dim before As Single() = program.Registers(0)
        For Each c In cases
            For Each k As Keys In c.keys
                program.Form.Invoke(New MethodInvoker(Sub() onKeyDown.Invoke(program.Form, New Object() {New KeyEventArgs(k)})))
            Next
            Dim after As Single() = program.Registers(program.Registers(0)(0) + 0.015F)
            For register As Integer = 1 To 8
                Assert.Equal(before(register * 4) + If(register = c.register, c.change, 0), after(register * 4), 4)
            Next
            before = after
        Next
    End Sub
End Class
