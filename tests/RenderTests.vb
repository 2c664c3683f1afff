Imports Microsoft.DirectX.Direct3D
Imports P3dUnwrap

''' <summary>
''' The 3D preview and the other renderers, d3dDisplay and p3dRender2, through the Direct3D
''' stand-in: its vertex buffers hand out their arrays on Lock, so the tests read what the
''' renderers wrote.
''' </summary>
Public Class RenderTests
    Private Const Any As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    ''' <summary>A field, or a property (the WithEvents controls), public or not.</summary>
    Private Shared Function Member(ByVal obj As Object, ByVal name As String) As Object
        Dim f As Reflection.FieldInfo = obj.GetType().GetField(name, Any)
        If f IsNot Nothing Then Return f.GetValue(obj)
        Return obj.GetType().GetProperty(name, Any).GetValue(obj)
    End Function

    ''' <summary>The program's own instance of a form (My.Forms), as Main and Preview call each other.</summary>
    Private Shared Function DefaultForm(ByVal name As String) As Form
        Dim forms As Object = GetType(Main).Assembly.GetType("P3dUnwrap.My.MyProject").GetProperty("Forms", Any).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty(name, Any).GetValue(forms), Form)
    End Function

    Private Shared Function Verts(ByVal vb As VertexBuffer) As CustomVertex.PositionNormalTextured()
        Return CType(vb.Lock(0, LockFlags.None), CustomVertex.PositionNormalTextured())
    End Function

    ''' <summary>Position and UV of each vertex, as "x,y,z:u,v".</summary>
    Private Shared Function Show(ByVal v() As CustomVertex.PositionNormalTextured) As String
        Return String.Join(" ", v.Select(Function(p) String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}:{3},{4}", p.X, p.Y, p.Z, p.Tu, p.Tv)))
    End Function

    ''' <summary>TwoLods read by the program, and its textures as Main loads them (missing: checkers).</summary>
    Private Shared Function OpenModel(ByRef maps As Main.ModelTextures) As p3d
        Dim dir As String = TempDir()
        Dim model As New p3d
        Assert.True(model.readFromFile(WriteModel(dir, "m.p3d", TwoLods())))
        maps = New Main.ModelTextures
        maps.init(dir & Path.DirectorySeparatorChar, model)
        Return model
    End Function

    <Fact>
    Public Sub PreviewBuffersHoldTheLodByTextureAndSelection()
        Dim maps As Main.ModelTextures = Nothing
        Dim lod As P3dLod = OpenModel(maps).Lods(0)
        ' The quad is selected; the untextured triangle (vertices 1, 4, 6) is hidden.
        lod.Polygons(0).SetSelect(True)
        For Each i As Integer In {1, 4, 6}
            lod.Vertice(i).flags(3) = 1
        Next
        Using d As New DialogCatcher, pv As New Preview
            pv.SelectedLod = lod
            pv.Textures = maps.TexData
            pv.InitRender()
            Dim vb() As VertexBuffer = CType(Member(Member(pv, "render"), "D3D_Vertice"), VertexBuffer())
            Dim count() As Integer = CType(Member(Member(pv, "render"), "D3D_VerticeCount"), Integer())
            ' Slot 4 * texture + idHS: the selected quad in 0 (a.paa, triangles 2,1,0 and 3,2,0),
            ' the unselected b.jpg triangle in 5, the hidden untextured one in texture 0's slot 3.
            Assert.Equal(New Integer() {6, 0, 0, 3, 0, 3, 0, 0, 0, 0, 0, 0}, count)
            Assert.Equal("1,1,0:0.5,0.5 1,0,0:0.5,0.1 0,0,0:0.1,0.1 0,1,0:0.1,0.5 1,1,0:0.5,0.5 0,0,0:0.1,0.1", Show(Verts(vb(0))))
            Assert.Equal("2,1,0:0.6,0.9 3,0,0:0.9,0.6 2,0,0:0.6,0.6", Show(Verts(vb(5))))
            Assert.Equal("2,1,0:0,0 2,0,0:0,0 1,0,0:0,0", Show(Verts(vb(3))))

            ' A UV moved in the main window reaches the buffer on the next render.
            Dim moved As New Main.VerticeList
            moved.addVertex(lod.Polygons(0).Vertice(2))
            moved.MoveVertice(0.25F, 0)
            pv.CallRender(True)
            vb = CType(Member(Member(pv, "render"), "D3D_Vertice"), VertexBuffer())
            Assert.Equal(0.75F, Verts(vb(0))(0).Tu)
            ' The orthographic view keeps the picture's proportions.
            Dim pic As Control = CType(Member(pv, "Render2"), Control)
            CType(Member(pv, "render"), p3dRender).D3D_Settings.FOV = 0
            pv.CallRender(False)
            Dim proj As Microsoft.DirectX.Matrix = CType(Member(Member(pv, "render"), "D3D_Device"), Device).Transform.Projection
            Assert.Equal(pic.Width / pic.Height, proj.M22 / proj.M11, 3)
            Assert.Empty(d.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub PreviewCloseBoxHidesItAndKeepsItsOptions()
        Dim maps As Main.ModelTextures = Nothing
        Dim model As p3d = OpenModel(maps)
        Dim settings As Object = GetType(Main).Assembly.GetType("P3dUnwrap.My.MySettings").GetProperty("Default", Any).GetValue(Nothing)
        Dim m As Main = CType(DefaultForm("Main"), Main)
        Dim pv As Preview = CType(DefaultForm("Preview"), Preview)
        Using d As New DialogCatcher
            ' What opening the model leaves in the main window.
            m.GetType().GetField("model", Any).SetValue(m, model)
            m.GetType().GetField("selectedLod", Any).SetValue(m, model.Lods(0))
            m.GetType().GetField("maps", Any).SetValue(m, maps)
            m.CallShowPreview()
            Assert.True(pv.Visible)
            CType(Member(pv, "ToolStripLight"), ToolStripButton).PerformClick()
            CType(Member(pv, "X8ToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            ' The close box hides the window, unchecks the toolbar button and menu item, and saves.
            pv.Close()
            Assert.False(pv.IsDisposed)
            Assert.False(pv.Visible)
            Assert.False(CType(Member(m, "ToolStripPreview"), ToolStripButton).Checked)
            Assert.False(CType(Member(m, "PreviewToolStripMenuItem"), ToolStripMenuItem).Checked)
            Assert.True(settings.PreviewShowLights)
            Assert.Equal(1, settings.PreviewChecker)
            m.CallShowPreview()
            Assert.True(pv.Visible)
            Assert.True(CType(Member(pv, "render"), p3dRender).D3D_Settings.ShowLight)
            Assert.Equal(1, CType(Member(pv, "render"), p3dRender).D3D_Settings.Checker)
            m.CallShowPreview()
            Assert.Empty(d.Texts)
        End Using
        settings.Reload()
        pv.Dispose()
        m.Dispose()
    End Sub

    <Fact>
    Public Sub D3dDisplayBuildsOneBufferPerTexture()
        Dim maps As Main.ModelTextures = Nothing
        Dim lod As P3dLod = OpenModel(maps).Lods(0)
        Using d As New DialogCatcher, pic As New PictureBox With {.Size = New Size(200, 100)}
            Dim display As New d3dDisplay
            Dim settings As New d3dDisplay.TrenderSettings With {.pic3d = pic}
            Dim dir As String = TempDir()
            Directory.CreateDirectory(Path.Combine(dir, "data"))
            Using jpg As New Bitmap(8, 4)
                jpg.Save(Path.Combine(dir, "data", "b.jpg"), Imaging.ImageFormat.Jpeg)
            End Using
            Assert.True(display.InitializeGraphics(lod, dir & Path.DirectorySeparatorChar, settings))
            ' The JPG texture, named data\b.jpg in the model, is loaded at its pixel size.
            Assert.Equal(New Size(8, 4), CType(Member(display, "m_Textures"), Texture())(1).Bitmap.Size)
            display.Render(settings)
            ' Wireframe is drawn as wireframe, and the orthographic view keeps the box's 2:1.
            settings.FillMode = FillMode.WireFrame
            settings.FOV = 0
            display.Render(settings)
            Dim dev As Device = CType(Member(display, "m_Device"), Device)
            Assert.Equal(FillMode.WireFrame, dev.RenderState.FillMode)
            Assert.Equal(2.0F, dev.Transform.Projection.M22 / dev.Transform.Projection.M11, 3)
            Dim vb() As VertexBuffer = CType(Member(display, "m_Vertices"), VertexBuffer())
            ' The quad becomes triangles 0,1,2 and 0,2,3.
            Assert.Equal("0,0,0:0.1,0.1 1,0,0:0.5,0.1 1,1,0:0.5,0.5 0,0,0:0.1,0.1 1,1,0:0.5,0.5 0,1,0:0.1,0.5", Show(Verts(vb(0))))
            Assert.Equal("2,0,0:0.6,0.6 3,0,0:0.9,0.6 2,1,0:0.6,0.9", Show(Verts(vb(1))))
            Assert.Equal(3, Verts(vb(2)).Length)
            Assert.Empty(d.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub P3dRender2BuildsOneBufferPerSelectionBucket()
        Dim maps As Main.ModelTextures = Nothing
        Dim lod As P3dLod = OpenModel(maps).Lods(0)
        lod.Polygons(1).SetSelect(True)
        Using d As New DialogCatcher, pic As New PictureBox With {.Size = New Size(200, 100)}
            Dim r As New p3dRender2
            r.m_Rsettings.pic3d = pic
            Assert.True(r.InitDevice())
            ' Nothing to draw before a lod is loaded.
            r.Render()
            r.LoadTextures(maps.GetBitmaps())
            r.LoadP3dLod(lod)
            ' Buffers are built again over empty buckets.
            r.ReloadVertexBuffers()
            r.m_Rsettings.FOV = 0
            r.Render()
            Dim proj As Microsoft.DirectX.Matrix = CType(Member(r, "m_Device"), Device).Transform.Projection
            Assert.Equal(2.0F, proj.M22 / proj.M11, 3)
            Dim tmaps() As p3dRender2.Tmap = CType(Member(r, "m_Maps"), p3dRender2.Tmap())
            ' Unselected visible polygons go to bucket 1, selected ones to bucket 0.
            Dim quad() As VertexBuffer = CType(Member(tmaps(0), "m_VertexBuffer"), VertexBuffer())
            Assert.Equal("0,0,0:0.1,0.1 1,0,0:0.5,0.1 1,1,0:0.5,0.5 0,1,0:0.1,0.5 1,1,0:0.5,0.5 0,0,0:0.1,0.1", Show(Verts(quad(1))))
            Dim tri() As VertexBuffer = CType(Member(tmaps(1), "m_VertexBuffer"), VertexBuffer())
            Assert.Equal("2,0,0:0.6,0.6 3,0,0:0.9,0.6 2,1,0:0.6,0.9", Show(Verts(tri(0))))
            Assert.Null(tri(1))
            ' A cleared device is not drawn with.
            r.ClearDevice()
            r.Render()
            Assert.Empty(d.Texts)
        End Using
    End Sub
End Class
