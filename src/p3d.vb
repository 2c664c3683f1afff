Imports System.IO
Imports P3dUnwrap.BConv




Public Class p3d
    ' le header
    Public signature As Byte()
    Public version As Byte()
    Public lodCount As Byte()
    Public Lods() As P3dLod
    Public DefaultPathToTexture As Byte()

    ' variables STRING
    Public StrSignature As String               ' la signature en String
    Public iVersion As UInt32                   ' la version de la signature format (101 ou 3F8CCCCD)
    Public iLodCount As UInt32                  ' le nombre de lod
    Public Maps() As P3dMap
    Public MapCount As Integer

    ' DESC: read all content of a p3d file
    Public Function readFromFile(ByVal filename As String) As Boolean
        Dim binReader As BinaryReader = Nothing
        Try
            Dim version_ok As Boolean = False

            Dim binFile As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
            binReader = New BinaryReader(binFile)

            ' lecture du p3d dans l'ordre

            ' lecture de la signature
            signature = binReader.ReadBytes(4)
            StrSignature = BytesToStr(signature)

            version = binReader.ReadBytes(4)
            iVersion = BytesToUint32(version)

            lodCount = binReader.ReadBytes(4)	    ' le nombre de lod
            iLodCount = BytesToUint32(lodCount)


            Select Case StrSignature
                Case "MLOD"
                    ' Only MLOD versions 0x101 and 0x3F8CCCCD are read. Hex gives uppercase digits
                    ' without leading zeros, so the strings match that form.
                    If Hex(iVersion) = "101" Or Hex(iVersion) = "3F8CCCCD" Then

                        Dim i As Integer = 0
                        ReDim Preserve Lods(iLodCount - 1)
                        For i = 0 To iLodCount - 1
                            Lods(i) = New P3dLod
                            ' Each lod reads on from the same reader and gets this model as its
                            ' owner, so the lods must be read in file order.
                            Lods(i).ReadFromFile(binReader, Me)
                        Next i

                        ' The 32-byte default texture path comes after the last lod, so it can
                        ' only be read once every lod has been consumed.
                        DefaultPathToTexture = binReader.ReadBytes(32)      ' chemin de base en 32 bytes

                        ' Maps are built from the lods' texture lists, so this must run after all
                        ' lods are loaded.
                        LoadMaps()

                        version_ok = True
                    Else
                        MsgBox("error p3d: Cannot open MLOD v" + Hex(iVersion))
                    End If
                Case "ODOL"
                    ' ODOL
                    MsgBox("error p3d: Cannot open ODOL v" + Hex(iVersion))
                Case Else
                    MsgBox("error p3d: unknown format")
            End Select

            binReader.Close()
            Return version_ok

        Catch a As Exception
            ' After an error the file is closed and the function returns False, the Boolean default.
            If Not binReader Is Nothing Then binReader.Close()
            MsgBox("Error P3dClass.ReadFromP3d: " + a.Message, MsgBoxStyle.Critical, "Error...")
        End Try

    End Function

    ' DESC: Copy content of another p3d object
    Public Sub Copy(ByRef model As p3d)
        ' header
        signature = model.signature
        StrSignature = model.StrSignature
        version = model.version
        iVersion = model.iVersion
        lodCount = model.lodCount
        iLodCount = model.iLodCount


        Dim i As Integer = 0
        ReDim Preserve Lods(iLodCount - 1)
        For i = 0 To iLodCount - 1
            ' The lods are rebuilt with this model as their owner, so they do not point back to
            ' the source model.
            Lods(i) = New P3dLod
            Lods(i).Copy(model.Lods(i), Me)
        Next i

        ' redefinition du chemin de la texture
        DefaultPathToTexture = model.DefaultPathToTexture

        ' on supprimme le tableau de texture pour qu'il soit recharge lors de LoadMaps()
        Maps = Nothing
        ' Maps was cleared first, so this rebuilds the list instead of adding to the old one.
        LoadMaps()

    End Sub

    Public Sub WriteToFile(ByVal filename As String)
        Dim binFile As BinaryWriter = Nothing
        Try
            binFile = New BinaryWriter(File.Create(filename))

            ' The write order mirrors the read order: signature, version, lod count, lods, then
            ' the path.
            binFile.Write(signature)
            binFile.Write(version)
            binFile.Write(lodCount)

            Dim i As Integer = 0
            ReDim Preserve Lods(iLodCount - 1)
            For i = 0 To iLodCount - 1
                Lods(i).WriteToFile(binFile)
            Next

            ' The path block is written only when it holds bytes, so an empty array adds nothing
            ' after the lods.
            If DefaultPathToTexture.Length <> 0 Then
                binFile.Write(DefaultPathToTexture)
            End If

            binFile.Close()
        Catch a As Exception
            If Not binFile Is Nothing Then binFile.Close()
            MsgBox("Error P3dClass.WriteP3d: " + a.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub

    ' DESC: Apply Rtm animation to p3d
    Public Sub ApplyRtm(ByVal anim As rtmFrame)
        Dim i As Integer = 0
        For i = 0 To iLodCount - 1
            Lods(i).ApplyRtm(anim)
        Next
    End Sub

    ' DESC: Load the different texture of all Lod
    Public Sub LoadMaps()
        Try
            Dim i, j, k As Integer
            Dim curLod As P3dLod
            Dim curTex As String
            Dim findTex As Boolean

            For k = 0 To iLodCount - 1
                curLod = Lods(k)
                If (Not curLod.strTextureList Is Nothing) Then
                    For i = 0 To (curLod.strTextureList.Length - 1)
                        curTex = curLod.strTextureList(i)
                        If Maps Is Nothing Then
                            ' si tableau de maps inexistant, on creer le premier element
                            ReDim Preserve Maps(0)
                            Maps(0) = New P3dMap
                            Maps(0).init(curTex, curLod, Me)
                        Else
                            j = 0
                            findTex = False
                            ' recherche si la map existe deja
                            While j <= Maps.Length - 1 And Not findTex
                                If (Maps(j).Filename = curTex) Then
                                    findTex = True
                                Else
                                    j = j + 1
                                End If
                            End While
                            If findTex = True Then
                                ' add Lod to existing texture
                                Maps(j).addLod(curLod)
                            Else
                                ' add map et lod
                                ReDim Preserve Maps(Maps.Length)
                                Maps(Maps.Length - 1) = New P3dMap
                                Maps(Maps.Length - 1).init(curTex, curLod, Me)
                            End If
                        End If
                    Next
                End If
            Next

            ' Lods without faces have no texture list, so a model of such lods has no maps.
            If Maps Is Nothing Then MapCount = 0 Else MapCount = Maps.Length
        Catch a As Exception
            MsgBox("Error P3dClass.LoadMaps: " + a.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub


End Class
