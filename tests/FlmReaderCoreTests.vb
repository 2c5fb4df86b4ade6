''' <summary>
''' Checks FlmReaderCore against scene files that SceneBuilder writes to temporary paths; each test
''' builds or alters a sample, saves it, reads it through ReadFile and looks sections up by name
''' with Find. The tests cover section order and values after Read, a byte-identical round trip
''' through Write, and offsets that RecalcTEO must follow after a text is edited. They also check
''' that Read refuses a wrong magic number, an unknown block type and a wrong block size.
''' </summary>
Public Class FlmReaderCoreTests
    Private Shared Function ReadFile(ByVal path As String) As FlmReaderCore
        Dim flm As New FlmReaderCore
        flm.Read(path)
        Return flm
    End Function

    ''' <summary>
    ''' Linear scan by Name that returns the first matching section, or Nothing when none matches;
    ''' MainFormTests reuses it to inspect saved output.
    ''' </summary>
    Friend Shared Function Find(ByVal flm As FlmReaderCore, ByVal name As String) As Section
        For i As Integer = 0 To flm.Count - 1
            If flm.SectionItem(i).Name = name Then Return flm.SectionItem(i)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Read_ParsesSectionsInFileOrderWithTheirValues()
        Dim path As String = SceneBuilder.Sample().Save()
        Dim flm = ReadFile(path)

        Dim names = Enumerable.Range(0, flm.Count).Select(Function(i) flm.SectionItem(i).Name).ToArray
        Assert.Equal({"MainHeader", "Extras", "TEOffsets", "TextElements", "Direction", "Sliders", "EndBlock",
                      "Animation", "Prop", "Actor", "Camera", "FX"}, names)
        Assert.Equal(CInt(New FileInfo(path).Length), flm.Size)
        Assert.Equal(path, flm.FileName)
        Assert.Equal(0, Find(flm, "Extras").Item(0).Value)
        Dim texts = Find(flm, "TextElements")
        Assert.Equal("Bob" & vbNullChar, texts.Item(0).Value)
        Assert.Equal("Speed" & vbNullChar, texts.Item(2).Value)
        Assert.Equal(3, Find(flm, "Sliders").Count)
        Assert.Equal("Bob" & vbNullChar, Find(flm, "Sliders").Item(0).Desc)
        Assert.Equal(2.0F, Find(flm, "Animation").Item(4).Value)
        Assert.Equal(26, Find(flm, "Actor").Count)
        Assert.Equal(1.0F, Find(flm, "Camera").Item(24).Value)
    End Sub

    <Fact>
    Public Sub Write_GivesBackTheBytesThatWereRead()
        Dim s = SceneBuilder.Sample()
        Dim outPath As String = Path.GetTempFileName()
        ReadFile(s.Save()).Write(outPath)
        Assert.Equal(s.Bytes(), File.ReadAllBytes(outPath))
    End Sub

    <Fact>
    Public Sub RecalcTEO_FollowsAChangedTextLength()
        Dim flm = ReadFile(SceneBuilder.Sample().Save())
        ' "Bob" plus its null is 4 characters and "Roberta" plus its null is 8, so every later
        ' offset must grow by 4.
        Find(flm, "TextElements").Item(0).Value = "Roberta" & vbNullChar
        flm.RecalcTEO()

        Dim offsets = Find(flm, "TEOffsets")
        Assert.Equal({0, 8, 30}, Enumerable.Range(0, 3).Select(Function(i) CInt(offsets.Item(i).Value)).ToArray)
        ' 8 + 22 + "Speed" = 35 characters, so the last entry gets one null and the block ends at 36.
        Assert.Equal("Speed" & vbNullChar, Find(flm, "TextElements").Item(2).Value)
        ' Item 2 of the header section is the third integer SceneBuilder writes, the total text
        ' length: 32 for the sample, 36 after the edit.
        Assert.Equal(36, flm.SectionItem(0).Item(2).Value)

        Dim outPath As String = Path.GetTempFileName()
        flm.Write(outPath)
        ' Reading the written file back shows that the later sections still line up after the text
        ' block grew.
        Dim back = ReadFile(outPath)
        Assert.Equal("Roberta" & vbNullChar, Find(back, "TextElements").Item(0).Value)
        Assert.Equal("Speed" & vbNullChar, Find(back, "TextElements").Item(2).Value)
        Assert.Equal(2.0F, Find(back, "Animation").Item(4).Value)
    End Sub

    <Fact>
    Public Sub Read_RefusesAWrongMagicNumber()
        Dim s = SceneBuilder.Sample()
        s.Magic = 17
        Dim ex = Assert.Throws(Of Exception)(Sub() ReadFile(s.Save()))
        Assert.StartsWith("File is not a valid", ex.Message)
    End Sub

    <Fact>
    Public Sub Read_RefusesABlockWhoseTypeOrSizeIsOutOfRange()
        Dim tooLong = SceneBuilder.Sample()
        ' The FX block's size field now claims 128 bytes, while only 124 are written.
        SceneBuilder.PutInt(tooLong.Blocks(4), 4, 128)
        Dim badType = SceneBuilder.Sample()
        ' Type 10 is none of the block types the sample uses (1, 5, 6, 7 and 9).
        SceneBuilder.PutInt(badType.Blocks(0), 0, 10)
        For Each s In {tooLong, badType}
            Dim ex = Assert.Throws(Of Exception)(Sub() ReadFile(s.Save()))
            Assert.StartsWith("Bad File Definition", ex.Message)
        Next
    End Sub

    <Fact>
    Public Sub ElementValue_StoresAnEmptyValueOverUnsetAndAValueOfAnotherType()
        Dim text As New Element With {.Type = Element.ElementType.etText}
        ' An empty string must come back as "" rather than as unset, and a later Integer is kept
        ' as an Integer even though the element's type is text.
        text.Value = ""
        Assert.Equal("", text.Value)
        text.Value = 5
        Assert.Equal(5, text.Value)
    End Sub
End Class
