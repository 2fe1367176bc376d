Imports System.Text

''' <summary>
''' Reads a shortcut's target path and arguments from a .lnk file in the Shell Link binary format.
''' </summary>
Public Class ShellShortcut
    Public ReadOnly Property Path As String = ""
    Public ReadOnly Property Arguments As String = ""

    Public Sub New(LinkFileName As String)
        Dim Data As Byte() = IO.File.ReadAllBytes(LinkFileName)
        Dim LinkFlags As Integer = BitConverter.ToInt32(Data, 20)
        ' The header is 76 bytes long; the target ID list follows it, led by its own size.
        Dim Offset As Integer = 76
        If (LinkFlags And &H1) <> 0 Then Offset += 2 + BitConverter.ToUInt16(Data, Offset)

        If (LinkFlags And &H2) <> 0 Then
            ' LinkInfo: its size, header size and flags, then offsets from its start to the local
            ' base path (at 16) and the common path suffix (at 24), both null-terminated ANSI.
            If (BitConverter.ToInt32(Data, Offset + 8) And &H1) <> 0 Then
                Path = AnsiStringAt(Data, Offset + BitConverter.ToInt32(Data, Offset + 16))
            End If
            Path &= AnsiStringAt(Data, Offset + BitConverter.ToInt32(Data, Offset + 24))
            Offset += BitConverter.ToInt32(Data, Offset)
        End If

        ' String data, each present as its flag says and in this order: name, relative path,
        ' working directory, arguments. Each is a character count, then ANSI or Unicode text.
        Dim IsUnicode As Boolean = (LinkFlags And &H80) <> 0
        Dim TextEncoding As Encoding = If(IsUnicode, Encoding.Unicode, Encoding.Default)
        For Each StringFlag As Integer In {&H4, &H8, &H10, &H20}
            If (LinkFlags And StringFlag) <> 0 Then
                Dim ByteCount As Integer = BitConverter.ToUInt16(Data, Offset) * If(IsUnicode, 2, 1)
                If StringFlag = &H20 Then Arguments = TextEncoding.GetString(Data, Offset + 2, ByteCount)
                Offset += 2 + ByteCount
            End If
        Next
    End Sub

    Private Shared Function AnsiStringAt(Data As Byte(), Start As Integer) As String
        Return Encoding.Default.GetString(Data, Start, Array.IndexOf(Data, CByte(0), Start) - Start)
    End Function
End Class
