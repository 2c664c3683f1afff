''' <summary>
''' Holds one level of detail of a p3d model and reads, copies and writes it in stream order:
''' header, vertices, normals, polygons, a tag list closed by an end record, then the resolution
''' float. Header fields stay as raw 4-byte arrays that WriteToFile sends back unchanged, while the
''' decoded i counts drive every loop, so a change to one must be made to the other. Reading or
''' copying polygons also builds strTextureList with per-texture triangle totals and each polygon's
''' texture index. Only after that can LoadMaps, LoadObjects and LoadMapObjects derive maps and
''' polygon groups, and ApplyRtm moves vertices using tag bytes as weights.
''' </summary>
Public Class P3dLod
    Public signature() As Byte          'char[4];
    Public MajorVersion() As Byte       'UInt32
    Public MinorVersion() As Byte       'UInt32
    Public VertexCount() As Byte        'UInt32
    Public NormalCount() As Byte        'UInt32
    Public PolygonCount() As Byte       'UInt32
    Public Flags() As Byte              'UInt32

    Public Vertice() As p3dVertex        '[iVertexCount]
    Public Normals() As p3dNormal        '[iNormalCount]
    Public Polygons() As p3dPolygon      '[iPolygonCount]
    Public TagSignature() As Byte       'char[4]   	// TAGG

    Public Tags() As p3dLodTag           ' - the end of the tags are marked with a special record 
    '		   - containing a zero length name and 4 bytes ending with 0xff 
    Public ResolutionLod As Single




    ''' <summary>
    ''' Loops and array sizes use these decoded counts, but WriteToFile writes the raw count bytes,
    ''' so both must change together.
    ''' </summary>
    Public iVertexCount As UInt32
    Public iNormalCount As UInt32
    Public iPolygonCount As UInt32
    ''' <summary>
    ''' When the resolution matches none of the listed values, this holds the number itself as text.
    ''' </summary>
    Public StrResolution As String 'View - Gunner , View - Pilot , View - Cargo , Geometry, Memory,LandContact,Roadway,Paths,Hitpoints,View Geometry,Fire Geometry,View - Cargo - Geometry,View - Cargo - Fire Geometry
    ''' <summary>
    ''' Each 3-vertex polygon adds one and any other polygon adds two, e.g. 4 triangles and 3 quads
    ''' give 10.
    ''' </summary>
    Public TriangleCount As Integer
    ''' <summary>
    ''' Distinct texture names in first-seen order, with empty names stored as "&lt;unmapped&gt;";
    ''' it is appended to and never reset, so a second read or copy into the same instance extends
    ''' it.
    ''' </summary>
    Public strTextureList() As String
    ''' <summary>
    ''' Parallel to strTextureList: index k holds the triangle total (1 or 2 per polygon) of the
    ''' polygons using texture k.
    ''' </summary>
    Public iTextureListVertexCount() As Integer
    Public MyModel As p3d
    ''' <summary>
    ''' One entry per strTextureList name in the same order, so a polygon's iTextureIndex also picks
    ''' its map.
    ''' </summary>
    Public Maps() As P3dLodMap
    Public MyObjects() As p3dObject
    Public MyMapObjects() As p3dMapObject



    ''' <summary>
    ''' Reads fields in file order and expects a new P3dLod, since the texture lists are appended
    ''' to, not reset. Any failure shows a message box and is thrown on, so p3d.readFromFile refuses
    ''' the file instead of reading the next lods from a broken place.
    ''' </summary>
    Public Sub ReadFromFile(ByRef P3dReader As System.IO.BinaryReader, ByRef p3d As p3d)
        Try
            MyModel = p3d
            signature = P3dReader.ReadBytes(4)
            MajorVersion = P3dReader.ReadBytes(4)
            MinorVersion = P3dReader.ReadBytes(4)
            VertexCount = P3dReader.ReadBytes(4)
            iVertexCount = BConv.BytesToUint32(VertexCount)
            NormalCount = P3dReader.ReadBytes(4)
            iNormalCount = BConv.BytesToUint32(NormalCount)
            PolygonCount = P3dReader.ReadBytes(4)
            iPolygonCount = BConv.BytesToUint32(PolygonCount)
            Flags = P3dReader.ReadBytes(4)

            ' Rejects counts whose sum exceeds the bytes left before any array is sized from them,
            ' e.g. counts 10, 10 and 5 with 20 bytes left throw EndOfStreamException, which the
            ' Catch reports and rethrows; CLng keeps the UInt32 sum from overflowing, and a stream
            ' that cannot seek skips the check.
            If P3dReader.BaseStream.CanSeek Then
                Dim remaining As Long = P3dReader.BaseStream.Length - P3dReader.BaseStream.Position
                If CLng(iVertexCount) + CLng(iNormalCount) + CLng(iPolygonCount) > remaining Then
                    Throw New System.IO.EndOfStreamException()
                End If
            End If


            Dim i As Integer = 0
            Dim intCindex As Integer = 0
            Dim boolFound As Boolean = False

            ' UInt32 minus an Integer literal is computed as Long, so a count of zero gives an
            ' empty array and the loop below runs no times.
            ReDim Vertice(iVertexCount - 1)
            For i = 0 To iVertexCount - 1
                Vertice(i) = New p3dVertex
                Vertice(i).ReadFromFile(P3dReader, Me)
            Next

            ReDim Normals(iNormalCount - 1)
            For i = 0 To iNormalCount - 1
                Normals(i) = New p3dNormal
                Normals(i).ReadFromFile(P3dReader, Me)
            Next

            ReDim Polygons(iPolygonCount - 1)

            TriangleCount = 0
            Dim triC As Integer = 0
            Dim strTex As String
            For i = 0 To iPolygonCount - 1
                Polygons(i) = New p3dPolygon
                Polygons(i).ReadFromFile(P3dReader, Me)
                'Triangle
                If Polygons(i).iVertexCount = 3 Then
                    TriangleCount += 1

                    triC = 1

                Else
                    TriangleCount += 2
                    triC = 2
                End If

                strTex = Polygons(i).StrTextureName
                If strTex = "" Then
                    strTex = "<unmapped>"
                End If
                ' Nothing only for the first polygon of a fresh instance; that polygon starts both
                ' parallel arrays at index 0.
                If strTextureList Is Nothing Then
                    ReDim strTextureList(0)
                    strTextureList(0) = strTex

                    ReDim iTextureListVertexCount(0)
                    iTextureListVertexCount(0) = triC
                    Polygons(i).iTextureIndex = 0
                Else
                    boolFound = False
                    intCindex = 0
                    ' Linear search by exact name; a hit gives the polygon that index and adds to
                    ' that texture's total.
                    While boolFound = False And intCindex <= strTextureList.Length - 1
                        If strTextureList(intCindex) = strTex Then
                            boolFound = True
                            Polygons(i).iTextureIndex = intCindex
                        Else
                            intCindex += 1
                        End If
                    End While

                    ' A new name is appended and the count array grows with it; the new slot
                    ' starts at 0, so += leaves triC. E.g. polygons with A (triangle), B (quad), A
                    ' (triangle) give list [A, B], totals [2, 2] and indices 0, 1, 0.
                    If boolFound = False Then
                        ReDim Preserve strTextureList(strTextureList.Length)
                        strTextureList(strTextureList.Length - 1) = strTex
                        Polygons(i).iTextureIndex = strTextureList.Length - 1

                        ReDim Preserve iTextureListVertexCount(iTextureListVertexCount.Length)
                        iTextureListVertexCount(iTextureListVertexCount.Length - 1) += triC
                    Else
                        iTextureListVertexCount(intCindex) += triC
                    End If


                End If
            Next

            TagSignature = P3dReader.ReadBytes(4)
            Dim isEnd As Boolean = False
            i = 0
            ' Reads tags until one reports the end record; that record is kept as the last
            ' element, so WriteToFile replays it, and at least one tag is always read.
            While isEnd = False
                ReDim Preserve Tags(i)
                Tags(i) = New p3dLodTag
                isEnd = Tags(i).ReadFromFile(P3dReader, Me)
                i += 1
            End While


            ' The float follows the tags and picks a name below by exact equality, so a value such
            ' as 1000.5 gets no name.
            ResolutionLod = P3dReader.ReadSingle()

            '
            ' Resolutions at which additional data is defined:
            '	1000		View - Gunner
            '	1100		View - Pilot
            '	1200		View - Cargo
            '	1.e13		Geometry
            '	1.e15		Memory
            '	2.e15		LandContact
            '	3.e15		Roadway 
            '	4.e15		Paths
            '	5.e15		Hitpoints
            '	6.e15		View Geometry
            '	7.e15		Fire Geometry
            '	8.e15		View - Cargo - Geometry
            '	9.e15		View - Cargo - Fire Geometry
            '	1.e16		View - Commander
            '	1.1.e16		View - Commander - Geometry
            '	1.2.e16		View - Commander - Fire Geometry
            '	1.3.e16		View - Pilot - Geometry
            '	1.4.e16		View - Pilot - Fire Geometry
            '	1.5.e16		View - Gunner - Geometry
            '	1.6.e16		View - Gunner - Fire Geometry
            '


            Select Case ResolutionLod
                Case 1.0E+03F
                    StrResolution = "View - Gunner"
                Case 1.1E+03F
                    StrResolution = "View - Pilot"
                Case 1.2E+03F
                    StrResolution = "View - Cargo"
                Case 1.0E+13F
                    StrResolution = "Geometry"
                Case 1.0E+15F
                    StrResolution = "Memory"
                Case 2.0E+15F
                    StrResolution = "LandContact"
                Case 3.0E+15F
                    StrResolution = "Roadway "
                Case 4.0E+15F
                    StrResolution = "Paths"
                Case 5.0E+15F
                    StrResolution = "Hitpoints"
                Case 6.0E+15F
                    StrResolution = "View Geometry"
                Case 7.0E+15F
                    StrResolution = "Fire Geometry"
                Case 8.0E+15F
                    StrResolution = "View - Cargo - Geometry"
                Case 9.0E+15F
                    StrResolution = "View - Cargo - Fire Geometry"
                Case 1.0E+16F
                    StrResolution = "View - Commander"
                Case 1.1E+16F
                    StrResolution = "View - Commander - Geometry"
                Case 1.2E+16F
                    StrResolution = "View - Commander - Fire Geometry"
                Case 1.3E+16F
                    StrResolution = "View - Pilot - Geometry"
                Case 1.4E+16F
                    StrResolution = "View - Pilot - Fire Geometry"
                Case 1.5E+16F
                    StrResolution = "View - Gunner - Geometry"
                Case 1.6E+16F
                    StrResolution = "View - Gunner - Fire Geometry"

                Case Else
                    StrResolution = ResolutionLod
            End Select

            ' Run last because the maps need the finished texture list and both object builds need
            ' every polygon.
            LoadMaps()
            LoadObjects()
            LoadMapObjects()
        Catch ex As Exception
            MsgBox("Error P3dlod.ReadFromFile: " & ex.Message, MsgBoxStyle.Critical, "Error...")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds this lod from another one in the same order as ReadFromFile, giving vertices,
    ''' normals, polygons and tags new instances through their own Copy; call it on a fresh
    ''' instance, since the texture list is appended to as on read.
    ''' </summary>
    Public Sub Copy(ByVal lod As P3dLod, ByRef p3d As p3d)

        MyModel = p3d
        ' Arrays are reference types, so these header fields share the source lod's byte arrays
        ' rather than holding copies.
        signature = lod.signature
        MajorVersion = lod.MajorVersion
        MinorVersion = lod.MinorVersion
        VertexCount = lod.VertexCount
        iVertexCount = lod.iVertexCount
        NormalCount = lod.NormalCount
        iNormalCount = lod.iNormalCount
        PolygonCount = lod.PolygonCount
        iPolygonCount = lod.iPolygonCount
        Flags = lod.Flags


        Dim i As Integer = 0
        Dim intCindex As Integer = 0
        Dim boolFound As Boolean = False

        ReDim Vertice(iVertexCount - 1)
        For i = 0 To iVertexCount - 1
            Vertice(i) = New p3dVertex
            Vertice(i).Copy(lod.Vertice(i), Me)
        Next

        ReDim Normals(iNormalCount - 1)
        For i = 0 To iNormalCount - 1
            Normals(i) = New p3dNormal
            Normals(i).Copy(lod.Normals(i), Me)
        Next

        ReDim Polygons(iPolygonCount - 1)

        TriangleCount = 0
        Dim triC As Integer = 0
        Dim strTex As String
        ' The texture list and totals are rebuilt from the copied polygons rather than taken from
        ' the source, and each copied polygon gets its iTextureIndex here.
        For i = 0 To iPolygonCount - 1
            Polygons(i) = New p3dPolygon
            Polygons(i).Copy(lod.Polygons(i), Me)
            'Triangle
            If Polygons(i).iVertexCount = 3 Then
                TriangleCount += 1

                triC = 1

            Else
                TriangleCount += 2
                triC = 2
            End If

            strTex = Polygons(i).StrTextureName
            If strTex = "" Then
                strTex = "<unmapped>"
            End If
            If strTextureList Is Nothing Then
                ReDim strTextureList(0)
                strTextureList(0) = strTex

                ReDim iTextureListVertexCount(0)
                iTextureListVertexCount(0) = triC
                Polygons(i).iTextureIndex = 0
            Else
                boolFound = False
                intCindex = 0
                While boolFound = False And intCindex <= strTextureList.Length - 1
                    If strTextureList(intCindex) = strTex Then
                        boolFound = True
                        Polygons(i).iTextureIndex = intCindex
                    Else
                        intCindex += 1
                    End If
                End While

                If boolFound = False Then
                    ReDim Preserve strTextureList(strTextureList.Length)
                    strTextureList(strTextureList.Length - 1) = strTex
                    Polygons(i).iTextureIndex = strTextureList.Length - 1

                    ReDim Preserve iTextureListVertexCount(iTextureListVertexCount.Length)
                    iTextureListVertexCount(iTextureListVertexCount.Length - 1) += triC
                Else
                    iTextureListVertexCount(intCindex) += triC
                End If


            End If
        Next

        TagSignature = lod.TagSignature

        ' Copies every tag by count, including the end record, so the copy writes out the same tag
        ' list.
        ReDim Tags(lod.Tags.Length - 1)
        For i = 0 To lod.Tags.Length - 1
            Tags(i) = New p3dLodTag
            Tags(i).Copy(lod.Tags(i), Me)
        Next

        ResolutionLod = lod.ResolutionLod
        StrResolution = lod.StrResolution
        ' Each derived list is cleared before its rebuild so it starts empty; with no texture
        ' names LoadMaps leaves Maps as Nothing.
        Maps = Nothing
        LoadMaps()
        MyObjects = Nothing
        LoadObjects()

        MyMapObjects = Nothing
        LoadMapObjects()

    End Sub

    ''' <summary>
    ''' Writes in the order ReadFromFile reads; StrResolution, the texture list and the maps are not
    ''' written and are derived again on the next read.
    ''' </summary>
    Sub WriteToFile(ByRef P3dWriter As System.IO.BinaryWriter)
        P3dWriter.Write(signature)          'char[4];
        P3dWriter.Write(MajorVersion)       'UInt32
        P3dWriter.Write(MinorVersion)       'UInt32
        P3dWriter.Write(VertexCount)        'UInt32
        P3dWriter.Write(NormalCount)        'UInt32
        P3dWriter.Write(PolygonCount)       'UInt32
        P3dWriter.Write(Flags)              'UInt32

        Dim i As Integer
        For i = 0 To iVertexCount - 1
            Vertice(i).WriteToFile(P3dWriter)
        Next

        For i = 0 To iNormalCount - 1
            Normals(i).WriteToFile(P3dWriter)
        Next

        For i = 0 To iPolygonCount - 1
            Polygons(i).WriteToFile(P3dWriter)
        Next


        '----= Tagg =----
        P3dWriter.Write(TagSignature)       '// TAGG

        For i = 0 To Tags.Length - 1
            Tags(i).WriteToFile(P3dWriter)
        Next
        P3dWriter.Write(ResolutionLod)

    End Sub

    ''' <summary>
    ''' Moves vertices for one animation frame: each move affects the vertices whose byte in the
    ''' matching named tag is nonzero, passing its transformed position with a weight relative to
    ''' what that vertex has already received.
    ''' </summary>
    Sub ApplyRtm(ByVal anim As rtmFrame)
        'calculate influence
        Dim i, i2 As Integer
        Dim influence(iVertexCount - 1) As Double
        ' Copies of the starting positions, so every move transforms the position from before this
        ' frame, not one already moved by an earlier move.
        Dim newcoords(iVertexCount - 1) As Tcoords
        For i = 0 To iVertexCount - 1
            newcoords(i) = New Tcoords
            newcoords(i).Copy(Vertice(i).coords)
        Next

        Dim move As rtmFrameMove
        Dim strComponent As String
        For i = 0 To anim.Moves.Length - 1
            move = anim.Moves(i)
            strComponent = move.ComponentName.ToLower
            Dim boolFoundTag As Boolean = False
            Dim iTag As Integer = 0

            ' Case-insensitive search for the first tag named like the move's component; a move
            ' with no such tag changes nothing.
            While boolFoundTag = False AndAlso iTag <= Tags.Length - 1
                If Tags(iTag).StrName.ToLower = strComponent Then
                    boolFoundTag = True
                Else
                    iTag += 1
                End If
            End While

            If boolFoundTag = True Then

                ' One byte per vertex, read by vertex index, so the tag data must hold at least
                ' iVertexCount bytes; a zero byte leaves that vertex out of this move.
                Dim data() As Byte = Tags(iTag).Data
                For i2 = 0 To iVertexCount - 1
                    If data(i2) >= 1 Then
                        Dim w As Single = 1.0
                        ' Bytes 1 and 2 give weight 1; above 2 the weight drops by 0.01 per
                        ' rounded step, e.g. 130 gives 1 - round(128 / 2.55555) * 0.01 = 0.5, and
                        ' 255 gives 0.01.
                        Select Case data(i2)
                            Case 2
                                w = 1.0
                            Case Is > 2
                                w = 1.0 - (Math.Round((data(i2) - 2) / 2.55555)) * 0.01
                        End Select
                        influence(i2) += w
                        Dim c As New Tcoords
                        c.Copy(newcoords(i2))
                        c.Multiply(move.Transform)
                        ' The weight passed is w over the vertex's running total, e.g. two moves
                        ' of weight 1 on one vertex pass 1 and then 0.5.
                        Vertice(i2).coords.AddWeightedCoord(c, CSng(w / influence(i2)))
                    End If
                Next
            End If
        Next


    End Sub

    ''' <summary>
    ''' Errors are shown but not rethrown, so the caller continues with Maps possibly partly built.
    ''' </summary>
    Sub LoadMaps()
        Try
            Dim intTer As Integer
            If Not strTextureList Is Nothing Then
                ReDim Maps(strTextureList.Length - 1)
                For intTer = 0 To Maps.Length - 1
                    Maps(intTer) = New P3dLodMap
                    Maps(intTer).init(Me, strTextureList(intTer), Me)
                Next
            End If
        Catch ex As Exception
            MsgBox("Error P3dlod.LoadMaps: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    ''' <summary>
    ''' The loop stops at the last index without comparing it, so that map is returned both when it
    ''' matches and when no name matches; Maps must hold at least one entry.
    ''' </summary>
    Function GetLodMap(ByVal tex As String) As P3dLodMap
        Dim intTer As Integer = 0
        Dim boolFound As Boolean = False
        While intTer < Maps.Length - 1 And boolFound = False
            If Maps(intTer).strTextureName = tex Then
                boolFound = True
            Else
                intTer += 1
            End If
        End While

        Return Maps(intTer)
    End Function

    ''' <summary>
    ''' A polygon starts a new object only if its MyObject is still Nothing when reached, so a
    ''' polygon that an earlier addPolygon call assigned is skipped.
    ''' </summary>
    Sub LoadObjects()
        Try
            Dim i As Integer = 0
            Dim io As Integer = 0
            For i = 0 To iPolygonCount - 1
                If Polygons(i).MyObject Is Nothing Then
                    ReDim Preserve MyObjects(io)
                    MyObjects(io) = New p3dObject
                    MyObjects(io).addPolygon(Polygons(i))
                    io += 1
                End If
            Next
        Catch ex As Exception
            MsgBox("Error P3dlod.LoadObjects: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the existing map objects first, then groups polygons by MyMapObject the same way
    ''' LoadObjects does.
    ''' </summary>
    Sub LoadMapObjects()
        Try
            Dim i As Integer = 0
            If Not MyMapObjects Is Nothing Then
                For Each mapob As p3dMapObject In MyMapObjects
                    mapob.Clear()
                Next
            End If
            For Each p3dPol As p3dPolygon In Polygons
                If p3dPol.MyMapObject Is Nothing Then
                    ReDim Preserve MyMapObjects(i)
                    MyMapObjects(i) = New p3dMapObject
                    MyMapObjects(i).addPolygon(p3dPol)
                    i += 1
                End If
            Next
        Catch ex As Exception
            MsgBox("Error P3dlod.LoadMapObjects: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub


End Class
