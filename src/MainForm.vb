Imports System.Drawing.Drawing2D
Imports Microsoft.DirectX
Imports System.Xml
Imports WindowsForms = System.Windows.Forms

Partial Public Class MainForm
    ''' <summary>
    ''' Only Lala sets m_editor and buffer, so elsewhere they may still be Nothing.
    ''' </summary>
    Private m_editor As Editor
    Private buffer As DirectXRenderControl
    ''' <summary>
    ''' Kept as a field so the Face menu stays reachable after setup. It starts holding only a
    ''' separator.
    ''' </summary>
    Private MenuFaces As Windows.Forms.MenuItem

    Private Sub IntializeImportExport()
        ' Lower-case windowsforms still resolves to the WindowsForms import alias because Visual
        ' Basic names are case-insensitive.
        Dim deviceMenu As windowsforms.menuitem = New Windows.Forms.MenuItem("&Device")
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("&Reconnect", New EventHandler(AddressOf BeginRender_Click), Shortcut.CtrlR))
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("R&eset", New EventHandler(AddressOf ResetDevice_Click), Shortcut.CtrlE))
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("&Render", New EventHandler(AddressOf RenderDevice_Click), Windows.Forms.Shortcut.CtrlT))
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("&Increase Shader Version", New EventHandler(AddressOf IncreaseDeviceVersion_Click), Windows.Forms.Shortcut.CtrlI))
        deviceMenu.MenuItems.Add(New windowsforms.menuitem("&Decrease Shader Version", New EventHandler(AddressOf DecreaseDeviceVersion_Click), Windows.Forms.Shortcut.CtrlD))
        ' MainMenu must already be set, or adding the menu fails. Menus appear in the order they
        ' are added.
        Me.MainMenu.MenuItems.Add(deviceMenu)

        Dim ImportExportMenu As windowsforms.menuitem = New Windows.Forms.MenuItem("&Model")
        ImportExportMenu.MenuItems.Add(New windowsforms.menuitem("&Import...", New EventHandler(AddressOf ImportModel_Click), Shortcut.CtrlM))
        ImportExportMenu.MenuItems.Add(New windowsforms.menuitem("&Export...", New EventHandler(AddressOf ExportModel_Click), Shortcut.CtrlS))
        ImportExportMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        ImportExportMenu.MenuItems.Add(New windowsforms.menuitem("&Pack", New EventHandler(AddressOf PackModel_Click), Shortcut.CtrlP))
        Me.MainMenu.MenuItems.Add(ImportExportMenu)
    End Sub

    Private Sub InitializeEditMenu()

        Dim EditMenu As windowsforms.menuitem = New Windows.Forms.MenuItem("&Edit")
        ' Several items below share one handler, so that handler can tell them apart only by its
        ' sender.
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Find", New EventHandler(AddressOf EnableUVSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Replace", New EventHandler(AddressOf EnableVertexSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Copy Faces", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Cut Faces", New EventHandler(AddressOf EnableGroupSelection_Click)))

        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))

        ' The Pin submenu lists Set V (F11) before Set U (F10).
        Dim PinOptions As windowsforms.menuitem = New Windows.Forms.MenuItem("&Pin...")
        PinOptions.MenuItems.Add(New windowsforms.menuitem("&Set V", New EventHandler(AddressOf PinVSpinner_Click), Shortcut.F11))
        PinOptions.MenuItems.Add(New windowsforms.menuitem("&Set U", New EventHandler(AddressOf PinUSpinner_Click), Shortcut.F10))
        EditMenu.MenuItems.Add(PinOptions)

        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))

        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Unwrap V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Unwrap U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("Unwrap V to &-V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("Unwrap U to &-U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Left", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Right", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Up", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Down", New EventHandler(AddressOf EnableFaceSelection_Click)))

        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("I&ncrease U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("D&ecrease U", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("Increase &V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("Decrease V", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Select Vertices", New EventHandler(AddressOf EnableVertexSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("S&elect Faces", New EventHandler(AddressOf EnableFaceSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("Select &Groups", New EventHandler(AddressOf EnableGroupSelection_Click)))
        EditMenu.MenuItems.Add(New windowsforms.menuitem("&Deselect All", New EventHandler(AddressOf DeSelectAll_Click)))

        EditMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        Me.MainMenu.MenuItems.Add(EditMenu)

    End Sub


    Private Sub IntializeViewMenu()

        Dim ViewMenu As windowsforms.menuitem = New Windows.Forms.MenuItem("&View")
        ViewMenu.MenuItems.Add(New windowsforms.menuitem("-"))
        ViewMenu.MenuItems.Add(New windowsforms.menuitem("&Wireframe Mode", New EventHandler(AddressOf WireFrame_Click), Shortcut.CtrlW))
        ViewMenu.MenuItems.Add(New windowsforms.menuitem("&Solid Mode", New EventHandler(AddressOf FillSolid_Click), Shortcut.CtrlQ))
        ViewMenu.MenuItems.Add(New windowsforms.menuitem("&Texture Mode", New EventHandler(AddressOf TextureMode_Click), Shortcut.CtrlL))
        ViewMenu.MenuItems.Add(New windowsforms.menuitem("&WireFrame Overlay", New EventHandler(AddressOf TextureWires_Click), Shortcut.CtrlShiftW))
        Me.MainMenu.MenuItems.Add(ViewMenu)

    End Sub


    ''' <summary>
    ''' Call order fixes the menu bar order: Face, Edit, Device, Model, then View.
    ''' </summary>
    Private Sub IntializeMenu()
        Dim multimode As windowsforms.menuitem = New Windows.Forms.MenuItem("&Float Disp")
        multimode.MenuItems.Add(New windowsforms.menuitem("-"))
        ' All four Disp items share MulToolMode_Click, so the sender identifies which one was
        ' chosen.
        multimode.MenuItems.Add(New windowsforms.menuitem("&Disp R", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New windowsforms.menuitem("D&isp S", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New windowsforms.menuitem("Disp &A", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New windowsforms.menuitem("Disp &G", New EventHandler(AddressOf MulToolMode_Click)))
        multimode.MenuItems.Add(New windowsforms.menuitem("-"))

        MenuFaces = New Windows.Forms.MenuItem("F&ace")
        MenuFaces.MenuItems.Add(New windowsforms.menuitem("-"))
        Me.MainMenu.MenuItems.Add(MenuFaces)

        Me.InitializeEditMenu()
        Me.IntializeImportExport()
        Me.IntializeViewMenu()
    End Sub


    ''' <summary>
    ''' Reads the .hpr file chosen in the file dialog through P3dXml.ReadHpr; Nothing when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Function OpenXmlFile() As XmlDocument
        If ChooseFile.ShowDialog() <> DialogResult.OK Then Return Nothing

        Return P3dXml.ReadHpr(ChooseFile.FileName)
    End Function

    ''' <summary>
    ''' Writes back to the .hpr file the document was read from.
    ''' </summary>
    Private Sub SaveXmlFile(ByVal xmlDoc As XmlDocument)
        P3dXml.WriteHpr(xmlDoc, ChooseFile.FileName)
    End Sub

    Private Sub Lala(ByVal xmlDoc As XmlDocument)
        ' A fresh Editor is created and handed to a new DirectXRenderControl, replacing any
        ' earlier pair so both refer to the same editor.
        Me.m_editor = New Editor()
        Me.buffer = New DirectXRenderControl(Me.m_editor)
    End Sub


End Class
