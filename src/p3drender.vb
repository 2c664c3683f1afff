' Draws a P3D level of detail with Managed DirectX into a PictureBox, grouping its triangles by
' texture and by an idHS slot from 0 to 3. LoadP3dLod must run first: it fills the per-texture,
' per-slot vertex lists that D3D_InitDevice then turns into vertex buffers, next to three Direct3D
' textures per P3D texture. D3D_Render rebuilds the view and projection from D3D_Settings each
' frame and draws the buffers in ascending alphaDepth order of their textures. ShowIndex decides
' which slots are drawn, and Checker picks the texture variant. D3D_ClearDevice releases the
' device, after which D3D_Render does nothing.
Imports Microsoft.VisualBasic

Imports System.Math
Imports System.Diagnostics
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class p3dRender
    Public Class D3Dsettings
        Public pic3d As PictureBox
        ''' <summary>
        ''' A value of 1 selects the perspective projection in D3D_InitMatrices; any other value
        ''' selects the orthographic one.
        ''' </summary>
        Public FOV As Integer = 1
        ''' <summary>
        ''' Multiplies the camera distance, which is 4 * wScale units in front of the origin.
        ''' </summary>
        Public wScale As Single = 1.0
        Public angleX As Double = 0
        Public angleY As Double = 0
        Public LightAngleY As Double = 0
        Public offsetX As Double = 0
        Public offsetY As Double = 0
        Public minScale As Integer = 0
        Public maxScale As Integer = 100
        Public AA As MultiSampleType = MultiSampleType.None
        Public FillMode As FillMode = FillMode.Solid
        Public ShowHiddenFaces As Boolean = False
        ''' <summary>
        ''' Index 0 to 2 into each texture's variants in D3D_Textures, passed to GetBmp when the
        ''' textures are built.
        ''' </summary>
        Public Checker As Integer = 0
        Public ShowSelectedFaces As Boolean = False
        Public ShowLight As Boolean = False
        Public viewMatrix As Matrix
        Public SelectedTexture As String = ""
        Public ShowSelectedTexture As Boolean = False
    End Class
    Private p3d_Lod As P3dLod
    ''' <summary>
    ''' Indexed as texture, then idHS slot 0 to 3, then vertex; each innermost list is a triangle
    ''' list of three vertices per triangle.
    ''' </summary>
    Private p3d_Vertice()()() As p3dRenderVertex
    Private p3d_Textures() As P3dTexture

    Public D3D_Settings As New D3Dsettings
    Private D3D_Device As Device
    Private D3D_Material As Material

    ''' <summary>
    ''' Flattened to index 4 * texture + idHS, so texture 2 slot 1 is buffer 9; D3D_VerticeCount
    ''' uses the same index.
    ''' </summary>
    Private D3D_Vertice() As VertexBuffer
    Private D3D_VerticeCount() As Integer
    Private D3D_Textures()() As Texture
    ''' <summary>
    ''' Texture indices sorted by ascending alphaDepth, which is the draw order used by D3D_Render.
    ''' </summary>
    Private D3D_TexturesOrder() As Integer

    Private Sub D3D_InitLights()
        Try
            With D3D_Device
                Dim angleX As Double = D3D_Settings.LightAngleY
                ' The two lights sit 2π/5 (72°) either side of LightAngleY. At angle 0 their
                ' directions are about (30.9, 100, 95.1) and (30.9, 100, -95.1).
                Dim offset As Double = PI / 5 * 2

                .Lights(0).Type = LightType.Directional
                .Lights(0).Diffuse = Color.White
                .Lights(0).Ambient = Color.White
                .Lights(0).Direction = New Vector3(100 * Cos(angleX + offset), 100, 100 * Sin(angleX + offset))
                .Lights(0).Enabled = True
                offset = -offset

                .Lights(1).Type = LightType.Directional
                .Lights(1).Diffuse = Color.White
                .Lights(1).Ambient = Color.White
                .Lights(1).Direction = New Vector3(100 * Cos(angleX + offset), 100, 100 * Sin(angleX + offset))
                .Lights(1).Enabled = True

                .RenderState.Ambient = Color.Gray
                ' This replaces the Lighting = True set in D3D_InitDevice, so faces are lit only
                ' when ShowLight is on.
                .RenderState.Lighting = D3D_Settings.ShowLight
            End With
        Catch ex As Exception
            MsgBox("Error P3dRender.D3D_InitLights: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    Private Sub D3D_InitMatrices()
        Try
            With D3D_Settings
                Dim m As Matrix
                ' Width over height, for example 800 / 600 = 1.333; the same ratio sets the
                ' perspective aspect and the orthographic width.
                Dim ratio As Double = .pic3d.Width / .pic3d.Height

                If .FOV = 1 Then
                    ' The products apply in this order: rotate about the model origin, pan by the
                    ' offsets, then look from (0, 0, -4 * wScale) toward the origin.
                    m = Matrix.RotationY(.angleY)
                    m.Multiply(Matrix.RotationX(.angleX))
                    m.Multiply(Matrix.Translation(.offsetX, .offsetY, 0))
                    m.Multiply(Matrix.LookAtLH(New Vector3(0 * .wScale, 0 * .wScale, -4 * .wScale), New Vector3(0, 0, 0), New Vector3(0, 1, 0)))
                    ' Uses a 45° vertical field of view and keeps depths between 0.1 and 1000.
                    D3D_Device.Transform.Projection = Matrix.PerspectiveFovLH(CSng(PI / 4), CSng(ratio), 0.1, 1000.0!)
                Else
                    m = Matrix.RotationY(.angleY)
                    m.Multiply(Matrix.RotationX(.angleX))
                    m.Multiply(Matrix.Translation(.offsetX, .offsetY, 0))
                    m.Multiply(Matrix.LookAtLH(New Vector3(0 * .wScale, 0 * .wScale, -4 * .wScale), New Vector3(0, 0, 0), New Vector3(0, 1, 0)))
                    ' The orthographic volume is ratio by 1, for example 1.333 by 1 for an 800x600
                    ' box. The camera distance therefore does not change the apparent size here.
                    D3D_Device.Transform.Projection = Matrix.OrthoRH(CSng(ratio), 1, 10.0!, -10.0!)
                End If

                D3D_Device.Transform.View = m

            End With
        Catch ex As Exception
            MsgBox("Error P3dRender.D3D_InitMatrices: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    Private Sub D3D_LoadTextureOrder()
        'create order of textures
        ReDim D3D_TexturesOrder(p3d_Textures.Length - 1)
        For i As Integer = 0 To p3d_Textures.Length - 1
            D3D_TexturesOrder(i) = i
        Next

        'sort order
        Dim aTextureAlphaDepths() As Integer
        ReDim aTextureAlphaDepths(p3d_Textures.Length - 1)
        For i As Integer = 0 To aTextureAlphaDepths.Length - 1
            aTextureAlphaDepths(i) = p3d_Textures(i).alphaDepth
        Next
        ' Sorts the indices using the depths as keys, so depths (8, 0, 1) give the order (1, 2,
        ' 0). Textures with equal depths can come out in any relative order.
        Array.Sort(aTextureAlphaDepths, D3D_TexturesOrder)

    End Sub
    Public Sub D3D_LoadTextures()
        Try
            If Not D3D_Device Is Nothing Then
                Dim iPic, iSkin As Integer

                'texture positions in 2d and 3d window
                ReDim D3D_Textures(p3d_Textures.Length - 1)
                For i As Integer = 0 To D3D_Textures.Length - 1
                    ReDim D3D_Textures(i)(2)
                Next


                For iPic = 0 To p3d_Textures.Length - 1

                    'texture sub pics (checker)
                    For iSkin = 0 To 2
                        Dim ms As New IO.MemoryStream
                        With p3d_Textures(iPic).GetBmp(iSkin)
                            .Save(ms, Drawing.Imaging.ImageFormat.Bmp)
                        End With
                        ' Save leaves the stream at its end, and the loader reads from the current
                        ' position, so the stream is rewound first.
                        ms.Seek(0, IO.SeekOrigin.Begin)
                        D3D_Textures(iPic)(iSkin) = TextureLoader.FromStream(D3D_Device, ms)
                    Next
                Next
            End If
            ' Runs even when there is no device, so the draw order exists for any texture list
            ' that LoadP3dLod has set.
            D3D_LoadTextureOrder()
        Catch ex As Exception
            MsgBox("Error P3dRender.D3D_LoadTextures: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    Public Function D3D_InitDevice() As Boolean
        Dim pp As New PresentParameters
        pp.Windowed = True
        ' Multisampling requires the discard swap effect.
        pp.SwapEffect = SwapEffect.Discard
        pp.EnableAutoDepthStencil = True
        pp.AutoDepthStencilFormat = DepthFormat.D16
        pp.MultiSample = D3D_Settings.AA

        Try
            ' Tries hardware vertex processing, then software vertex processing, then the
            ' reference rasterizer. Only a failure of the last step is reported, and it makes the
            ' function return False.
            D3D_Device = New Device(0, DeviceType.Hardware, D3D_Settings.pic3d, CreateFlags.HardwareVertexProcessing, pp)
            Debug.WriteLine("Hardware, HardwareVertexProcessing")
        Catch
        End Try

        If D3D_Device Is Nothing Then
            Try
                D3D_Device = New Device(0, DeviceType.Hardware, D3D_Settings.pic3d, CreateFlags.SoftwareVertexProcessing, pp)
                Debug.WriteLine("Hardware, SoftwareVertexProcessing")
            Catch
            End Try
        End If
        If D3D_Device Is Nothing Then
            Try
                D3D_Device = New Microsoft.DirectX.Direct3D.Device(0, DeviceType.Reference, D3D_Settings.pic3d, CreateFlags.SoftwareVertexProcessing, pp)
                Debug.WriteLine("Reference, SoftwareVertexProcessing")
            Catch ex As Exception
                MessageBox.Show("Error initializing Direct3D" & vbCrLf & vbCrLf & ex.Message, "Direct3D Error", MessageBoxButtons.OK)
                Return False
            End Try
        End If


        With D3D_Device
            .RenderState.Lighting = True
            .RenderState.FillMode = D3D_Settings.FillMode
            .RenderState.ZBufferEnable = True
            ' Counter-clockwise triangles are culled. LoadPolygon stores each polygon's vertices
            ' in reverse order, which decides the winding that stays visible.
            .RenderState.CullMode = Cull.CounterClockwise
            .RenderState.PointSize = 4
        End With

        ' Textures come before vertex buffers, and the material and lights come last. All of them
        ' read data set by LoadP3dLod.
        D3D_LoadTextures()
        D3D_LoadVertice()
        D3D_InitMaterial()
        D3D_InitLights()

        Return True

    End Function
    ''' <summary>
    ''' Returns False when the texture at iTextureOld or the slot is filtered out. With
    ''' ShowHiddenFaces off and ShowSelectedFaces on, only slot 0 of the texture named
    ''' SelectedTexture passes. The iTexture parameter is not read.
    ''' </summary>
    Private Function ShowIndex(ByVal iTexture As Integer, ByVal idHS As Integer, ByVal iTextureOld As Integer) As Boolean
        'true falls, idHS und idTexture gerendert werden sollen
        Dim result As Boolean = True
        ' Slots 2 and 3 are drawn only when ShowHiddenFaces is set.
        If D3D_Settings.ShowHiddenFaces = False And idHS > 1 Then
            result = False
        End If
        If D3D_Settings.ShowSelectedFaces And (idHS = 1 Or idHS = 3) Then
            result = False
        End If
        If D3D_Settings.ShowSelectedFaces And p3d_Textures(iTextureOld).strName <> D3D_Settings.SelectedTexture Then
            result = False
        End If
        If D3D_Settings.ShowSelectedTexture And p3d_Textures(iTextureOld).strName <> D3D_Settings.SelectedTexture Then
            result = False
        End If
        Return result
    End Function

    Public Sub D3D_Render(ByVal ReloadVertice As Boolean)
        If D3D_Device Is Nothing = False Then
            Try
                Dim iTexture, iTextureOld, idHS, idOrder As Integer
                With D3D_Device
                    'alles ausloeschen, neu aufbauen...
                    .Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.Gray, 1, 0)
                    .BeginScene()
                    .SetSamplerState(0, SamplerStageStates.MinFilter, TextureFilter.Anisotropic)
                    .SetSamplerState(0, SamplerStageStates.MipFilter, TextureFilter.Linear)
                    .SetSamplerState(0, SamplerStageStates.MaxAnisotropy, 50)
                    .SetSamplerState(0, SamplerStageStates.MagFilter, 5)
                    .RenderState.FillMode = D3D_Settings.FillMode
                    ' The matrices are rebuilt each frame, so changes to the angles, offsets,
                    ' scale or FOV show on the next render without any other call.
                    Call D3D_InitMatrices()
                    .VertexFormat = CustomVertex.PositionNormalTextured.Format
                    .Material = D3D_Material
                    .RenderState.SourceBlend = Blend.SourceAlpha
                    .RenderState.DestinationBlend = Blend.InvSourceAlpha
                    .RenderState.AlphaBlendEnable = True
                    .RenderState.UseWBuffer = True
                    ' Rebuilds every vertex buffer from the current polygon vertices before
                    ' drawing, for example after UVs were moved.
                    If ReloadVertice Then D3D_LoadVertice()
                    For idOrder = 0 To D3D_Textures.Length - 1
                        iTextureOld = D3D_TexturesOrder(idOrder)
                        For idHS = 0 To 3
                            ' Uses the flattened buffer index 4 * texture + idHS, as laid out by
                            ' D3D_LoadVertice.
                            iTexture = 4 * iTextureOld + idHS
                            'richtiges HS in richtiger Textur?
                            If ShowIndex(idOrder, idHS, iTextureOld) Then
                                If D3D_VerticeCount(iTexture) > 0 Then
                                    .SetStreamSource(0, D3D_Vertice(iTexture), 0)
                                    .SetTexture(0, D3D_Textures(iTextureOld)(D3D_Settings.Checker))
                                    ' Vertex counts come from LoadPolygon in whole triangles,
                                    ' three or six per polygon, so dividing by 3 gives the
                                    ' triangle count.
                                    .DrawPrimitives(PrimitiveType.TriangleList, 0, CInt(D3D_VerticeCount(iTexture) / 3))
                                End If
                            End If
                        Next
                    Next
                    ' The lights are set after the draw calls, so a change to LightAngleY or
                    ' ShowLight takes effect on the following frame.
                    Call D3D_InitLights()
                    .EndScene()
                    .Present()
                End With
            Catch ex As Exception
                MsgBox("Error p3drender.D3D_Render: " & ex.Message, MsgBoxStyle.Critical, "Error...")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' One vertex buffer per texture and idHS slot, at index 4 * texture + idHS, filled from the
    ''' polygon vertices so that moved UVs show on the next load.
    ''' </summary>
    Private Sub D3D_LoadVertice()
        ' Buffers from the last load are disposed before the arrays are reallocated.
        If Not D3D_Vertice Is Nothing Then
            For Each vb As VertexBuffer In D3D_Vertice
                If Not vb Is Nothing Then vb.Dispose()
            Next
        End If
        ReDim D3D_Vertice(4 * p3d_Vertice.Length - 1)
        ReDim D3D_VerticeCount(4 * p3d_Vertice.Length - 1)
        For iTexture As Integer = 0 To p3d_Vertice.Length - 1
            For idHS As Integer = 0 To 3
                Dim list() As p3dRenderVertex = p3d_Vertice(iTexture)(idHS)
                ' A slot with no vertices keeps a Nothing buffer and a count of 0, so D3D_Render
                ' skips it.
                If Not list Is Nothing Then
                    Dim vb As New VertexBuffer(GetType(CustomVertex.PositionNormalTextured), list.Length, D3D_Device, Usage.None, CustomVertex.PositionNormalTextured.Format, Pool.Default)
                    Dim verts() As CustomVertex.PositionNormalTextured = vb.Lock(0, LockFlags.None)
                    For i As Integer = 0 To list.Length - 1
                        ' Position, normal and texture coordinates all come from the polygon
                        ' vertex object; the vertex and normal fields of p3dRenderVertex are not
                        ' read here.
                        verts(i) = list(i).UV.GetCustomVertex
                    Next
                    ' Writes made to the locked array go into the buffer on Unlock.
                    vb.Unlock()
                    D3D_Vertice(4 * iTexture + idHS) = vb
                    D3D_VerticeCount(4 * iTexture + idHS) = list.Length
                End If
            Next
        Next
    End Sub
    Private Sub D3D_InitMaterial()
        ' A white diffuse and ambient material leaves the colour of the lit surface to the white
        ' lights and the gray ambient level.
        D3D_Material = New Material
        D3D_Material.Diffuse = Color.White
        D3D_Material.Ambient = Color.White
    End Sub

    Public Function D3D_RenderLoaded() As Boolean
        ' True once D3D_InitDevice has created a device, and false again after D3D_ClearDevice.
        Return Not D3D_Device Is Nothing
    End Function
    Public Sub D3D_ClearDevice()
        If D3D_Device Is Nothing = False Then
            D3D_Device.Dispose()
            D3D_Device = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Bundles one polygon vertex with its position and normal as gathered by LoadVertex.
    ''' </summary>
    Public Class p3dRenderVertex
        Public vertex As p3dVertex
        Public normal As p3dNormal
        Public UV As p3dPolygonVertex
    End Class
    ''' <summary>
    ''' Appends one entry, growing the array by one each time. It is passed ByRef so that a Nothing
    ''' slot in p3d_Vertice receives the new array.
    ''' </summary>
    Private Sub LoadVertex(ByRef Array() As p3dRenderVertex, ByVal vertex As p3dPolygonVertex)
        Try
            If Array Is Nothing Then
                ReDim Array(0)
            Else
                ' A length of 3 becomes 4, and the new vertex goes at index 3.
                ReDim Preserve Array(Array.Length)
            End If
            Dim m As New p3dRenderVertex
            m.vertex = vertex.MyVertex
            m.normal = vertex.MyNormal()
            m.UV = vertex
            Array(Array.Length - 1) = m
        Catch ex As Exception
            MsgBox("Error P3dRender.LoadVertex: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    Private Sub LoadPolygon(ByRef poly As p3dPolygon)
        Try
            Dim idHS As Integer = poly.GetidHS()
            Dim iTexture As Integer = 0
            For iTex As Integer = 0 To p3d_Textures.Length - 1
                ' The last texture with a matching name wins. A polygon whose texture name matches
                ' none falls into texture 0.
                If p3d_Textures(iTex).strName = poly.StrTextureName Then iTexture = iTex
            Next

            ' Stores vertices 2, 1, 0, reversing the polygon's order. A quad adds a second
            ' triangle of 3, 2, 0, so both triangles share the edge from vertex 2 to vertex 0.
            For i As Integer = 2 To 0 Step -1
                ' An idHS outside 0 to 3 throws here, and the Catch below reports it.
                LoadVertex(p3d_Vertice(iTexture)(idHS), poly.Vertice(i))
            Next
            If poly.iVertexCount = 4 Then
                LoadVertex(p3d_Vertice(iTexture)(idHS), poly.Vertice(3))
                LoadVertex(p3d_Vertice(iTexture)(idHS), poly.Vertice(2))
                LoadVertex(p3d_Vertice(iTexture)(idHS), poly.Vertice(0))
            End If
        Catch ex As Exception
            MsgBox("Error P3dRender.LoadPolygon: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try

    End Sub
    ''' <summary>
    ''' Only fills the CPU-side lists. The GPU buffers change on the next D3D_InitDevice or
    ''' D3D_Render(True).
    ''' </summary>
    Public Sub LoadP3dLod(ByRef lod As P3dLod, ByRef textures() As P3dTexture)
        Dim iTex As Integer
        Try
            iTex = textures.Length - 1

            p3d_Lod = lod
            ' The texture references go into a new array of this class, so resizing the caller's
            ' array later leaves these unchanged.
            ReDim p3d_Textures(iTex)

            For i As Integer = 0 To iTex
                p3d_Textures(i) = textures(i)
            Next


            ' Every texture gets four empty slots before the polygons are added, which clears
            ' vertices from an earlier load.
            ReDim p3d_Vertice(iTex)
            For i As Integer = 0 To iTex
                ReDim p3d_Vertice(i)(3)
            Next

            For Each poly As p3dPolygon In lod.Polygons
                LoadPolygon(poly)
            Next

        Catch ex As Exception
            MsgBox("Error P3dRender.LoadP3dLod: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    Public Function P3dLoaded() As Boolean
        ' True as soon as LoadP3dLod has assigned a lod, even if the polygon loading after that
        ' failed.
        Return p3d_Lod Is Nothing = False
    End Function

End Class
