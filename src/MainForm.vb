' Builds the main form's menu bar in code and wires each item to a click handler defined elsewhere
' in the partial class, and it moves model documents between .hpr files and an editor.
' IntializeMenu adds the Face menu first, then calls the other builders, which add Edit, Device,
' Model and View in that order. OpenXmlFile and SaveXmlFile share the file dialog's FileName, so a
' save goes to whichever file was last chosen. CreateEditor builds a new editor and then a render
' control around it.
Imports System.Drawing.Drawing2D
Imports Microsoft.DirectX
Imports System.Xml
Imports WindowsForms = System.Windows.Forms

Partial Public Class MainForm
    ''' <summary>
    ''' Only CreateEditor sets m_editor and buffer, so elsewhere they may still be Nothing.
    ''' </summary>
    Private m_editor As Editor
    Private buffer As DirectXRenderControl
    ''' <summary>
    ''' Unlike the other menus, which live only in locals, the Face menu is kept in a field so it
    ''' can be reached after IntializeMenu; it starts with only a separator.
    ''' </summary>
    Private MenuFaces As Windows.Forms.MenuItem

    Private Sub IntializeImportExport()
        Dim deviceMenu As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&Device")
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("&Reconnect", New EventHandler(AddressOf BeginRender_Click), Shortcut.CtrlR))
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("R&eset", New EventHandler(AddressOf ResetDevice_Click), Shortcut.CtrlE))
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("&Render", New EventHandler(AddressOf RenderDevice_Click), Windows.Forms.Shortcut.CtrlT))
        ' A MenuItem whose text is a single hyphen is drawn as a separator line, not as a
        ' clickable item.
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("&Increase Shader Version", New EventHandler(AddressOf IncreaseDeviceVersion_Click), Windows.Forms.Shortcut.CtrlI))
        deviceMenu.MenuItems.Add(New WindowsForms.MenuItem("&Decrease Shader Version", New EventHandler(AddressOf DecreaseDeviceVersion_Click), Windows.Forms.Shortcut.CtrlD))
        Me.MainMenu.MenuItems.Add(deviceMenu)

        Dim ImportExportMenu As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&Model")
        ImportExportMenu.MenuItems.Add(New WindowsForms.MenuItem("&Import...", New EventHandler(AddressOf ImportModel_Click), Shortcut.CtrlM))
        ImportExportMenu.MenuItems.Add(New WindowsForms.MenuItem("&Export...", New EventHandler(AddressOf ExportModel_Click), Shortcut.CtrlS))
        ImportExportMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        ImportExportMenu.MenuItems.Add(New WindowsForms.MenuItem("&Pack", New EventHandler(AddressOf PackModel_Click), Shortcut.CtrlP))
        Me.MainMenu.MenuItems.Add(ImportExportMenu)
    End Sub

    Private Sub InitializeEditMenu()

        Dim EditMenu As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&Edit")
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Find", New EventHandler(AddressOf EnableUVSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Replace", New EventHandler(AddressOf EnableVertexSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Copy Faces", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Cut Faces", New EventHandler(AddressOf EnableGroupSelection_Click)))

        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))

        Dim PinOptions As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&Pin...")
        ' The two Pin items use F11 and F10, the only function-key shortcuts in these menus.
        PinOptions.MenuItems.Add(New WindowsForms.MenuItem("&Set V", New EventHandler(AddressOf PinVSpinner_Click), Shortcut.F11))
        PinOptions.MenuItems.Add(New WindowsForms.MenuItem("&Set U", New EventHandler(AddressOf PinUSpinner_Click), Shortcut.F10))
        EditMenu.MenuItems.Add(PinOptions)

        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))

        ' Every Unwrap, direction and Increase/Decrease item runs EnableFaceSelection_Click. That
        ' handler can tell them apart only through its sender argument, so changing one of these
        ' entries means checking the handler too.
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Unwrap V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Unwrap U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("Unwrap V to &-V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("Unwrap U to &-U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Left", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Right", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Up", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Down", New EventHandler(AddressOf EnableFaceSelection_Click)))

        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("I&ncrease U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("D&ecrease U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("Increase &V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("Decrease V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Select Vertices", New EventHandler(AddressOf EnableVertexSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("S&elect Faces", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("Select &Groups", New EventHandler(AddressOf EnableGroupSelection_Click)))
        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("&Deselect All", New EventHandler(AddressOf DeSelectAll_Click)))

        EditMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        Me.MainMenu.MenuItems.Add(EditMenu)

    End Sub


    Private Sub IntializeViewMenu()

        Dim ViewMenu As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&View")
        ViewMenu.MenuItems.Add(New WindowsForms.MenuItem("-"))
        ViewMenu.MenuItems.Add(New WindowsForms.MenuItem("&Wireframe Mode", New EventHandler(AddressOf WireFrame_Click), Shortcut.CtrlW))
        ViewMenu.MenuItems.Add(New WindowsForms.MenuItem("&Solid Mode", New EventHandler(AddressOf FillSolid_Click), Shortcut.CtrlQ))
        ViewMenu.MenuItems.Add(New WindowsForms.MenuItem("&Texture Mode", New EventHandler(AddressOf TextureMode_Click), Shortcut.CtrlL))
        ViewMenu.MenuItems.Add(New WindowsForms.MenuItem("&WireFrame Overlay", New EventHandler(AddressOf TextureWires_Click), Shortcut.CtrlShiftW))
        Me.MainMenu.MenuItems.Add(ViewMenu)

    End Sub


    Private Sub IntializeMenu()
        Dim multimode As WindowsForms.MenuItem = New Windows.Forms.MenuItem("&Float Disp")
        multimode.MenuItems.Add(New WindowsForms.MenuItem("-"))
        ' All four Disp items call MulToolMode_Click, which has to use sender to know which one
        ' was picked.
        multimode.MenuItems.Add(New WindowsForms.MenuItem("&Disp R", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New WindowsForms.MenuItem("D&isp S", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New WindowsForms.MenuItem("Disp &A", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New WindowsForms.MenuItem("Disp &G", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New WindowsForms.MenuItem("-"))

        MenuFaces = New Windows.Forms.MenuItem("F&ace")
        MenuFaces.MenuItems.Add(New WindowsForms.MenuItem("-"))
        Me.MainMenu.MenuItems.Add(MenuFaces)

        ' The order of these calls sets the order of the top-level menus after Face: Edit, then
        ' Device and Model, then View.
        Me.InitializeEditMenu()
        Me.IntializeImportExport()
        Me.IntializeViewMenu()
    End Sub


    ''' <summary>
    ''' Reads the .hpr file chosen in the file dialog through P3dXml.ReadHpr; Nothing when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Function OpenXmlFile() As XmlDocument
        ' Any dialog result other than OK returns Nothing without reading a file, so callers must
        ' check for Nothing before using the document.
        If ChooseFile.ShowDialog() <> DialogResult.OK Then Return Nothing

        ' FileName keeps this path after the dialog closes, and SaveXmlFile writes back to the
        ' same path.
        Return P3dXml.ReadHpr(ChooseFile.FileName)
    End Function

    ''' <summary>
    ''' Writes back to the .hpr file the document was read from.
    ''' </summary>
    Private Sub SaveXmlFile(ByVal xmlDoc As XmlDocument)
        ' If no file was ever confirmed, FileName holds whatever value the dialog started with, so
        ' call this only after OpenXmlFile has returned a document.
        P3dXml.WriteHpr(xmlDoc, ChooseFile.FileName)
    End Sub

    Private Sub CreateEditor(ByVal xmlDoc As XmlDocument)
        ' The editor is created first because the render control's constructor takes it. A second
        ' call replaces both fields with new objects.
        Me.m_editor = New Editor()
        Me.buffer = New DirectXRenderControl(Me.m_editor)
    End Sub


End Class
