Imports System.IO

''' <summary>
''' Writes the string resource of a precompiled page as a .res file: the page's static markup as a
''' Win32 resource of type 0xEBB, name 101. Arguments: the markup file, the .res file to write and
''' the lengths of the segments, separated by ";". In the markup file each segment but the last ends
''' at a line that holds only "&lt;!--segment--&gt;"; each is padded with spaces to the length at
''' which the page class reads it.
''' </summary>
Module StringResource
    Function Main(args As String()) As Integer
        Dim parts As String() = File.ReadAllText(args(0)).Split(New String() {"<!--segment-->" & vbLf}, StringSplitOptions.None)
        Dim sizes As String() = args(2).Split(";"c)
        If parts.Length <> sizes.Length Then
            Console.Error.WriteLine("{0}: error: {1} segments, not {2}", args(0), parts.Length, sizes.Length)
            Return 1
        End If
        Dim markup As New Text.StringBuilder
        For i As Integer = 0 To parts.Length - 1
            If parts(i).Length > CInt(sizes(i)) Then
                Console.Error.WriteLine("{0}: error: segment {1} is {2} characters long, more than {3}", args(0), i + 1, parts(i).Length, sizes(i))
                Return 1
            End If
            markup.Append(parts(i).PadRight(CInt(sizes(i))))
        Next
        Dim data As Byte() = Text.Encoding.ASCII.GetBytes(markup.ToString())
        Using w As New BinaryWriter(File.Create(args(1)))
            ' An empty entry, then the resource; each entry's header is 32 bytes.
            For Each entry As Integer() In {New Integer() {0, 0, 0, 0}, New Integer() {data.Length, &HEBB, 101, &H30}}
                w.Write(entry(0))
                w.Write(32)
                For Each word As Integer In {&HFFFF, entry(1), &HFFFF, entry(2)}
                    w.Write(CUShort(word))
                Next
                w.Write(0)
                w.Write(CUShort(entry(3)))
                w.Write(CUShort(0))
                w.Write(0)
                w.Write(0)
            Next
            w.Write(data)
            w.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
        End Using
        Return 0
    End Function
End Module
