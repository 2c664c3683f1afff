''' <summary>
''' Holds one shared vertex position with 4 flag bytes, read and written as Tcoords followed by the
''' flags. AddPolygon and AddPolygonVertex record back-links from the faces and corners that use the
''' vertex. SetSelect passes the selection on to those corners, and Hidden reads a flag bit.
''' </summary>
Public Class p3dVertex
    Public coords As Tcoords
    Public flags() As Byte

    Public MyLod As P3dLod
    Public MyPolygons() As p3dPolygon
    Public MyPolygonVertices() As p3dPolygonVertex

    Public MyObject As p3dObject

    Public selected As Boolean = False

    Public Sub ReadFromFile(ByRef P3dReader As System.IO.BinaryReader, ByRef lod As P3dLod)
        coords = New Tcoords
        coords.ReadFromFile(P3dReader)
        flags = P3dReader.ReadBytes(4)
        MyLod = lod

    End Sub
    Public Sub Copy(ByRef vertex As p3dVertex, ByRef lod As P3dLod)
        coords = New Tcoords
        coords.Copy(vertex.coords)
        ' The flags array is shared with the source vertex rather than copied.
        flags = vertex.flags
        MyLod = lod
        selected = vertex.selected
    End Sub

    Public Sub WriteToFile(ByRef P3dWriter As System.IO.BinaryWriter)
        coords.WriteToFile(P3dWriter)
        P3dWriter.Write(flags)
    End Sub

    Public Sub AddPolygon(ByRef poly As p3dPolygon)
        ' Duplicates are not checked, so a polygon that names this vertex twice is listed twice.
        If MyPolygons Is Nothing Then
            ReDim MyPolygons(0)
            MyPolygons(0) = poly
        Else
            ReDim Preserve MyPolygons(MyPolygons.Length)
            MyPolygons(MyPolygons.Length - 1) = poly
        End If
    End Sub

    Public Sub AddPolygonVertex(ByRef polyVertex As p3dPolygonVertex)
        If MyPolygonVertices Is Nothing Then
            ReDim MyPolygonVertices(0)
            MyPolygonVertices(0) = polyVertex
        Else
            ReDim Preserve MyPolygonVertices(MyPolygonVertices.Length)
            MyPolygonVertices(MyPolygonVertices.Length - 1) = polyVertex
        End If
    End Sub

    Public Sub SetSelect(ByVal sel As Boolean)
        selected = sel
        ' A vertex that no polygon uses has no polygon vertices to pass the selection on to.
        If MyPolygonVertices Is Nothing Then Exit Sub
        For Each pol As p3dPolygonVertex In MyPolygonVertices
            pol.SetSelect(sel)
        Next
    End Sub

    Public Function Hidden() As Boolean
        ' Bit 0 of the fourth flag byte marks the vertex as hidden; for example, flags 00 00 00 01
        ' give True and flags 00 00 00 02 give False.
        If (Me.flags(3) And &H1) Then Return True Else Return False
    End Function
End Class
