' Draws a polygon level of detail with Managed Direct3D into a picture box. LoadP3dLod sorts the
' lod's polygons into one Tmap per texture index, and each Tmap keeps four buckets by selected and
' hidden state. ReloadVertexBuffers copies each bucket into a device vertex buffer and turns that
' map's bitmap into a texture, so InitDevice must have succeeded and LoadTextures must have
' supplied a bitmap for every map index first. Render rebuilds view and projection from
' TrenderSettings on every frame and draws each map's buckets as triangle lists.
Imports Microsoft.DirectX

Partial Public Class p3dRender2

    ''' <summary>
    ''' Holds the polygons of one texture index. addPoly fills the bucket arrays,
    ''' ReloadVertexBuffers turns them into buffers, and Render draws from the face counts, so all
    ''' three rely on ClearPoly having created the arrays.
    ''' </summary>
    Public Class Tmap
        Private m_iTextureIndex As Integer = 0
        Private m_Texture As Microsoft.DirectX.Direct3D.Texture
        Private m_Texture0 As Microsoft.DirectX.Direct3D.Texture
        Private m_Texture1 As Microsoft.DirectX.Direct3D.Texture
        ''' <summary>
        ''' One buffer per bucket, at the same index as tmp_Poly; a bucket with no faces keeps
        ''' Nothing here.
        ''' </summary>
        Private m_VertexBuffer() As Microsoft.DirectX.Direct3D.VertexBuffer

        ''' <summary>
        ''' tmp_Poly(b) keeps bucket b's polygons in the order addPoly received them;
        ''' tmp_PolyFaceCount(b) counts triangles, not polygons.
        ''' </summary>
        Private tmp_Poly()() As P3dUnwrap.p3dPolygon
        Private tmp_PolyFaceCount() As Integer
        ''' <summary>
        ''' Must run before addPoly, which indexes into the bucket arrays this creates. Leaves all
        ''' four buckets empty with zero faces, and releases the map's buffers and texture.
        ''' </summary>
        Public Sub ClearPoly()
            tmp_Poly = Nothing
            tmp_PolyFaceCount = Nothing
            ' An upper bound of 3 gives slots 0 to 3; each bucket stays Nothing until addPoly puts
            ' its first polygon in it.
            ReDim tmp_Poly(3)
            ReDim tmp_PolyFaceCount(3)
            Dim i As Integer
            For i = 0 To 3
                tmp_PolyFaceCount(i) = 0
            Next

            ' The loop assumes four slots, which ReloadVertexBuffers always allocates.
            If Not m_VertexBuffer Is Nothing Then
                For i = 0 To 3
                    If Not m_VertexBuffer(i) Is Nothing Then m_VertexBuffer(i).Dispose()
                Next
                m_VertexBuffer = Nothing
            End If
            If Not m_Texture Is Nothing Then
                m_Texture.Dispose()
                m_Texture = Nothing
            End If
        End Sub
        Public Sub addPoly(ByRef poly As p3dPolygon)
            ' Bucket index is 0 for selected and 1 for unselected, plus 2 when hidden; a hidden
            ' unselected polygon lands in bucket 3.
            Dim sltLevel As Integer = 0
            If poly.selected Then
                sltLevel = 0
            Else
                sltLevel = 1
            End If

            If poly.Hidden Then sltLevel += 2

            ' The first polygon creates a one-element array; each later call grows it by one and
            ' writes into the new last slot.
            If tmp_Poly(sltLevel) Is Nothing Then
                ReDim tmp_Poly(sltLevel)(0)
            Else
                ReDim Preserve tmp_Poly(sltLevel)(tmp_Poly(sltLevel).Length)
            End If

            tmp_Poly(sltLevel)(tmp_Poly(sltLevel).Length - 1) = poly

            ' A quad counts as two triangles. A bucket with two triangles and one quad reaches 4
            ' faces, which later means a 12-vertex buffer and 4 primitives.
            Select Case poly.iVertexCount
                Case 3
                    tmp_PolyFaceCount(sltLevel) += 1
                Case 4
                    tmp_PolyFaceCount(sltLevel) += 2
                Case Else
                    MsgBox("Error : D3d.addpoly: invalid vertexCount : " & poly.iVertexCount)
            End Select
        End Sub
        ''' <summary>
        ''' Rebuilds all four buffers from the current buckets and replaces the texture. It needs
        ''' ClearPoly to have run, because it reads tmp_PolyFaceCount.
        ''' </summary>
        Public Sub ReloadVertexBuffers(ByRef device As Microsoft.DirectX.Direct3D.Device, ByRef bmp As Bitmap)
            If Not m_VertexBuffer Is Nothing Then
                For Each vb As Microsoft.DirectX.Direct3D.VertexBuffer In m_VertexBuffer
                    ' Empty buckets hold no buffer.
                    If Not vb Is Nothing Then vb.Dispose()
                Next
                m_VertexBuffer = Nothing
            End If

            ReDim m_VertexBuffer(3)

            Dim i, j As Integer
            For i = 0 To 3
                ' Empty buckets get no buffer, since a zero-length vertex buffer is not created.
                If tmp_PolyFaceCount(i) > 0 Then
                    ' The size is three vertices per counted face, so GetCustomVertex must return
                    ' exactly that many for the bucket's polygons together.
                    m_VertexBuffer(i) = New Microsoft.DirectX.Direct3D.VertexBuffer(GetType(Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured), tmp_PolyFaceCount(i) * 3, _
                device, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured.Format, Microsoft.DirectX.Direct3D.Pool.Default)

                    Dim VertexArray() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured
                    VertexArray = m_VertexBuffer(i).Lock(0, Microsoft.DirectX.Direct3D.LockFlags.None)

                    Dim VertexArrayPtr As Integer = 0
                    ' VertexArrayPtr runs on across polygons, so vertices sit back to back in
                    ' addPoly order, and the draw follows that order.
                    For Each poly As P3dUnwrap.p3dPolygon In tmp_Poly(i)
                        Dim v3d() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured
                        v3d = poly.GetCustomVertex
                        For j = 0 To v3d.Length - 1
                            VertexArray(VertexArrayPtr) = v3d(j)
                            VertexArrayPtr += 1
                        Next
                    Next

                    m_VertexBuffer(i).Unlock()
                End If
            Next


            '================================
            'Load textures
            Dim str As New System.IO.MemoryStream
            ' The bitmap reaches Direct3D by being written as BMP into memory and loaded from
            ' there.
            bmp.Save(str, System.Drawing.Imaging.ImageFormat.Bmp)
            ' Save leaves the stream at its end; without rewinding, the loader would find no data.
            str.Seek(0, IO.SeekOrigin.Begin)

            If Not m_Texture Is Nothing Then m_Texture.Dispose()
            m_Texture = Microsoft.DirectX.Direct3D.TextureLoader.FromStream( _
              device, str)
        End Sub
        ''' <summary>
        ''' A failure here is reported and caught inside this map, so the caller's loop still draws
        ''' the other maps.
        ''' </summary>
        Public Sub Render(ByRef device As Microsoft.DirectX.Direct3D.Device, ByVal ShowHiddenFaces As Boolean)
            Try

                Dim i As Integer
                For i = 0 To 3
                    ' Buckets 2 and 3 hold hidden polygons, drawn only when hidden faces are shown.
                    If tmp_PolyFaceCount(i) > 0 And (i < 2 Or ShowHiddenFaces) Then
                        ' Until ReloadVertexBuffers has made a texture, nothing of this map is
                        ' drawn.
                        If Not m_Texture Is Nothing Then
                            device.SetStreamSource(0, m_VertexBuffer(i), 0)
                            device.SetTexture(0, m_Texture)
                            ' Each face is one triangle, so the draw uses the whole buffer: faces
                            ' times three vertices.
                            device.DrawPrimitives(Microsoft.DirectX.Direct3D.PrimitiveType.TriangleList, 0, tmp_PolyFaceCount(i))
                        End If
                    End If

                Next

            Catch ex As Exception
                MsgBox("Error map.render: " & ex.Message, MsgBoxStyle.Critical, "Error...")
            End Try
        End Sub
    End Class

    Public Class TrenderSettings
        Public pic3d As PictureBox
        ''' <summary>
        ''' InitMatrices treats any value other than 1 as orthographic.
        ''' </summary>
        Public FOV As Integer = 1 ' 0=orthog, 1=normal
        ''' <summary>
        ''' Scales only the camera distance. A value of 2 puts the eye at z = -8, which shrinks the
        ''' model under perspective but not under the orthographic projection.
        ''' </summary>
        Public wScale As Single = 1.0
        Public angleX As Double = 0.0
        Public angleY As Double = 0.0
        Public offsetX As Double = 0.0
        Public offsetY As Double = 0.0
        Public minScale As Integer = 0
        Public maxScale As Integer = 100

        ''' <summary>
        ''' AA is read only when the device is created, while FillMode is applied again on every
        ''' frame.
        ''' </summary>
        Public AA As Direct3D.MultiSampleType = Direct3D.MultiSampleType.None
        Public FillMode As Direct3D.FillMode = Direct3D.FillMode.Solid
        Public ShowHiddenFaces As Boolean = False
    End Class

    Private m_Device As Direct3D.Device
    Private m_Lod As P3dUnwrap.P3dLod
    ''' <summary>
    ''' The index equals the polygons' texture index and is also used as the index into m_Textures.
    ''' </summary>
    Private m_Maps() As Tmap
    Private m_Vertice() As Direct3D.VertexBuffer
    Private m_VerticeCount() As Integer
    Private m_TriangleCount, m_VertexCount As Integer

    Private m_Textures() As Bitmap
    Private m_Material As Direct3D.Material

    Public m_Rsettings As New TrenderSettings

    ''' <summary>
    ''' Rebuilds the buckets for m_Lod but leaves buffer creation to ReloadVertexBuffers.
    ''' </summary>
    Public Sub LoadPolygons()
        Dim maxTexIndex As Integer = -1
        ' The maps of the previous lod give back their buffers and textures before they are replaced.
        If Not m_Maps Is Nothing Then
            For Each objTmap As Tmap In m_Maps
                objTmap.ClearPoly()
            Next
        End If
        For Each poly As p3dPolygon In m_Lod.Polygons
            ' Maps are added as indices first exceed the highest seen. For indices 0, 0, 1, map 0
            ' is made at the first polygon and map 1 at the third.
            If poly.iTextureIndex > maxTexIndex Then
                maxTexIndex += 1
                ReDim Preserve m_Maps(maxTexIndex)
                m_Maps(maxTexIndex) = New Tmap
                m_Maps(maxTexIndex).ClearPoly()
            End If
            m_Maps(poly.iTextureIndex).addPoly(poly)
        Next
    End Sub
    ''' <summary>
    ''' m_Textures needs at least as many bitmaps as there are maps.
    ''' </summary>
    Public Sub ReloadVertexBuffers()
        For i As Integer = 0 To m_Maps.Length - 1
            m_Maps(i).ReloadVertexBuffers(m_Device, m_Textures(i))
        Next
    End Sub
    Private Sub InitMatrices()
        With m_Rsettings
            Dim mtx As New Matrix
            ' Row-vector order: vertices turn about Y, then about X, then shift by the offsets,
            ' and are then seen from a camera on the negative Z axis looking at the origin.
            mtx = Matrix.RotationY(.angleY)
            mtx.Multiply(Matrix.RotationX(.angleX))
            mtx.Multiply(Matrix.Translation(.offsetX, .offsetY, 0.0))
            mtx.Multiply(Matrix.LookAtLH( _
              New Vector3(0.0 * .wScale, 0.0 * .wScale, -4 * .wScale), _
              New Vector3(0.0, 0, 0.0), _
              New Vector3(0.0, 1.0, 0.0)))

            ' Width over height, so a wide box gives a wider view.
            Dim ar As Double = .pic3d.Width / .pic3d.Height

            If .FOV = 1 Then
                ' ### Normal FOV
                mtx = Matrix.RotationY(.angleY)
                mtx.Multiply(Matrix.RotationX(.angleX))
                mtx.Multiply(Matrix.Translation(.offsetX, .offsetY, 0.0))
                mtx.Multiply(Matrix.LookAtLH( _
                  New Vector3(0.0 * .wScale, 0.0 * .wScale, -4 * .wScale), _
                  New Vector3(0.0, 0, 0.0), _
                  New Vector3(0.0, 1.0, 0.0)))

                ' A 45 degree vertical field of view, with depth kept between 0.1 and 1000 units
                ' from the eye.
                m_Device.Transform.Projection = Matrix.PerspectiveFovLH(CSng(Math.PI / 4), CSng(ar), 0.1F, 1000.0F)
            Else
                ' ### Orthogonal
                mtx = Matrix.RotationY(.angleY)
                mtx.Multiply(Matrix.RotationX(.angleX))
                mtx.Multiply(Matrix.Translation(.offsetX, .offsetY, 0.0))
                mtx.Multiply(Matrix.LookAtLH( _
                  New Vector3(0.0 * .wScale, 0.0 * .wScale, -4 * .wScale), _
                  New Vector3(0.0, 0, 0.0), _
                  New Vector3(0.0, 1.0, 0.0)))

                ' For an 800 by 400 box, ar is 2, giving a view volume 2 units wide and 1 high. With
                ' near and far swapped, the right-handed call equals OrthoLH(ar, 1, -10, 10) and
                ' keeps nearer faces in front under the left-handed view.
                m_Device.Transform.Projection = Matrix.OrthoRH(CSng(ar), 1, 10, -10)
            End If
            ' View and projection are set from the settings on every Render call, so changing
            ' angles or offsets needs only a new Render.
            m_Device.Transform.View = mtx
        End With
    End Sub
    Private Sub InitMaterial()
        m_Material = New Direct3D.Material
        m_Material.Diffuse = Color.White
        m_Material.Ambient = Color.White
    End Sub
    Private Sub InitLights()
        ' Two white directional lights mirrored in X, so both sides of the model get some light.
        m_Device.Lights(0).Type = Direct3D.LightType.Directional
        m_Device.Lights(0).Diffuse = Color.White
        m_Device.Lights(0).Ambient = Color.White
        m_Device.Lights(0).Direction = New Vector3(0.5, 1.0, 0.5)
        m_Device.Lights(0).Enabled = True

        m_Device.Lights(1).Type = Direct3D.LightType.Directional
        m_Device.Lights(1).Diffuse = Color.White
        m_Device.Lights(1).Ambient = Color.White
        m_Device.Lights(1).Direction = New Vector3(-0.5, 1.0, 0.5)

        m_Device.Lights(1).Enabled = True

        ' This gray ambient is multiplied by the material's white ambient, which keeps faces
        ' turned away from both lights visible.
        m_Device.RenderState.Ambient = Color.Gray
    End Sub
    Public Function InitDevice() As Boolean

        ' Multisampling is fixed here, so a change to AA needs ClearDevice and InitDevice again.
        Dim PP As New Direct3D.PresentParameters
        With PP
            .Windowed = True
            .SwapEffect = Direct3D.SwapEffect.Discard
            .EnableAutoDepthStencil = True
            .AutoDepthStencilFormat = Direct3D.DepthFormat.D16
            .MultiSample = m_Rsettings.AA
        End With

        ' Tries hardware with hardware vertex processing, then hardware with software vertex
        ' processing, then the reference device. Only a failure of the last is reported, and only
        ' then does it return False.
        Try
            m_Device = New Direct3D.Device(0, Direct3D.DeviceType.Hardware, m_Rsettings.pic3d, Direct3D.CreateFlags.HardwareVertexProcessing, PP)
            Debug.WriteLine("Hardware, HardwareVertexProcessing")
        Catch
        End Try

        If m_Device Is Nothing Then
            Try
                m_Device = New Direct3D.Device(0, Direct3D.DeviceType.Hardware, m_Rsettings.pic3d, Direct3D.CreateFlags.SoftwareVertexProcessing, PP)
                Debug.WriteLine("Hardware, SoftwareVertexProcessing")
            Catch
            End Try

        End If

        If m_Device Is Nothing Then
            Try
                m_Device = New Direct3D.Device(0, Direct3D.DeviceType.Reference, m_Rsettings.pic3d, Direct3D.CreateFlags.SoftwareVertexProcessing, PP)
                Debug.WriteLine("Reference, SoftwareVertexProcessing")
            Catch ex As Exception
                MessageBox.Show("Error initializing Direct3D" & vbCrLf & vbCrLf & ex.Message, _
                  "Direct3D Error", MessageBoxButtons.OK)
                Return False
            End Try

        End If

        m_Device.RenderState.Lighting = True
        m_Device.RenderState.FillMode = m_Rsettings.FillMode
        m_Device.RenderState.ZBufferEnable = True
        ' Triangles that appear counter-clockwise on screen are dropped, so vertex winding decides
        ' which side of a face shows.
        m_Device.RenderState.CullMode = Direct3D.Cull.CounterClockwise

        m_Device.RenderState.PointSize = 4

        InitMaterial()
        InitLights()


        Return True
    End Function
    ''' <summary>
    ''' Buffers and textures made on the old device belong to it, so after a new InitDevice,
    ''' ReloadVertexBuffers is needed before drawing again.
    ''' </summary>
    Public Sub ClearDevice()
        If Not m_Device Is Nothing Then
            m_Device.Dispose()
            m_Device = Nothing
        End If
    End Sub

    Public Sub Render()
        If Not m_Device Is Nothing Then
            Try


                ' Clears colour to gray and depth to 1.0, the far end, so every drawn face passes
                ' the first depth test.
                m_Device.Clear( _
                  Direct3D.ClearFlags.Target Or _
                  Direct3D.ClearFlags.ZBuffer, _
                  Color.Gray, _
                  1.0, _
                  0)

                m_Device.BeginScene()
                ' Texture sampling for stage 0 is set on every frame, before any map is drawn.
                m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MinFilter, Direct3D.TextureFilter.Anisotropic)
                m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MaxAnisotropy, 50)
                m_Device.SetSamplerState(0, Direct3D.SamplerStageStates.MagFilter, 5)

                ' Applied again each frame, so a FillMode change shows without a new device.
                m_Device.RenderState.FillMode = m_Rsettings.FillMode
                InitMatrices()

                m_Device.VertexFormat = Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured.Format
                m_Device.Material = m_Material

                m_Device.RenderState.SourceBlend = Direct3D.Blend.SourceAlpha
                m_Device.RenderState.DestinationBlend = Direct3D.Blend.InvSourceAlpha
                m_Device.RenderState.AlphaBlendEnable = True

                m_Device.RenderState.UseWBuffer = True

                ' With alpha blending on, the result depends on draw order: maps by texture index,
                ' and within each map the buckets in order 0 to 3.
                ' Before the first LoadP3dLod there are no maps to draw.
                If Not m_Maps Is Nothing Then
                    For Each objTmap As Tmap In m_Maps
                        objTmap.Render(m_Device, m_Rsettings.ShowHiddenFaces)
                    Next
                End If

                m_Device.EndScene()

                m_Device.Present()
            Catch ex As Exception
                MsgBox("Error p3drender.render: " & ex.Message, MsgBoxStyle.Critical, "Error...")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Buffers are built only when a device exists; otherwise they must be built by a later
    ''' ReloadVertexBuffers. With a device present, LoadTextures must come first.
    ''' </summary>
    Public Sub LoadP3dLod(ByRef lod As P3dLod)
        m_Lod = lod
        LoadPolygons()
        If Not m_Device Is Nothing Then ReloadVertexBuffers()
    End Sub
    ''' <summary>
    ''' Only keeps the array; the bitmaps become textures at the next ReloadVertexBuffers.
    ''' </summary>
    Public Sub LoadTextures(ByRef bitmaps() As Bitmap)
        m_Textures = bitmaps
    End Sub


End Class
