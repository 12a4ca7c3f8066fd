Imports System
Imports System.IO
Imports System.Linq
Imports Microsoft.Build.Framework
Imports Microsoft.Build.Utilities

' Build task of StringResource.targets: writes the Win32 .res file holding the string resource of
' the compiled pages (type 0xEBB, ID 101), each slice at its offset.
Public Class WriteStringResource
    Inherits Task

    ' resource\<offset>.txt items with a Size metadata
    <Required>
    Public Property Slices As ITaskItem()

    <Required>
    Public Property OutputFile As String

    Public Overrides Function Execute() As Boolean
        ' Lay the slices out: spaces everywhere, each slice's text at its offset
        Dim total As Integer = Slices.Max(Function(s) Offset(s) + Size(s))
        Dim data As Byte() = Enumerable.Repeat(CByte(32), total).ToArray()
        For Each slice As ITaskItem In Slices
            Dim text As Byte() = File.ReadAllBytes(slice.ItemSpec)
            If text.Length > Size(slice) OrElse text.Any(Function(b) b > 127) Then
                Log.LogError("{0}: more than {1} bytes, or not ASCII", slice.ItemSpec, Size(slice))
                Return False
            End If
            ' The padding goes after the first line break (at the end when there is none)
            Dim cut As Integer = Array.IndexOf(text, CByte(10)) + 1
            If cut = 0 Then cut = text.Length
            Array.Copy(text, 0, data, Offset(slice), cut)
            Array.Copy(text, cut, data, Offset(slice) + Size(slice) - (text.Length - cut), text.Length - cut)
        Next

        ' The .res file: the empty entry every .res starts with, then type 0xEBB, name 101
        Using w As New BinaryWriter(File.Create(OutputFile))
            For Each entry As Integer() In {New Integer() {0, 0, 0}, New Integer() {total, &HEBB, 101}}
                w.Write(entry(0)) ' data size
                w.Write(32) ' header size
                w.Write(&HFFFF Or (entry(1) << 16)) ' type ID
                w.Write(&HFFFF Or (entry(2) << 16)) ' name ID
                w.Write(0L) ' data version, memory flags, language
                w.Write(0L) ' version, characteristics
            Next
            w.Write(data)
            w.Write(New Byte((4 - total Mod 4) Mod 4 - 1) {}) ' pad to 4 bytes
        End Using
        Return True
    End Function

    Private Shared Function Offset(slice As ITaskItem) As Integer
        Return Integer.Parse(Path.GetFileNameWithoutExtension(slice.ItemSpec))
    End Function

    Private Shared Function Size(slice As ITaskItem) As Integer
        Return Integer.Parse(slice.GetMetadata("Size"))
    End Function
End Class
