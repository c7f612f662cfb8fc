Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Builds the page's string resource from the markup, so that Default.aspx stays its one source.
''' The resource is the static text of the RadCodeBlock elements, in order, each cut around its
''' &lt;%= %&gt; expression, written as a Win32 .res file whose entry has type 101 and name 101.
''' Usage: StringResource Default.aspx out.res
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer

        Dim Markup As String = File.ReadAllText(args(0))
        Dim Text As New StringBuilder()

        For Each Block As Match In Regex.Matches(Markup, "<telerik:RadCodeBlock[^>]*>(.*?)</telerik:RadCodeBlock>", RegexOptions.Singleline)
            ' The expression itself is written by the page class at render time, between two slices.
            Text.Append(Regex.Replace(Block.Groups(1).Value, "<%=.*?%>", "", RegexOptions.Singleline))
        Next

        Dim Data() As Byte = New UTF8Encoding(False).GetBytes(Text.ToString())

        Using Writer As New BinaryWriter(File.Create(args(1)))
            ' The .res format starts with an empty entry, then holds the one string resource.
            WriteEntry(Writer, 0, 0, New Byte() {})
            WriteEntry(Writer, 101, 101, Data)
        End Using

        Return 0

    End Function

    ''' <summary>
    ''' Writes one entry: its 32-byte header with ordinal type and name, language 0, then the data
    ''' padded to a 4-byte boundary.
    ''' </summary>
    Private Sub WriteEntry(ByVal Writer As BinaryWriter, ByVal TypeID As Short, ByVal NameID As Short, ByVal Data() As Byte)
        Writer.Write(Data.Length)
        Writer.Write(32)
        Writer.Write(&HFFFFS) : Writer.Write(TypeID)
        Writer.Write(&HFFFFS) : Writer.Write(NameID)
        Writer.Write(0)
        Writer.Write(CShort(If(TypeID = 0, 0, &H30)))
        Writer.Write(0S)
        Writer.Write(0)
        Writer.Write(0)
        Writer.Write(Data)
        Writer.Write(New Byte((4 - Data.Length Mod 4) Mod 4 - 1) {})
    End Sub

End Module
