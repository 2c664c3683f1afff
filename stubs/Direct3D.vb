' A plain stand-in for Managed DirectX's Direct3D (namespace Microsoft.DirectX.Direct3D), the
' Windows-only renderer that no registry serves. The device keeps its states, vertex buffers keep
' their vertices and textures their bitmaps, but nothing is drawn: it is not a renderer.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D

    Public Enum MultiSampleType
        None
    End Enum
    Public Enum FillMode
        Point
        WireFrame
        Solid
    End Enum
    Public Enum LightType
        Directional
    End Enum
    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum
    Public Enum SamplerStageStates
        MagFilter
        MinFilter
        MipFilter
        MaxAnisotropy
    End Enum
    Public Enum TextureFilter
        None
        Point
        Linear
        Anisotropic
    End Enum
    Public Enum Filter
        None
    End Enum
    Public Enum Blend
        SourceAlpha
        InvSourceAlpha
    End Enum
    Public Enum Cull
        CounterClockwise
    End Enum
    Public Enum PrimitiveType
        TriangleList
    End Enum
    Public Enum SwapEffect
        Discard
        Flip
    End Enum
    Public Enum DepthFormat
        D16
    End Enum
    Public Enum DeviceType
        Hardware
        Reference
    End Enum
    Public Enum CreateFlags
        HardwareVertexProcessing
        SoftwareVertexProcessing
    End Enum
    Public Enum Pool
        [Default]
    End Enum
    Public Enum Usage
        None
    End Enum
    Public Enum LockFlags
        None
    End Enum
    Public Enum Format
        A8B8G8R8
    End Enum
    <Flags()> Public Enum VertexFormats
        Position = 2
        Normal = 16
        Texture1 = 256
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
        Public MultiSample As MultiSampleType
    End Class

    Public Structure Material
        Public Diffuse As Color
        Public Ambient As Color
    End Structure

    Public Class Light
        Public Type As LightType
        Public Diffuse As Color
        Public Ambient As Color
        Public Direction As Vector3
        Public Enabled As Boolean
    End Class

    Public Class LightsCollection
        Private ReadOnly items As New Dictionary(Of Integer, Light)
        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                If Not items.ContainsKey(index) Then items(index) = New Light
                Return items(index)
            End Get
        End Property
    End Class

    Public Class RenderStates
        Public Ambient As Color
        Public Lighting As Boolean
        Public FillMode As FillMode
        Public ZBufferEnable As Boolean
        Public CullMode As Cull
        Public PointSize As Single
        Public SourceBlend As Blend
        Public DestinationBlend As Blend
        Public AlphaBlendEnable As Boolean
        Public UseWBuffer As Boolean
    End Class

    Public Class Transforms
        Public View As Matrix = Matrix.Identity
        Public Projection As Matrix = Matrix.Identity
    End Class

    Namespace CustomVertex
        Public Structure PositionNormalTextured
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public X As Single, Y As Single, Z As Single
            Public Nx As Single, Ny As Single, Nz As Single
            Public Tu As Single, Tv As Single

            Public Sub New(ByVal xvalue As Single, ByVal yvalue As Single, ByVal zvalue As Single,
                           ByVal nxvalue As Single, ByVal nyvalue As Single, ByVal nzvalue As Single,
                           ByVal u As Single, ByVal v As Single)
                X = xvalue : Y = yvalue : Z = zvalue
                Nx = nxvalue : Ny = nyvalue : Nz = nzvalue
                Tu = u : Tv = v
            End Sub
        End Structure
    End Namespace

    ''' <summary>Stands in for the graphics device: it keeps what it is set to and draws nothing.</summary>
    Public Class Device
        Implements IDisposable
        Public ReadOnly RenderState As New RenderStates
        Public ReadOnly Lights As New LightsCollection
        Public ReadOnly Transform As New Transforms
        Public VertexFormat As VertexFormats
        Public Material As Material
        Private ReadOnly samplerStates As New Dictionary(Of SamplerStageStates, Integer)

        ''' <summary>
        ''' Every argument is ignored and no device is made, unlike Managed DirectX, which creates a
        ''' Direct3D device on renderWindow and throws when it cannot.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal renderWindow As Control, ByVal flags As CreateFlags, ByVal parameters As PresentParameters)
        End Sub

        Private disposed As Boolean

        ''' <summary>
        ''' Only throws once disposed; nothing is cleared, unlike Managed DirectX, which fills the
        ''' render target and depth buffer.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If disposed Then Throw New ObjectDisposedException("Device")
        End Sub
        Public Sub BeginScene()
        End Sub
        Public Sub EndScene()
        End Sub
        Public Sub Present()
        End Sub
        Public Sub SetSamplerState(ByVal stage As Integer, ByVal state As SamplerStageStates, ByVal value As Integer)
            ' The stage is ignored, so each state keeps one value for all stages, unlike Managed
            ' DirectX, which keeps sampler states per stage.
            samplerStates(state) = value
        End Sub
        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
        End Sub
        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As Texture)
        End Sub
        ''' <summary>
        ''' Draws nothing, as BeginScene, EndScene and Present do nothing, unlike Managed DirectX,
        ''' which renders the triangles from the stream source.
        ''' </summary>
        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            disposed = True
        End Sub
    End Class

    ''' <summary>Holds its vertices in an array; Lock hands out that array itself.</summary>
    Public Class VertexBuffer
        Implements IDisposable
        Private ReadOnly vertices As Array

        Public Sub New(ByVal vertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            vertices = Array.CreateInstance(vertexType, numVerts)
        End Sub
        Public Function Lock(ByVal offsetToLock As Integer, ByVal flags As LockFlags) As Array
            Return vertices
        End Function
        Public Sub Unlock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Holds the bitmap it was loaded from.</summary>
    Public Class Texture
        Implements IDisposable
        Public ReadOnly Bitmap As Bitmap
        Public Sub New(ByVal image As Bitmap)
            Bitmap = image
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Bitmap.Dispose()
        End Sub
    End Class

    Public NotInheritable Class TextureLoader
        Public Shared Function FromStream(ByVal device As Device, ByVal stream As IO.Stream) As Texture
            ' The texture keeps its own copy, so the stream may be closed afterwards.
            Using image As Image = Image.FromStream(stream)
                Return New Texture(New Bitmap(image))
            End Using
        End Function
        ''' <summary>
        ''' Only srcFile is used: size, mip levels, format, filters and colorKey are ignored, so the
        ''' bitmap keeps its own size and no colour turns transparent, unlike Managed DirectX, which
        ''' applies them.
        ''' </summary>
        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer,
                                        ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            ' Read through a stream: libgdiplus does not map the backslashes of a model's texture path.
            Using stream As IO.Stream = IO.File.OpenRead(srcFile)
                Return FromStream(device, stream)
            End Using
        End Function
    End Class

End Namespace
