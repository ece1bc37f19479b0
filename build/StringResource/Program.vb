' Build tool: writes the page's markup text file as a Win32 .res file holding one resource, name ID 101
' of type 0xEBB, the string resource that TemplateControl.ReadStringResource finds in App.dll.
Imports System.IO

Module Program
    Sub Main(args As String())
        Dim data As Byte() = File.ReadAllBytes(args(0))
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(args(1))))
        Using writer As New BinaryWriter(File.Create(args(1)))
            ' Every .res file opens with an empty entry.
            WriteHeader(writer, 0, 0, 0)
            WriteHeader(writer, data.Length, &HEBB, 101)
            writer.Write(data)
            writer.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
        End Using
    End Sub

    Private Sub WriteHeader(writer As BinaryWriter, dataSize As Integer, type As UShort, name As UShort)
        writer.Write(dataSize)
        writer.Write(32)
        For Each word As UShort In {&HFFFFUS, type, &HFFFFUS, name}
            writer.Write(word)
        Next
        writer.Write(New Byte(15) {})
    End Sub
End Module
