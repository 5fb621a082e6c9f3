' A plain stand-in for Managed DirectX 1.1: the members that src/ calls, under their real names. Not
' a renderer: Clear, Font.DrawText and Present draw a GDI back buffer in the window, the shader
' constants are kept to be read back, and the other calls draw nothing.
Namespace Microsoft.DirectX
    Public Class GraphicsStream
        Inherits IO.MemoryStream

        Public Sub New(data As Byte())
            MyBase.New(data)
        End Sub
    End Class
End Namespace

Namespace Microsoft.DirectX.Direct3D
    Public Enum DeviceType
        Hardware
    End Enum

    Public Enum CreateFlags
        SoftwareVertexProcessing
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum Format
        Unknown
        X8R8G8B8
        R5G6B5
    End Enum

    Public Enum DepthFormat
        D16
    End Enum

    Public Enum MultiSampleType
        None
    End Enum

    Public Enum PresentInterval
        One
        Immediate
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    <Flags()> Public Enum VertexFormats
        Transformed = 4
        Texture1 = &H100
    End Enum

    Public Enum PrimitiveType
        TriangleList
    End Enum

    Public Enum DrawTextFormat
        WordBreak = 1
    End Enum

    Public Enum TextureFilter
        Linear
    End Enum

    Public Enum TextureAddress
        Wrap
        Clamp
    End Enum

    Public Enum ShaderFlags
        None
    End Enum

    Public Class InvalidCallException
        Inherits Exception
    End Class

    Public Class InvalidDataException
        Inherits Exception
    End Class

    Public Class PresentParameters
        Public Windowed, EnableAutoDepthStencil As Boolean
        Public SwapEffect As SwapEffect
        Public BackBufferWidth, BackBufferHeight As Integer
        Public BackBufferFormat As Format
        Public PresentationInterval As PresentInterval
        Public MultiSample As MultiSampleType
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Structure Viewport
        Public Width, Height As Integer
    End Structure

    Public Class CustomVertex
        Public Structure TransformedTextured
            Public Sub New(xvalue As Single, yvalue As Single, zvalue As Single, rhwvalue As Single, u As Single, v As Single)
            End Sub
        End Structure
    End Class

    Public Class SamplerStateManager
        Public MinFilter, MagFilter As TextureFilter
        Public AddressU, AddressV, AddressW As TextureAddress
    End Class

    Public Class SamplerStateManagerCollection
        Private ReadOnly samplers As New Dictionary(Of Integer, SamplerStateManager)

        Default Public ReadOnly Property Item(index As Integer) As SamplerStateManager
            Get
                If Not samplers.ContainsKey(index) Then samplers(index) = New SamplerStateManager()
                Return samplers(index)
            End Get
        End Property
    End Class

    Public Class BaseTexture
    End Class

    Public Class Texture
        Inherits BaseTexture
    End Class

    Public Class VolumeTexture
        Inherits BaseTexture
    End Class

    Public Class PixelShader
        ''' <summary>
        ''' Keeps neither the device nor the bytecode and checks nothing, whereas Managed DirectX
        ''' creates the shader on the device and fails on invalid bytecode.
        ''' </summary>
        Public Sub New(device As Device, functionToken As GraphicsStream)
        End Sub
    End Class

    Public Class Sprite
    End Class

    Public Class Include
    End Class

    Public Class Device
        Private ReadOnly window As Control
        Private ReadOnly parameters As PresentParameters
        Private ReadOnly constants(4 * 224 - 1) As Single
        Friend ReadOnly BackBuffer As Bitmap

        Public ReadOnly Property SamplerState As New SamplerStateManagerCollection()
        Public ReadOnly Property Viewport As Viewport
        Public Property PixelShader As PixelShader
        Public Property VertexFormat As VertexFormats

        Public Sub New(adapter As Integer, deviceType As DeviceType, renderWindowHandle As IntPtr, behaviorFlags As CreateFlags, ParamArray presentationParameters As PresentParameters())
            window = Control.FromHandle(renderWindowHandle)
            parameters = presentationParameters(0)
            If parameters.Windowed AndAlso parameters.BackBufferWidth = 0 Then parameters.BackBufferWidth = window.ClientSize.Width
            If parameters.Windowed AndAlso parameters.BackBufferHeight = 0 Then parameters.BackBufferHeight = window.ClientSize.Height
            BackBuffer = New Bitmap(parameters.BackBufferWidth, parameters.BackBufferHeight)
            Viewport = New Viewport With {.Width = BackBuffer.Width, .Height = BackBuffer.Height}
        End Sub

        Public Sub Clear(flags As ClearFlags, color As Color, zdepth As Single, stencil As Integer)
            If (flags And ClearFlags.ZBuffer) <> 0 AndAlso Not parameters.EnableAutoDepthStencil Then Throw New InvalidCallException()
            If (flags And ClearFlags.Target) <> 0 Then
                Using g As Graphics = Graphics.FromImage(BackBuffer)
                    g.Clear(color)
                End Using
            End If
        End Sub

        Public Sub SetPixelShaderConstant(startRegister As Integer, constantData As Single())
            Array.Copy(constantData, 0, constants, startRegister * 4, constantData.Length)
        End Sub

        Public Function GetPixelShaderSingleConstant(startRegister As Integer, constantCount As Integer) As Single()
            Dim data(constantCount * 4 - 1) As Single
            Array.Copy(constants, startRegister * 4, data, 0, data.Length)
            Return data
        End Function

        ' The render loop runs on its own thread; the window is drawn on the window's.
        Public Sub Present()
            window.Invoke(New MethodInvoker(Sub()
                                                Using g As Graphics = window.CreateGraphics()
                                                    g.DrawImage(BackBuffer, window.ClientRectangle)
                                                End Using
                                            End Sub))
        End Sub

        Public Sub SetTexture(stage As Integer, texture As BaseTexture)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub DrawUserPrimitives(primitiveType As PrimitiveType, primitiveCount As Integer, vertexStreamZeroData As Object)
        End Sub
    End Class

    Public Class Font
        Private ReadOnly device As Device
        Private ReadOnly gdiFont As System.Drawing.Font

        Public Sub New(device As Device, font As System.Drawing.Font)
            Me.device = device
            gdiFont = font
        End Sub

        Public Function DrawText(sprite As Sprite, text As String, rect As Rectangle, format As DrawTextFormat, color As Color) As Integer
            Using g As Graphics = Graphics.FromImage(device.BackBuffer), brush As New SolidBrush(color), layout As New StringFormat()
                If (format And DrawTextFormat.WordBreak) = 0 Then layout.FormatFlags = StringFormatFlags.NoWrap
                g.DrawString(text, gdiFont, brush, rect, layout)
                Return CInt(g.MeasureString(text, gdiFont, rect.Width, layout).Height)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' FromFile and FromVolumeFile only read the file, throwing when it is missing, and return an
    ''' empty texture, whereas Managed DirectX decodes the image into the texture.
    ''' </summary>
    Public NotInheritable Class TextureLoader
        Friend Shared Function ReadFile(srcFile As String) As Byte()
            If Not IO.File.Exists(srcFile) Then Throw New InvalidDataException()
            Return IO.File.ReadAllBytes(srcFile)
        End Function

        Public Shared Function FromFile(device As Device, srcFile As String) As Texture
            ReadFile(srcFile)
            Return New Texture()
        End Function

        Public Shared Function FromVolumeFile(device As Device, srcFile As String) As VolumeTexture
            ReadFile(srcFile)
            Return New VolumeTexture()
        End Function
    End Class

    Public NotInheritable Class ShaderLoader
        Public Shared Function CompileShaderFromFile(file As String, functionName As String, includeFile As Include, profile As String, flags As ShaderFlags) As GraphicsStream
            ' Returns the file's bytes as they are, without compiling, whereas Managed DirectX
            ' compiles the named function of the HLSL source for the profile and fails on compile
            ' errors.
            Return New GraphicsStream(TextureLoader.ReadFile(file))
        End Function
    End Class
End Namespace
