' Draws a shaded full-window quad and overlays a text line, repeating on a background thread. Load
' runs creaSchermo and iniziatutto before starting that thread, because mainLoop reads
' device.Viewport as soon as it starts. The loop compiles the pixel shader in fire.txt and binds
' the flame and noise textures once, then each frame uploads a time value and eight tuning fields
' as shader constants. The KeyDown handler on the form's thread selects and changes those same
' fields, and the loop reads them again on every pass.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Threading

Partial Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Six pretransformed vertices form two triangles that together cover the viewport.
    ''' </summary>
    Dim v(5) As CustomVertex.TransformedTextured
    Dim pShad As PixelShader
    Dim flame As Texture
    Dim noise As VolumeTexture
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This must finish before th.Start, since mainLoop uses device from its first line.
        creaSchermo(0, 0, 0, Me.Handle, True, False, 0, True)
        iniziatutto()
        th.Start()
    End Sub
    'ecco i parametri che utlizzeremo
    Dim sideFade As Single = 18.6
    Dim sideFadeSharpness As Single = 0.05
    Dim wobbleScale As Single = 0.03
    Dim burnSpeed As Single = 0.57
    Dim randomnessRate As Single = 0.24
    Dim yFade As Single = 0.6
    Dim xScale As Single = 1.5
    Dim yScale As Single = 0.6
    Dim parametro As Integer

    ''' <summary>
    ''' mainLoop never returns by itself, so the thread runs until Form1_Closed ends the process.
    ''' </summary>
    Dim th As New Thread(AddressOf mainLoop)
    Sub mainLoop()
        Dim f As Font
        Dim s As String
        Dim frame As Single
        With device.Viewport
            ' Arguments are x, y, z, rhw, u, v. The texture coordinates run from 1 at the left or
            ' top edge to -1 at the right or bottom. For example, the corner at (Width, Height)
            ' gets u = -1 and v = -1.
            v(0) = New CustomVertex.TransformedTextured(0, 0, 0, 1, 1, 1)
            v(1) = New CustomVertex.TransformedTextured(.Width, 0, 0, 1, -1, 1)
            v(2) = New CustomVertex.TransformedTextured(0, .Height, 0, 1, 1, -1)
            v(3) = New CustomVertex.TransformedTextured(.Width, 0, 0, 1, -1, 1)
            v(4) = New CustomVertex.TransformedTextured(.Width, .Height, 0, 1, -1, -1)
            v(5) = New CustomVertex.TransformedTextured(0, .Height, 0, 1, 1, -1)
        End With
        pShad = CompilaPixelShader(AppPath() & "\fire.txt", "main", "ps_2_0")
        flame = TextureLoader.FromFile(device, AppPath() & "\flame.tga")
        noise = TextureLoader.FromVolumeFile(device, AppPath() & "\noise.dds")
        ' The volume noise texture goes on stage 0 and the flame image on stage 1. These bindings
        ' and the shader are set once and are not reset inside the loop.
        device.SetTexture(1, flame)
        device.SetTexture(0, noise)
        device.PixelShader = pShad
        'attivo la scritta che appare sullo schermo
        f = creaFont(New System.Drawing.Font("Arial", 12))
        Do
            ' Time advances by a fixed 0.01 per drawn frame rather than by elapsed time. After 100
            ' frames it equals 1.0, so the animation speed follows the frame rate.
            frame += 0.01
            device.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Blue, 1, 0)
            device.BeginScene()
            device.VertexFormat = VertexFormats.Transformed Or VertexFormats.Texture1
            ' Register c0 holds the time and c1 to c8 hold the tuning fields. Each value is copied
            ' into all four components of its register.
            device.SetPixelShaderConstant(0, New Single() {frame, frame, frame, frame})
            device.SetPixelShaderConstant(1, New Single() {sideFade, sideFade, sideFade, sideFade})
            device.SetPixelShaderConstant(2, New Single() {sideFadeSharpness, sideFadeSharpness, sideFadeSharpness, sideFadeSharpness})
            device.SetPixelShaderConstant(3, New Single() {wobbleScale, wobbleScale, wobbleScale, wobbleScale})
            device.SetPixelShaderConstant(4, New Single() {burnSpeed, burnSpeed, burnSpeed, burnSpeed})
            device.SetPixelShaderConstant(5, New Single() {randomnessRate, randomnessRate, randomnessRate, randomnessRate})
            device.SetPixelShaderConstant(6, New Single() {yFade, yFade, yFade, yFade})
            device.SetPixelShaderConstant(7, New Single() {xScale, xScale, xScale, xScale})
            device.SetPixelShaderConstant(8, New Single() {yScale, yScale, yScale, yScale})
            'preparo la stringa che si deve stampare a video e che contiene le informazioni sulla varibile che possiamo alterare con i tasti
            Select Case parametro
                Case 0
                    s = "sideFade " & Decimal.Round(CDec(sideFade), 2)
                Case 1
                    s = "sideFadeSharpnessas " & Decimal.Round(CDec(sideFadeSharpness), 2)
                Case 2
                    s = "wobbleScaleas " & Decimal.Round(CDec(wobbleScale), 2)
                Case 3
                    s = "burnSpeedas " & Decimal.Round(CDec(burnSpeed), 2)
                Case 4
                    s = "randomnessRate " & Decimal.Round(CDec(randomnessRate), 2)
                Case 5
                    s = "yFade " & Decimal.Round(CDec(yFade), 2)
                Case 6
                    s = "xScale " & Decimal.Round(CDec(xScale), 2)
                Case 7
                    s = "yScale " & Decimal.Round(CDec(yScale), 2)
            End Select
            ' The instruction text is placed in front of the parameter label with no separator
            ' between them.
            s = "Premi su e giu per alternare il parametro, destra e sinistra per variarlo." & s
            device.DrawUserPrimitives(PrimitiveType.TriangleList, 2, v)
            ' The text is wrapped inside a 256 by 256 box at the top-left corner, after the quad
            ' has been drawn, so it appears on top.
            f.DrawText(Nothing, s, New Rectangle(0, 0, 256, 256), DrawTextFormat.WordBreak, Color.White)
            device.EndScene()
            device.Present()
        Loop
    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        End
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                ' Up moves the selection backward and wraps from 0 to 7. Down moves it forward and
                ' wraps from 7 to 0.
                parametro -= 1
                If parametro < 0 Then parametro = 7
            Case Keys.Down
                parametro += 1
                If parametro > 7 Then parametro = 0
            Case Keys.Left
                ' Left and Right change the selected field by 0.1 for sideFade, xScale and yScale,
                ' and by 0.01 for the others. No limits are applied, so a value can drop below
                ' zero. The new value reaches the shader on the next frame.
                Select Case parametro
                    Case 0
                        sideFade -= 0.1
                    Case 1
                        sideFadeSharpness -= 0.01
                    Case 2
                        wobbleScale -= 0.01
                    Case 3
                        burnSpeed -= 0.01
                    Case 4
                        randomnessRate -= 0.01
                    Case 5
                        yFade -= 0.01
                    Case 6
                        xScale -= 0.1
                    Case 7
                        yScale -= 0.1
                End Select
            Case Keys.Right
                Select Case parametro
                    Case 0
                        sideFade += 0.1
                    Case 1
                        sideFadeSharpness += 0.01
                    Case 2
                        wobbleScale += 0.01
                    Case 3
                        burnSpeed += 0.01
                    Case 4
                        randomnessRate += 0.01
                    Case 5
                        yFade += 0.01
                    Case 6
                        xScale += 0.1
                    Case 7
                        yScale += 0.1
                End Select
        End Select
    End Sub
End Class
