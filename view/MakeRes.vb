Imports System.IO

''' <summary>
''' Writes the page's string resource, which ASP.ip_ipgraph_aspx slices by byte offset: each
''' markup piece in the folder named by the first argument is padded with spaces to its slice's
''' length, the three are joined, and the result is written to the .res file named by the second
''' argument as the Win32 resource with type 0xEBB and id 101, which App.dll gets through its
''' Win32Resource property.
''' </summary>
Module MakeRes

    Sub Main(ByVal args As String())
        Dim pieces() As String = {"Masterhead.html", "BeforeSelect.html", "AfterSelect.html"}
        Dim sizes() As Integer = {273302, 575, 800}
        Dim data(sizes.Sum() - 1) As Byte
        Dim offset As Integer = 0
        For i As Integer = 0 To pieces.Length - 1
            Dim piece() As Byte = File.ReadAllBytes(Path.Combine(args(0), pieces(i)))
            Dim slice(sizes(i) - 1) As Byte
            Array.Fill(slice, CByte(32))
            ' Throws when a piece is longer than its slice.
            Array.Copy(piece, slice, piece.Length)
            slice.CopyTo(data, offset)
            offset += sizes(i)
        Next
        Using writer As New BinaryWriter(File.Create(args(1)))
            ' A .res file starts with an empty entry.
            WriteEntry(writer, 0, 0, New Byte() {})
            WriteEntry(writer, &HEBB, 101, data)
        End Using
    End Sub

    ''' <summary>
    ''' One entry: its 32-byte header (data size, header size, type and name as ordinals, then
    ''' data version, memory flags, language, version and characteristics), then the data padded
    ''' to four bytes.
    ''' </summary>
    Private Sub WriteEntry(ByVal writer As BinaryWriter, ByVal type As UShort, ByVal id As UShort, ByVal data() As Byte)
        writer.Write(data.Length)
        writer.Write(32)
        writer.Write(&HFFFFUS) : writer.Write(type)
        writer.Write(&HFFFFUS) : writer.Write(id)
        writer.Write(0) : writer.Write(0S) : writer.Write(0S) : writer.Write(0) : writer.Write(0)
        writer.Write(data)
        writer.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
    End Sub
End Module
