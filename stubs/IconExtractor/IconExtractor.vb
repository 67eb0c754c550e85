' Stand-in for TsudaKageyu.IconExtractor, an outside library that no package registry here serves.
' Written from RalneDor's callers (ucLaunchButton and winIcon), with only the members that they call:
' it reads a file as a PE image (32- or 64-bit), walks its resource directory and builds one icon
' for each RT_GROUP_ICON resource, in directory order, from the RT_ICON resources that it names.
Imports System.Drawing
Imports System.IO

Namespace TsudaKageyu

    Public Class IconExtractor
        Private Const RT_ICON As Integer = 3
        Private Const RT_GROUP_ICON As Integer = 14

        Private m_Data As Byte()
        Private m_ResourceOffset As Integer
        Private m_Sections As New List(Of Integer())
        Private m_IconFiles As New List(Of Byte())

        ''' <summary>
        ''' Reads the whole file. A file that is not a PE image throws InvalidDataException.
        ''' </summary>
        Public Sub New(FileName As String)
            m_Data = File.ReadAllBytes(FileName)
            If m_Data.Length < 64 OrElse ReadUInt16(0) <> &H5A4D Then Throw New InvalidDataException("Not a PE file: " & FileName)
            Dim pe As Integer = ReadInt32(&H3C)
            If pe < 0 OrElse pe + 24 > m_Data.Length OrElse ReadInt32(pe) <> &H4550 Then Throw New InvalidDataException("Not a PE file: " & FileName)
            Dim sectionCount As Integer = ReadUInt16(pe + 6)
            Dim optionalHeader As Integer = pe + 24
            Dim optionalSize As Integer = ReadUInt16(pe + 20)
            ' PE32 keeps its data directories at offset 96 of the optional header, PE32+ at 112.
            Dim directories As Integer = optionalHeader + If(ReadUInt16(optionalHeader) = &H20B, 112, 96)
            For i As Integer = 0 To sectionCount - 1
                Dim s As Integer = optionalHeader + optionalSize + i * 40
                ' Virtual address, virtual size, raw size, raw offset.
                m_Sections.Add({ReadInt32(s + 12), ReadInt32(s + 8), ReadInt32(s + 16), ReadInt32(s + 20)})
            Next
            ' The resource table is data directory 2; an image without one holds no icons.
            Dim resourceRva As Integer = ReadInt32(directories + 2 * 8)
            If resourceRva = 0 Then Exit Sub
            m_ResourceOffset = RvaToOffset(resourceRva)

            Dim icons As New Dictionary(Of Integer, Byte())
            Dim groups As New List(Of Byte())
            For Each typeEntry As Integer() In ReadDirectory(m_ResourceOffset)
                If typeEntry(0) <> RT_ICON AndAlso typeEntry(0) <> RT_GROUP_ICON Then Continue For
                For Each nameEntry As Integer() In ReadDirectory(DirectoryOffset(typeEntry))
                    ' The first language of each resource is taken.
                    Dim languages As List(Of Integer()) = ReadDirectory(DirectoryOffset(nameEntry))
                    If languages.Count = 0 Then Continue For
                    Dim data As Byte() = ReadDataEntry(m_ResourceOffset + (languages(0)(1) And &H7FFFFFFF))
                    If typeEntry(0) = RT_ICON Then
                        icons(nameEntry(0)) = data
                    Else
                        groups.Add(data)
                    End If
                Next
            Next
            For Each group As Byte() In groups
                Dim ico As Byte() = BuildIconFile(group, icons)
                If ico IsNot Nothing Then m_IconFiles.Add(ico)
            Next
        End Sub

        ''' <summary>
        ''' The icon at this position in GetAllIcons.
        ''' </summary>
        Public Function GetIcon(Index As Integer) As Icon
            Return New Icon(New MemoryStream(m_IconFiles(Index)))
        End Function

        Public Function GetAllIcons() As Icon()
            Dim result(m_IconFiles.Count - 1) As Icon
            For i As Integer = 0 To m_IconFiles.Count - 1
                result(i) = GetIcon(i)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Turns a GRPICONDIR (14-byte entries ending in the RT_ICON id) into an .ico file (16-byte
        ''' entries ending in the image's file offset), followed by the images themselves.
        ''' </summary>
        Private Shared Function BuildIconFile(Group As Byte(), Icons As Dictionary(Of Integer, Byte())) As Byte()
            Dim count As Integer = BitConverter.ToUInt16(Group, 4)
            Dim images As New List(Of Byte())
            Dim entries As New List(Of Integer)
            For i As Integer = 0 To count - 1
                Dim e As Integer = 6 + i * 14
                If e + 14 > Group.Length Then Exit For
                Dim id As Integer = BitConverter.ToUInt16(Group, e + 12)
                If Icons.ContainsKey(id) Then
                    entries.Add(e)
                    images.Add(Icons(id))
                End If
            Next
            If entries.Count = 0 Then Return Nothing

            Dim ms As New MemoryStream
            Dim w As New BinaryWriter(ms)
            w.Write(CUShort(0))
            w.Write(CUShort(1))
            w.Write(CUShort(entries.Count))
            Dim offset As Integer = 6 + entries.Count * 16
            For i As Integer = 0 To entries.Count - 1
                ' Width, height, colour count, reserved, planes and bit count are copied as they are.
                w.Write(Group, entries(i), 8)
                w.Write(images(i).Length)
                w.Write(offset)
                offset += images(i).Length
            Next
            For Each image As Byte() In images
                w.Write(image)
            Next
            Return ms.ToArray
        End Function

        ''' <summary>
        ''' Each entry is {name or id, offset}; named entries keep the offset of their name.
        ''' </summary>
        Private Function ReadDirectory(Offset As Integer) As List(Of Integer())
            Dim entries As New List(Of Integer())
            Dim count As Integer = ReadUInt16(Offset + 12) + ReadUInt16(Offset + 14)
            For i As Integer = 0 To count - 1
                Dim e As Integer = Offset + 16 + i * 8
                entries.Add({ReadInt32(e), ReadInt32(e + 4)})
            Next
            Return entries
        End Function

        Private Function DirectoryOffset(Entry As Integer()) As Integer
            If (Entry(1) And &H80000000) = 0 Then Throw New InvalidDataException("Resource directory entry is not a directory")
            Return m_ResourceOffset + (Entry(1) And &H7FFFFFFF)
        End Function

        Private Function ReadDataEntry(Offset As Integer) As Byte()
            Dim start As Integer = RvaToOffset(ReadInt32(Offset))
            Dim data(ReadInt32(Offset + 4) - 1) As Byte
            Array.Copy(m_Data, start, data, 0, data.Length)
            Return data
        End Function

        Private Function RvaToOffset(Rva As Integer) As Integer
            For Each s As Integer() In m_Sections
                If Rva >= s(0) AndAlso Rva < s(0) + Math.Max(s(1), s(2)) Then Return Rva - s(0) + s(3)
            Next
            Throw New InvalidDataException("Address outside every section")
        End Function

        Private Function ReadUInt16(Offset As Integer) As Integer
            Return BitConverter.ToUInt16(m_Data, Offset)
        End Function

        Private Function ReadInt32(Offset As Integer) As Integer
            Return BitConverter.ToInt32(m_Data, Offset)
        End Function
    End Class

End Namespace
