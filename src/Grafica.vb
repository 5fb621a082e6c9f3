Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Creates and holds the one Direct3D device the program draws with, in the module field device,
''' and builds resources from it. creaSchermo has to run first, because iniziatutto,
''' CompilaPixelShader and creaFont all read device, which stays Nothing until then. A second call
''' to creaSchermo replaces device and leaves earlier shaders and fonts tied to the old one.
''' </summary>
Public Module Grafica
    Public device As Device

    ' Width and height 0 in a window take its client area; depth 0 keeps the desktop's format.
    Public Sub creaSchermo(ByVal larghezza As Integer, ByVal altezza As Integer, ByVal profondita As Integer, ByVal finestra As IntPtr, ByVal inFinestra As Boolean, ByVal vSync As Boolean, ByVal multiSample As Integer, ByVal zBuffer As Boolean)
        Dim pp As New PresentParameters()
        pp.Windowed = inFinestra
        pp.SwapEffect = SwapEffect.Discard
        pp.BackBufferWidth = larghezza
        pp.BackBufferHeight = altezza
        ' Only 16 and 32 choose a format; any other depth, such as 24, falls to Unknown just as 0
        ' does.
        Select Case profondita
            Case 16
                pp.BackBufferFormat = Format.R5G6B5
            Case 32
                pp.BackBufferFormat = Format.X8R8G8B8
            Case Else
                pp.BackBufferFormat = Format.Unknown
        End Select
        ' One waits for the vertical retrace at each Present, capping the frame rate at the
        ' refresh rate; Immediate presents at once.
        pp.PresentationInterval = If(vSync, PresentInterval.One, PresentInterval.Immediate)
        pp.MultiSample = CType(multiSample, MultiSampleType)
        pp.EnableAutoDepthStencil = zBuffer
        ' The format is set even without a z-buffer, but it matters only when
        ' EnableAutoDepthStencil is true.
        pp.AutoDepthStencilFormat = DepthFormat.D16
        ' Adapter 0 is the primary display adapter, and vertex processing runs on the CPU.
        device = New Device(0, DeviceType.Hardware, finestra, CreateFlags.SoftwareVertexProcessing, pp)
    End Sub

    ' Sampler 0, the noise volume, scrolls with time and repeats; sampler 1, the flame, must not.
    Public Sub iniziatutto()
        With device.SamplerState(0)
            .MinFilter = TextureFilter.Linear
            .MagFilter = TextureFilter.Linear
            .AddressU = TextureAddress.Wrap
            .AddressV = TextureAddress.Wrap
            .AddressW = TextureAddress.Wrap
        End With
        With device.SamplerState(1)
            .MinFilter = TextureFilter.Linear
            .MagFilter = TextureFilter.Linear
            .AddressU = TextureAddress.Clamp
            .AddressV = TextureAddress.Clamp
        End With
    End Sub

    Public Function CompilaPixelShader(ByVal file As String, ByVal funzione As String, ByVal profilo As String) As PixelShader
        Return New PixelShader(device, ShaderLoader.CompileShaderFromFile(file, funzione, Nothing, profilo, ShaderFlags.None))
    End Function

    ' The application's folder, which a test runner keeps even where it shadow-copies the assembly.
    Public Function AppPath() As String
        ' TrimEnd drops a trailing separator, so callers add one before a file name.
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
    End Function

    Public Function creaFont(ByVal carattere As System.Drawing.Font) As Font
        Return New Font(device, carattere)
    End Function
End Module
