' Draws a loaded P3dLod model into a PictureBox with Managed DirectX Direct3D. InitializeGraphics
' has to run first. It creates the device, falling back from hardware vertex processing to
' software vertex processing and then to the reference rasterizer. It then loads textures, fills
' vertex buffers grouped by texture index, reorders those groups by alpha depth, and sets up the
' material and lights. Render then draws every group through a view and projection built from a
' TrenderSettings instance. The parallel arrays m_Vertices, m_VerticesCount, m_Textures and
' m_TexturesAlphaDepth share one index per texture group, and clear disposes the device.
Option Strict On
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class d3dDisplay
    ''' <summary>
    ''' View options read by InitializeGraphics, Render and SetupMatrices. FOV equal to 1 selects a
    ''' perspective projection and any other value an orthographic one. angleX and angleY are
    ''' rotation angles in radians, and wScale multiplies the camera distance of 4 units.
    ''' </summary>
    Public Class TrenderSettings
        Public pic3d As PictureBox
        Public FOV As Integer = 1
        Public View As String = "P"
        Public wScale As Single = 1
        Public angleX As Double = 0.0#
        Public angleY As Double = 0.0#
        Public offsetX As Double = 0.0#
        Public offsetY As Double = 0.0#
        Public minScale As Integer = 0
        Public maxScale As Integer = 100
        ''' <summary>
        ''' Only read when the device is created, so a new AA value takes effect after clear and
        ''' InitializeGraphics run again.
        ''' </summary>
        Public AA As MultiSampleType = MultiSampleType.None
        Public FillMode As FillMode = FillMode.Solid
    End Class

    Public radSolid As Boolean = True
    Public radWireframe As Boolean = True
    Public chkLights As Boolean = True
    ''' <summary>
    ''' Created by InitializeGraphics and released by clear; every other method dereferences it
    ''' without a null check.
    ''' </summary>
    Private m_Device As Device = Nothing
    Private m_Vertices() As VertexBuffer
    ''' <summary>
    ''' Vertex count of each buffer, three per triangle, from which Render derives how many
    ''' triangles to draw.
    ''' </summary>
    Private m_VerticesCount() As Integer
    Private m_Textures() As Texture
    ''' <summary>
    ''' Set by CreateTextures to the number of texture-list entries; SortAlpha and Render loop over
    ''' this many groups, so the vertex arrays must be at least this long.
    ''' </summary>
    Private m_TextureCount As Integer = 0
    Private m_TexturesAlphaDepth() As Integer
    Private m_Material As Direct3D.Material

    'TEST vertexBuffer
    Private NUM_TRIANGLES As Integer
    Private NUM_POINTS As Integer

    ''' <summary>
    ''' Disposes the device so a later InitializeGraphics starts from scratch; when no device exists
    ''' it does nothing.
    ''' </summary>
    Public Sub clear()
        If Not (m_Device Is Nothing) Then
            m_Device.Dispose()
            m_Device = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when even the reference device cannot be created. Texture or
    ''' vertex-buffer errors show a message box, but the function still returns True.
    ''' </summary>
    Public Function InitializeGraphics( _
    ByVal P3d As P3dLod, _
    ByVal Dir As String, _
    ByVal Rsettings As TrenderSettings) As Boolean

        NUM_TRIANGLES = P3d.TriangleCount
        NUM_POINTS = NUM_TRIANGLES * 3


        ' Initialize Direct3D here

        ' Set up presentation parameters for windowed mode (as opposed to "exclusive" mode, which
        ' fills the whole screen and can only by used by DirectX games)
        Dim d3Dpp As New PresentParameters()
        d3Dpp.Windowed = True
        d3Dpp.SwapEffect = SwapEffect.Discard
        ' The automatically created 16-bit depth buffer is what ZBufferEnable below relies on;
        ' without it depth testing has no buffer.
        d3Dpp.EnableAutoDepthStencil = True
        d3Dpp.AutoDepthStencilFormat = DepthFormat.D16
        d3Dpp.MultiSample = Rsettings.AA

        ' Three attempts in falling capability. Each later attempt runs only while m_Device is
        ' still Nothing, and failures of the first two are swallowed silently.
        Try 'HAL, Hardware vertex processing
            m_Device = New Device( _
                                 0, _
                                 Direct3D.DeviceType.Hardware, _
                                 Rsettings.pic3d, _
                                 CreateFlags.HardwareVertexProcessing, _
                                 d3Dpp)
            Debug.WriteLine("Hardware, HardwareVertexProcessing")

        Catch
            '--> Error
        End Try
        If m_Device Is Nothing Then
            Try 'HAL, Software vertex processing
                m_Device = New Device( _
                                   0, _
                                   Direct3D.DeviceType.Hardware, _
                                   Rsettings.pic3d, _
                                   CreateFlags.SoftwareVertexProcessing, _
                                   d3Dpp)
                Debug.WriteLine("Hardware, SoftwareVertexProcessing")

            Catch
                '--> Error
            End Try
        End If
        If m_Device Is Nothing Then
            Try ' Reference rasterizer, software vertex processing
                'Create the Direct3D object.
                m_Device = New Device( _
                                   0, _
                                   Direct3D.DeviceType.Reference, _
                                   Rsettings.pic3d, _
                                   CreateFlags.SoftwareVertexProcessing, _
                                   d3Dpp)
                Debug.WriteLine("Reference, SoftwareVertexProcessing")

            Catch ex As Exception

                ' We can't even get software rendering.
                MessageBox.Show( _
                                "Error initializing Direct3D" + vbCrLf + vbCrLf + ex.Message, _
                                "Direct3D Error", _
                                MessageBoxButtons.OK)

                ' Tell the caller that initialization failed.
                Return False
            End Try
        End If

        ' Lighting uses the vertex normals together with the lights and material set up at the end
        ' of this function.
        m_Device.RenderState.Lighting = True
        m_Device.RenderState.FillMode = Rsettings.FillMode

        m_Device.RenderState.ZBufferEnable = True
        ' Triangles whose corners appear counter-clockwise on screen are discarded, so the model's
        ' winding order decides which faces are visible.
        m_Device.RenderState.CullMode = Direct3D.Cull.CounterClockwise

        m_Device.RenderState.PointSize = 4

        ' create textures
        CreateTextures(P3d, Dir)


        ' SortAlpha must come after both CreateTextures and CreateVertexBuffer, because it
        ' permutes the arrays those two fill.
        CreateVertexBuffer(P3d)
        SortAlpha()

        ' Set up material
        SetupMaterial()
        ' Set up lights
        SetupLights()

        ' Tell the caller that initialization succeeded.
        Return True

    End Function

    ''' <summary>
    ''' Makes one buffer per entry of iTextureListVertexCount, holding entry*3 vertices (an entry of
    ''' 5 gives 15). It locks every buffer, then routes each polygon's triangles into the buffer of
    ''' its texture index, advancing a per-buffer counter. An entry must be at least the number of
    ''' triangles routed to it, counting two for each quad; overruns throw and land in the Catch.
    ''' </summary>
    Public Sub CreateVertexBuffer(ByVal P3d As P3dLod)
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer
        Try

            ReDim m_Vertices(P3d.iTextureListVertexCount.Length - 1)
            ReDim m_VerticesCount(P3d.iTextureListVertexCount.Length - 1)

            Dim v()() As CustomVertex.PositionNormalTextured
            Dim counters() As Integer

            ReDim v(P3d.iTextureListVertexCount.Length - 1)
            ReDim counters(P3d.iTextureListVertexCount.Length - 1)

            For k = 0 To m_Vertices.Length - 1
                m_Vertices(k) = New Microsoft.DirectX.Direct3D.VertexBuffer( _
                       GetType(CustomVertex.PositionNormalTextured), _
                           P3d.iTextureListVertexCount(k) * 3, _
                           m_Device, _
                           Usage.None, _
                           CustomVertex.PositionNormalTextured.Format, _
                           Pool.Default)


                ' Lock maps the whole buffer as an array, and writes into v(k) stay in the buffer
                ' until Unlock below.
                v(k) = CType(m_Vertices(k).Lock(0, LockFlags.None), CustomVertex.PositionNormalTextured())
                m_VerticesCount(k) = P3d.iTextureListVertexCount(k) * 3
                counters(k) = 0

            Next

            ' Scratch corners reused for every triangle, with only indices 0 to 2 written: v1
            ' holds positions, v2 normals, and v3 UVs in X and Y.
            Dim v1(3) As Tcoords
            Dim v2(3) As Tcoords
            Dim v3(3) As Tcoords
            For j = 0 To 3
                v1(j) = New Tcoords
                v2(j) = New Tcoords
                v3(j) = New Tcoords
            Next j
            Dim Polygon As p3dPolygon
            Dim p2 As Integer

            For i = 0 To CInt(P3d.iPolygonCount - 1)

                Polygon = P3d.Polygons(i)

                For j = 0 To 2
                    v1(j) = P3d.Vertice( _
                                  CInt(Polygon.Vertice(j).iVertexIndex)).coords
                    v2(j) = P3d.Normals( _
                                  CInt(Polygon.Vertice(j).iNormalIndex)).coords
                    v3(j).X = Polygon.Vertice(j).U
                    v3(j).Y = Polygon.Vertice(j).V
                Next

                addTriangle( _
                            v(Polygon.iTextureIndex), _
                            counters(Polygon.iTextureIndex), _
                            v1, v2, v3)

                ' A quad 0-1-2-3 is split into triangles 0,1,2 and 0,2,3. p2 maps j = 0, 1, 2 to
                ' corners 0, 2, 3. Polygons with any other vertex count contribute only the first
                ' triangle.
                If Polygon.iVertexCount = 4 Then

                    For j = 0 To 2
                        If j < 1 Then
                            p2 = j
                        Else
                            p2 = j + 1
                        End If
                        v1(j) = P3d.Vertice( _
                                      CInt(Polygon.Vertice(p2).iVertexIndex)).coords
                        v2(j) = P3d.Normals( _
                                      CInt(Polygon.Vertice(p2).iNormalIndex)).coords

                        v3(j).X = Polygon.Vertice(p2).U
                        v3(j).Y = Polygon.Vertice(p2).V
                    Next


                    addTriangle( _
                        v(Polygon.iTextureIndex), _
                        counters(Polygon.iTextureIndex), _
                        v1, v2, v3)
                End If

            Next

            For k = 0 To m_Vertices.Length - 1
                m_Vertices(k).Unlock()
            Next k


        Catch ex As Exception
            ' i shows the polygon index being processed when the failure happened.
            MsgBox("Error CreateVertexBuffer: " & ex.Message & " " & i, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub


    ''' <summary>
    ''' Builds each path as Dir followed by the list entry, so Dir must end with a path separator.
    ''' Entries of "&lt;unmapped&gt;", missing files and extensions other than paa, pac, jpg or jpeg
    ''' leave the texture slot Nothing. The extension match is case-sensitive, so "JPG" is not
    ''' loaded.
    ''' </summary>
    Private Sub CreateTextures(ByVal P3d As P3dLod, ByVal Dir As String)
        Dim path As String
        ReDim m_Textures(P3d.strTextureList.Length - 1)
        ReDim m_TexturesAlphaDepth(P3d.strTextureList.Length - 1)
        Dim i As Integer
        For i = 0 To m_Textures.Length - 1
            If P3d.strTextureList(i) <> "<unmapped>" Then
                path = Dir & P3d.strTextureList(i)
                If File.Exists(path) Then
                    Try
                        ' Takes the text after the last dot, e.g. "a_co.paa" gives "paa". With no
                        ' dot, LastIndexOf returns -1 and the whole path is compared.
                        Select Case path.Substring(path.LastIndexOf(".") + 1, path.Length - path.LastIndexOf(".") - 1)
                            Case "paa", "pac"
                                Dim Paa As New Paa
                                Paa.FileName = path
                                Paa.ReadFromPaa()
                                ' The first mip level is re-encoded as an in-memory BMP, because
                                ' TextureLoader reads that format but not paa or pac.
                                Dim bmp As Bitmap = Paa.GetBitmap(0)
                                Dim stream As New System.IO.MemoryStream
                                bmp.Save(stream, Imaging.ImageFormat.Bmp)
                                stream.Seek(0, SeekOrigin.Begin)
                                m_Textures(i) = TextureLoader.FromStream(m_Device, stream)
                                stream.Close()
                                bmp.Dispose()
                                ' The first mip level's alpha depth is what SortAlpha orders by.
                                ' jpg and jpeg textures, missing files and unmapped entries all
                                ' keep depth 0.
                                m_TexturesAlphaDepth(i) = Paa.MipMaps(0).AlphaDepth
                            Case "jpg", "jpeg"
                                m_Textures(i) = TextureLoader.FromFile(m_Device, path, 0, 0, 1, Usage.None, Direct3D.Format.A8B8G8R8, Pool.Default, Direct3D.Filter.None, Direct3D.Filter.None, &HFFFF)
                                m_TexturesAlphaDepth(i) = 0
                        End Select
                    Catch ex As Exception
                        MsgBox("Error Texture: " & ex.Message, MsgBoxStyle.Critical, "Error...")
                    End Try
                Else
                    m_Textures(i) = Nothing
                    m_TexturesAlphaDepth(i) = 0
                End If

            Else
                m_Textures(i) = Nothing
            End If
        Next

        ' After the For loop, i is one past the last index, so three entries give i = 3.
        m_TextureCount = i
    End Sub

    ''' <summary>
    ''' Orders the groups by ascending alpha depth, so depth 0 groups are drawn before translucent
    ''' ones. Every swap moves all four arrays together to keep them aligned. Depths [8,0,1] become
    ''' [0,8,1] at txt1 = 0, then [0,1,8] at txt1 = 1. Equal depths are not kept in their original
    ''' order.
    ''' </summary>
    Public Sub SortAlpha()
        Dim txt1 As Integer
        Dim txt2 As Integer

        For txt1 = 0 To m_TextureCount - 1
            For txt2 = txt1 To m_TextureCount - 1
                If m_TexturesAlphaDepth(txt1) > m_TexturesAlphaDepth(txt2) Then
                    'SWAP ALL
                    Dim vert As VertexBuffer = m_Vertices(txt1)
                    Dim vertCount As Integer = m_VerticesCount(txt1)
                    Dim text As Texture = m_Textures(txt1)
                    Dim depth As Integer = m_TexturesAlphaDepth(txt1)

                    m_Vertices(txt1) = m_Vertices(txt2)
                    m_VerticesCount(txt1) = m_VerticesCount(txt2)
                    m_Textures(txt1) = m_Textures(txt2)
                    m_TexturesAlphaDepth(txt1) = m_TexturesAlphaDepth(txt2)

                    m_Vertices(txt2) = vert
                    m_VerticesCount(txt2) = vertCount
                    m_Textures(txt2) = text
                    m_TexturesAlphaDepth(txt2) = depth
                End If

            Next
        Next

    End Sub

    Public Sub Render( _
    ByVal Rsettings As TrenderSettings)

        Dim txt As Integer

        ' Clear the scene
        m_Device.Clear(ClearFlags.ZBuffer Or ClearFlags.Target, System.Drawing.Color.Gray, 1.0F, 0)

        ' Begin the scene
        m_Device.BeginScene()

        m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MinFilter, Direct3D.TextureFilter.Anisotropic)
        m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MipFilter, Direct3D.TextureFilter.Linear)
        m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MaxAnisotropy, 50)
        m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MagFilter, 5)

        ' Point fill mode is drawn as Solid here, while InitializeGraphics passes it to the device
        ' unchanged.
        Select Case Rsettings.FillMode
            Case Direct3D.FillMode.WireFrame
                m_Device.RenderState.FillMode = Direct3D.FillMode.WireFrame
            Case Direct3D.FillMode.Solid
                m_Device.RenderState.FillMode = Direct3D.FillMode.Solid
            Case Direct3D.FillMode.Point
                m_Device.RenderState.FillMode = Direct3D.FillMode.Solid
        End Select

        SetupMatrices(Rsettings)

        m_Device.VertexFormat = CustomVertex.PositionNormalTextured.Format

        m_Device.Material = m_Material

        ' The blend gives source*alpha + destination*(1-alpha). Because SortAlpha puts translucent
        ' groups last, they blend over the groups already drawn.
        m_Device.RenderState.SourceBlend = Blend.SourceAlpha
        m_Device.RenderState.DestinationBlend = Blend.InvSourceAlpha
        m_Device.RenderState.AlphaBlendEnable = True
        m_Device.RenderState.UseWBuffer = True

        For txt = 0 To m_TextureCount - 1

            ' The buffer layout must match the PositionNormalTextured format set above. A Nothing
            ' texture unbinds stage 0, so that group draws without a texture.
            m_Device.SetStreamSource(0, m_Vertices(txt), 0)
            m_Device.SetTexture(0, m_Textures(txt))

            ' Vertex counts are multiples of three, so the division is exact: 15 vertices give 5
            ' triangles.
            m_Device.DrawPrimitives( _
                 PrimitiveType.TriangleList, _
                 0, CInt(m_VerticesCount(txt) / 3))


        Next

        ' End the scene
        m_Device.EndScene()

        m_Device.Present()
    End Sub

    ''' <summary>
    ''' Builds a Y rotation, then an X rotation, then an X/Y offset, then a left-handed look-at from
    ''' (0,0,-4*wScale) toward the origin, and stores the product as the View transform. The World
    ''' transform is left unchanged. Both branches rebuild the same view matrix, and only the
    ''' projection differs. Height is divided as Double, so a zero-height PictureBox gives an
    ''' infinite or NaN aspect rather than an exception.
    ''' </summary>
    Private Sub SetupMatrices( _
    ByVal Rsettings As TrenderSettings)
        Dim matWorld As Matrix = New Matrix()

        Dim wRatio As Double
        'World 
        matWorld = Matrix.RotationY(CSng(Rsettings.angleY))
        matWorld.Multiply(Matrix.RotationX(CSng(Rsettings.angleX)))
        matWorld.Multiply(Matrix.Translation(CSng(Rsettings.offsetX), CSng(Rsettings.offsetY), 0.0F))
        ' Set up camera
        Dim vEyePt As Vector3 = New Vector3(0.0F * Rsettings.wScale, 0.0F * Rsettings.wScale, -4.0F * Rsettings.wScale)
        Dim vLookatPt As Vector3 = New Vector3(0.0F, 0.0F, 0.0F)
        Dim vUpVec As Vector3 = New Vector3(0.0F, 1.0F, 0.0F)
        matWorld.Multiply(Matrix.LookAtLH(vEyePt, vLookatPt, vUpVec))

        wRatio = Rsettings.pic3d.Width / Rsettings.pic3d.Height

        If Rsettings.FOV = 1 Then
            matWorld = Matrix.RotationY(CSng(Rsettings.angleY))
            matWorld.Multiply(Matrix.RotationX(CSng(Rsettings.angleX)))
            matWorld.Multiply(Matrix.Translation(CSng(Rsettings.offsetX), CSng(Rsettings.offsetY), 0.0F))
            ' Set up camera
            vEyePt = New Vector3(0.0F * Rsettings.wScale, 0.0F * Rsettings.wScale, -4.0F * Rsettings.wScale)
            vLookatPt = New Vector3(0.0F, 0.0F, 0.0F)
            vUpVec = New Vector3(0.0F, 1.0F, 0.0F)
            matWorld.Multiply(Matrix.LookAtLH(vEyePt, vLookatPt, vUpVec))
            'Perspective
            m_Device.Transform.Projection = Matrix.PerspectiveFovLH(CSng(System.Math.PI / 4), CSng(wRatio), 0.1F, 1000.0F)
        Else

            matWorld = Matrix.RotationY(CSng(Rsettings.angleY))
            matWorld.Multiply(Matrix.RotationX(CSng(Rsettings.angleX)))
            matWorld.Multiply(Matrix.Translation(CSng(Rsettings.offsetX), CSng(Rsettings.offsetY), 0.0F))
            ' Set up camera
            vEyePt = New Vector3(0.0F * Rsettings.wScale, 0.0F * Rsettings.wScale, -4.0F * Rsettings.wScale)
            vLookatPt = New Vector3(0.0F, 0.0F, 0.0F)
            vUpVec = New Vector3(0.0F, 1.0F, 0.0F)
            matWorld.Multiply(Matrix.LookAtLH(vEyePt, vLookatPt, vUpVec))
            'Orthogonal
            m_Device.Transform.Projection = Matrix.OrthoRH(CSng(wRatio), 1, 10, -10)
        End If

        m_Device.Transform.View = matWorld


    End Sub


    ''' <summary>
    ''' White diffuse and ambient let the light and texture colours through unchanged.
    ''' </summary>
    Private Sub SetupMaterial()
        m_Material = New Direct3D.Material
        m_Material.Diffuse = Color.White
        m_Material.Ambient = Color.White
    End Sub

    ''' <summary>
    ''' Writes the triangle v1, v2, v3 (positions, normals, UVs in X and Y) at counter and
    ''' moves counter on by three.
    ''' </summary>
    Private Sub addTriangle(ByVal vertices() As CustomVertex.PositionNormalTextured, ByRef counter As Integer, ByVal v1() As Tcoords, ByVal v2() As Tcoords, ByVal v3() As Tcoords)
        ' counter is ByRef and the caller passes an array element, so the advance is stored in
        ' counters(k) and the next triangle for that texture follows on.
        For j As Integer = 0 To 2
            vertices(counter) = New CustomVertex.PositionNormalTextured(v1(j).X, v1(j).Y, v1(j).Z, v2(j).X, v2(j).Y, v2(j).Z, v3(j).X, v3(j).Y)
            counter += 1
        Next
    End Sub

    ''' <summary>
    ''' Two white directional lights mirrored in X, plus gray ambient. Direction is the way the
    ''' light travels, so faces whose normals point against it are lit most. Unlit faces keep the
    ''' gray ambient times the white material ambient.
    ''' </summary>
    Private Sub SetupLights()

        ' Turn on the 0th light
        m_Device.Lights(0).Type = LightType.Directional
        m_Device.Lights(0).Diffuse = Color.White
        m_Device.Lights(0).Ambient = Color.White
        m_Device.Lights(0).Direction = New Vector3(0.5!, 1.0!, 0.5!)
        m_Device.Lights(0).Enabled = True

        ' Turn on the 1st light
        m_Device.Lights(1).Type = LightType.Directional
        m_Device.Lights(1).Diffuse = Color.White
        m_Device.Lights(1).Ambient = Color.White
        m_Device.Lights(1).Direction = New Vector3(-0.5!, 1.0!, 0.5!)
        m_Device.Lights(1).Enabled = True

        ' Turn on ambient lighting 
        m_Device.RenderState.Ambient = Color.Gray

    End Sub

End Class
