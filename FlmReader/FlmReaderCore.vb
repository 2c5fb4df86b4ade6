' Parses a binary scene file into an ordered set of Section objects, exposes them for reading and
' editing, and writes them back out field by field. Read copies the whole file into memory and
' reads a fixed 60-byte header. It then uses the header's counts to size the index, text,
' direction, slider and end-block sections, and walks data blocks identified by their leading type
' and size until the stream ends. Every section is stored under the next consecutive integer key
' from 0, and Write and RecalcTEO both look sections up by those keys. RecalcTEO rebuilds text
' offsets, padding and the header's text size from the current strings, so running it after
' editing text and before Write keeps those fields in step with what is written.
Imports System.IO
Imports FlmReader.Element

''' <summary>
''' One instance holds the sections of one file. Read adds to m_Sections without clearing it, so
''' calling Read twice on the same instance raises an ArgumentException from the duplicate key 0
''' when the second header is added.
''' </summary>
Public Class FlmReaderCore
    Private m_sFileName As String
    Private m_isDirty As Boolean
    Private m_Pos As Long
    ''' <summary>
    ''' Keys come from the running SecNum counter in Read, so they run 0, 1, 2 and so on without
    ''' gaps, in file order. The sorted dictionary keeps enumeration in that order, and Write relies
    ''' on the gapless keys to walk every section by number.
    ''' </summary>
    Private m_Sections As New SortedDictionary(Of Int32, Section)
    ''' <summary>
    ''' Byte length of the last file passed to Read, taken from the stream before any parsing; edits
    ''' made afterwards don't change it.
    ''' </summary>
    Private m_Size As Int32

    Public Property FileName() As String
        Get
            Return m_sFileName
        End Get
        Set(ByVal Value As String)
            m_sFileName = Value
            ' Setting the name through the property marks the instance dirty, whereas Read stores
            ' its parameter in the field directly and leaves the flag as it was.
            m_isDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Default property, so callers can write reader(3). The argument is a dictionary key rather
    ''' than a position, though the two coincide because keys are gapless. A key that was never
    ''' added raises KeyNotFoundException. After a successful Read, key 0 is the header.
    ''' </summary>
    Default Public ReadOnly Property SectionItem(ByVal x As Int32) As Section
        Get
            Return m_Sections.Item(x)
        End Get
    End Property

    ''' <summary>
    ''' Since keys start at 0 without gaps, the valid arguments for SectionItem are 0 to Count - 1.
    ''' </summary>
    Public ReadOnly Property Count() As Int32
        Get
            Return m_Sections.Count
        End Get
    End Property

    Public ReadOnly Property Size() As Int32
        Get
            Return m_Size
        End Get
    End Property

    ''' <summary>
    ''' Returns True whenever it returns at all; an unreadable file, a header with an unexpected
    ''' magic value, or a data block with a bad type or size raises an exception instead. Sections
    ''' whose header count is zero are not added and take no key, so the keys of later sections
    ''' shift down. Sliders and EndBlock are added even when empty. The order of the blocks below
    ''' must match the byte order in the file, because each one reads from wherever the previous one
    ''' left the shared stream.
    ''' </summary>
    Public Function Read(ByVal FileName As String) As Boolean
        Dim arrBytes() As Byte
        Dim br As BinaryReader
        Dim iCount As Integer
        Dim SecNum As Integer = 0
        Dim srcHeader, srcExtras, srcEnvPyros, srcGenres, srcTEOffsets, srcTextEntries, srcDirections, srcSliders, srcEndBlock As Section
        Dim srcType As Section
        Dim ElementIndex As Int32
        Dim BlockNum As Int32
        Dim arrLength As Int32
        ' The parameter goes straight into the field, bypassing the FileName property and its
        ' dirty flag.
        m_sFileName = FileName

        'Read input file into a BinaryReader
        Dim fs As New FileStream(m_sFileName, FileMode.Open, FileAccess.Read)
        ' The whole file is copied into a MemoryStream, so every section reads from one seekable
        ' in-memory stream and the file can be closed before parsing starts. CInt limits this to
        ' lengths that fit in an Int32.
        arrLength = CInt(fs.Length)
        Dim ms As New MemoryStream(arrLength)
        Me.m_Size = arrLength
        br = New BinaryReader(fs)
        arrBytes = br.ReadBytes(arrLength)
        ms.Write(arrBytes, 0, arrLength)
        ' Rewinds to offset 0 after the copy; otherwise the header read below would start at the
        ' end of the copied data.
        ms.Seek(0, SeekOrigin.Begin)
        br.Close()
        fs.Close()

        '
        'Read File Header
        srcHeader = New Section
        srcHeader.Name = "MainHeader"
        srcHeader.Desc = "Fixed-Size (60B) Header"
        srcHeader.NoChanges = True
        ' The definition order fixes the indexes used later: 1 is MagicNumber, 2 TextElementSize,
        ' 11 GenreCount, 12 EnvPyroCount, 13 TECount, 14 SliderCount, 17 DirectionsCount and 20
        ' Extras. Inserting or moving a definition here shifts every Item(n) lookup in this class,
        ' including those in Verify and RecalcTEO.
        srcHeader.DefineElement("HeaderSize", "Bytes to end of this Header Structure", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("MagicNumber", "[18 for Orig TM, 19 for TM + S&E]", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("TextElementSize", "Size of TextElements, in Bytes", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("CrewTE", "Crew scene: ", ElementType.etInt32, 0, False, True)
        srcHeader.DefineElement("Unk1 -1", "[Always -1]", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("YearStart", "Year Starting (0 for no start)", ElementType.etSingle, 0, False, False)
        srcHeader.DefineElement("YearEnd", "Year Ending (0 for no end)", ElementType.etSingle, 0, False, False)
        srcHeader.DefineElement("Trickiness", "What is 'Trickiness' anyway??", ElementType.etSingle, 0, False, False)
        srcHeader.DefineElement("SceneNameTE", "Index of SceneName [Always -1]", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("SceneSisNameTE", "Index of SceneSisName [Always -1]", ElementType.etInt32, 0, False, False)
        srcHeader.DefineElement("SceneDesc", "Index of Scene Description [Always -1]", ElementType.etInt32, 0, False, False)
        ' The widths add up to the 60 bytes in the description. The eleven 4-byte fields before
        ' this one take 44 bytes. These four single bytes, the two Int16s, the next four bytes and
        ' the final Int32 then add 4 bytes each.
        srcHeader.DefineElement("GenreCount", "# of TextEntries for Genres", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("EnvPyroCount", "# of TEs for CraneRig, or Pyrotechnics [0,1]", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("TECount", "Count of TextElements ", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("SliderCount", "# of Sliders", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("StartFrame", "What frame 'filming' starts on", ElementType.etInt16, 0, False, False)
        srcHeader.DefineElement("CountElements", "Count of all Elements", ElementType.etInt16, 0, False, False)
        srcHeader.DefineElement("DirectionsCount", "# of Direction entries", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("EditFlags1", "Special Flags [6, 14, 22]", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("SceneHeads", "# of Elements starting Timelines", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("Extras", "# of Extras", ElementType.etByte, 0, False, False)
        srcHeader.DefineElement("ShotTE", "[Shot:xxx]or [ai_trailer]: ", ElementType.etInt32, 0, False, True)
        srcHeader.ReadAll(ms)

        ' The header must sit under key 0 because Verify and RecalcTEO both fetch it by that key.
        m_Sections.Add(SecNum, srcHeader)
        SecNum += 1

        ' Verification runs only after the header has been stored, since Verify reads it back from
        ' key 0; when it fails, the exception leaves the header behind in the dictionary.
        If Not Me.Verify() Then Throw New Exception("File is not a valid Lionhead .flm file.")


        'Define the Extra Section
        srcExtras = New Section
        srcExtras.Name = "Extras"
        srcExtras.Desc = "Extras TextEntry indexes, Count @ Header.Element(20)"
        srcExtras.Type = ElementType.etInt32
        ' Each extra is one Int32 text-entry index, so a count of 3 defines three elements and
        ' consumes 12 bytes.
        iCount = srcHeader.Item(20).Value
        ' With a zero count nothing is read and SecNum is not advanced, so the next section that
        ' is present takes this key.
        If iCount > 0 Then
            For ElementIndex = 0 To iCount - 1
                srcExtras.DefineElement("Extra-" & ElementIndex, "Index TE: ", ElementType.etInt32, 0, False, True)
            Next
            srcExtras.ReadAll(ms)
            m_Sections.Add(SecNum, srcExtras)
            SecNum += 1
        End If

        'Define the EnvPyros Section
        srcEnvPyros = New Section
        srcEnvPyros.Name = "EnvPyros"
        srcEnvPyros.Desc = "Crane rig and pyrotechnics TextEntry. Count @ Header.Element(12) Usually ony zero or one."
        srcEnvPyros.Type = ElementType.etInt32
        ' EnvPyros, and the Genres section after it, follow the Extras pattern of one Int32
        ' text-entry index per counted item, taken from header indexes 12 and 11.
        iCount = srcHeader.Item(12).Value
        If (iCount > 0) Then
            For ElementIndex = 0 To iCount - 1
                srcEnvPyros.DefineElement("EnvPyro-" & ElementIndex, "Index TE: ", ElementType.etInt32, 0, False, True)
            Next
            srcEnvPyros.ReadAll(ms)
            m_Sections.Add(SecNum, srcEnvPyros)
            SecNum += 1
        End If

        'Define the Genre Section
        srcGenres = New Section
        srcGenres.Name = "Genres"
        srcGenres.Desc = "Genre TextEntries, Count @ Header.Element(11)"
        srcGenres.Type = ElementType.etInt32
        iCount = srcHeader.Item(11).Value
        If (iCount > 0) Then
            For ElementIndex = 0 To iCount - 1
                srcGenres.DefineElement("Genre-" & ElementIndex, "Index TE:  ", ElementType.etInt32, 0, False, True)
            Next
            srcGenres.ReadAll(ms)
            m_Sections.Add(SecNum, srcGenres)
            SecNum += 1
        End If

        'Define the TextEntry Offsets Section
        srcTEOffsets = New Section
        srcTEOffsets.Name = "TEOffsets"
        srcTEOffsets.Desc = "TextEntry Offsets from this section's start, Count @ Header.Element(13) Only used for loading hints for TextElements"
        srcTEOffsets.Type = ElementType.etInt32
        ' One Int32 per text entry, counted by the header's TECount. These values must be read
        ' before the text section is defined, because each string's length is computed from them.
        iCount = srcHeader.Item(13).Value
        If (iCount > 0) Then
            For ElementIndex = 0 To iCount - 1
                srcTEOffsets.DefineElement("TEOffset-" & ElementIndex, "Int32 " & ElementIndex, ElementType.etInt32, 0, False, False)
            Next
            srcTEOffsets.ReadAll(ms)
            m_Sections.Add(SecNum, srcTEOffsets)
            SecNum += 1
        End If

        'Define the TextEntry Section
        srcTextEntries = New Section
        srcTextEntries.Name = "TextElements"
        srcTextEntries.Desc = "Strings, lengths in offsets in TEOffsets, Count @ Header.Element(13)"
        srcTextEntries.Type = ElementType.etText
        ' The same TECount drives both sections, so whenever text entries exist the TEOffsets
        ' section is present and sits at the key just before TextElements, which RecalcTEO depends
        ' on.
        iCount = srcHeader.Item(13).Value
        If (iCount > 0) Then
            For ElementIndex = 0 To iCount - 1
                ' String lengths are the gaps between consecutive offsets, and the last string
                ' runs up to the header's TextElementSize. Example: offsets 0, 6 and 15 with a
                ' TextElementSize of 20 give lengths 6, 9 and 5, so the section consumes exactly
                ' 20 bytes.
                If ElementIndex = iCount - 1 Then
                    srcTextEntries.DefineElement("String-" & ElementIndex, "String " & ElementIndex, ElementType.etText, CInt(srcHeader.Item(2).Value) - CInt(srcTEOffsets.Item(ElementIndex).Value), False, False)
                Else
                    srcTextEntries.DefineElement("String-" & ElementIndex, "String " & ElementIndex, ElementType.etText, CInt(srcTEOffsets.Item(ElementIndex + 1).Value) - CInt(srcTEOffsets.Item(ElementIndex).Value), False, False)
                End If
            Next
            srcTextEntries.ReadAll(ms)
            m_Sections.Add(SecNum, srcTextEntries)
            SecNum += 1
        End If

        'Define the Direction Section
        srcDirections = New Section
        srcDirections.Name = "Direction"
        srcDirections.Desc = "TextEntrys for corresponding 'action','cut','take_end','dummy_extra', Count @ Header(17)"
        srcDirections.Type = ElementType.etVaries
        ' Each direction entry is an Int32 text-entry index followed by two Int16 values, so it
        ' takes three elements and 8 bytes. A count of 3 defines nine elements and reads 24 bytes.
        iCount = srcHeader.Item(17).Value
        If (iCount > 0) Then
            For ElementIndex = 0 To iCount - 1
                ' All entries reuse the same element names, so only position within the section
                ' tells them apart.
                srcDirections.DefineElement("DirectionTE: ", "Int32 TE:", ElementType.etInt32, 0, False, True)
                srcDirections.DefineElement("DirectionData", "Int16 " & ElementIndex, ElementType.etInt16, 0, False, False)
                srcDirections.DefineElement("DirectionData", "Int16 " & ElementIndex, ElementType.etInt16, 0, False, False)
            Next
            srcDirections.ReadAll(ms)
            m_Sections.Add(SecNum, srcDirections)
            SecNum += 1
        End If

        'Define the Slider Section
        srcSliders = New Section
        srcSliders.Name = "Sliders"
        srcSliders.Desc = "Data Slider Defs."
        srcSliders.Type = ElementType.etInt32

        ' rdr wraps ms itself, so its reads and seeks move the same position that every ReadAll
        ' call uses. The data-block loop below also uses it to peek ahead.
        Dim rdr As New BinaryReader(ms)
        Dim intSlider As Integer
        Dim blockCounter As Integer
        Dim iPositionCount As Integer
        Dim intSliderTE As Integer

        ' Slider blocks vary in length, so their layout is found by a pre-scan with rdr before any
        ' elements are read through ReadAll.
        intSlider = CInt(srcHeader.Item(14).Value)
        If intSlider > 0 Then
            ' The start offset is saved so the stream can be rewound once the pre-scan has walked
            ' past the slider data.
            srcSliders.Start = CInt(rdr.BaseStream.Position)
            ' blockCounter starts at 0 by default and counts sliders, while ElementIndex counts
            ' positions within one slider. Position element names therefore restart at 0 for each
            ' slider.
            While blockCounter <> intSlider
                ' Each slider begins with an Int32 count of positions followed by that many Int32
                ' text-entry indexes, and the count itself becomes the first element. Example: two
                ' sliders with counts 2 and 0 define 1 + 2 + 1 = 4 elements and occupy 16 bytes.
                iPositionCount = rdr.ReadInt32
                ' The slider element's description is the text entry at the slider's own number.
                ' Each position's description is the text entry named by the index just read. Both
                ' lookups need the TextElements section filled in already.
                srcSliders.DefineElement("SliderElement " & blockCounter, srcTextEntries.Item(blockCounter).Value, ElementType.etInt32, 0, False, False)
                If iPositionCount > 0 Then
                    For ElementIndex = 0 To iPositionCount - 1
                        intSliderTE = rdr.ReadInt32
                        srcSliders.DefineElement("SliderPosition" & ElementIndex, srcTextEntries.Item(intSliderTE).Value, ElementType.etInt32, 0, False, False)
                    Next
                End If
                blockCounter += 1
            End While
            ' Rewinding to Start lets ReadAll read the very bytes the pre-scan walked, now through
            ' the elements it defined.
            rdr.BaseStream.Seek(srcSliders.Start, SeekOrigin.Begin)
        End If

        ' This runs even when the slider count is zero, leaving an empty Sliders section under its
        ' own key.
        srcSliders.ReadAll(ms)
        m_Sections.Add(SecNum, srcSliders)
        SecNum += 1

        'Define the EndBlock Section
        srcEndBlock = New Section()
        srcEndBlock.Name = "EndBlock"
        srcEndBlock.Desc = "Ending Block of -1's"
        srcEndBlock.Type = ElementType.etInt32
        ' The end block holds one Int32 per slider, taken from the same SliderCount; with 4
        ' sliders it reads 16 bytes.
        For ElementIndex = 0 To CInt(srcHeader.Item(14).Value) - 1
            srcEndBlock.DefineElement(ElementIndex & "_EndBlock", "-1 Elements ", ElementType.etInt32, 0, False, False)
        Next
        srcEndBlock.ReadAll(ms)
        m_Sections.Add(SecNum, srcEndBlock)
        SecNum += 1

        'Define DataBlocks According to type
        'Section (or object) size should be multiples of 4 bytes
        'Sections may terminate with a block of [-1,8]
        Dim sType, sSize As Int32
        ' Every remaining byte is treated as a sequence of data blocks. Each block starts with an
        ' Int32 type and an Int32 size, and the size counts the whole block including those two
        ' fields, as the fixed layouts below show.
        While rdr.BaseStream.Position < rdr.BaseStream.Length
            sType = rdr.ReadInt32
            sSize = rdr.ReadInt32
            ' The type and size are only peeked. Seeking back 8 bytes leaves the stream at the
            ' block start, so each layout below begins with its own Type and Size elements and
            ' ReadAll reads the block from its first byte.
            rdr.BaseStream.Seek(-8, SeekOrigin.Current)

            ' A negative type, a type above 9, or a size larger than the bytes left from the block
            ' start stops the read and reports the block's offset. Example: at offset 1000 in a
            ' 1100-byte stream, a size of 120 fails because only 100 bytes remain.
            If sType < 0 Or sType > 9 Or sSize > rdr.BaseStream.Length - rdr.BaseStream.Position Then
                Throw New Exception("Bad File Definition in " & Me.FileName & " at Offset " & rdr.BaseStream.Position)
            End If

            ' A fresh Section for each block. Most cases lay out a fixed set of fields in byte
            ' order, then add one trailing element per 4 bytes of sSize beyond that fixed width.
            srcType = New Section()
            Select Case sType
                Case 0
                    '0 ~ AnimSubItem
                    srcType.Name = "Type0"
                    ' BlockNum numbers the data blocks from 0 and only appears in descriptions.
                    ' It is separate from SecNum.
                    srcType.Desc = "Section Type 0, Section #" & BlockNum
                    ' The fixed Type0 layout is 72 bytes. It has 16 bytes for Type, Size, ID and
                    ' an Int32, then 16 for four Singles, four single bytes, two link counts, four
                    ' Int32s and a three-Int32 reference block.
                    srcType.DefineElement("Type", "Type 0", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [72,76,84,96,100,120]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("0_Int", "[0,1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("X", "X (unused?)", ElementType.etSingle, 0, False, False) 'Unknown
                    srcType.DefineElement("Y", "Y (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rot (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("RefBlockCount", "RefBlock Structure count [1,2]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("0_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("0_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("0_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0,1,3,6,7,12]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements [0,1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("0_Int", "[-1,0,1-2500]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("0_Int", "[0-110]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("0_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("0_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Refblock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "Refblock: Actor Ref? [-1,0,1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("0_Int", "Refblock: Unknown [200,448,478,701,791]", ElementType.etInt32, 0, False, False)
                    If sSize > 72 Then
                        ' Bytes beyond the 72-byte layout become Oversize Int32s. The division is
                        ' floating point, so an 84-byte block gives (84 - 72) / 4 - 1 = 2 and
                        ' three extra elements.
                        For ElementIndex = 0 To (sSize - 72) / 4 - 1
                            srcType.DefineElement("Oversize", "RefBlock, Links1, or Links2 OverSize " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 1
                    'Animation Object (AI Action)
                    srcType.Name = "Animation"
                    srcType.Desc = "Animation Object, Section #" & BlockNum
                    ' The Animation layout is 84 bytes: the same 44-byte opening as Type0 (Type,
                    ' Size, ID, an Int32, four Singles, four single bytes and two link counts),
                    ' then seven Int32s and the 12-byte reference block.
                    srcType.DefineElement("Type", "Type 1", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [84, 88]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("1_Int", "[1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("X", "X Location", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y", "Y Location", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z Location", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rotation", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("RefBlockCount", "RefBlock Structure count [1,2]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("1_Byte", "[1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("1_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("1_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("1_Int", "[-1,0,1-55,60-66,70,72,73,75,80,85,86,90,100,112,120...]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("1_Int", "[0-30,32-33,35,40,48,50,55,60,65,75]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("DirectionIndex", "BitValue of Direction Sync Index [0,1,2,4]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("1_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ActionTE", "TE: ", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("1_Int", "looping/loopcount? [-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("DevMode", "When not -1, this is a TextElement Index [-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Refblock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "Refblock: Actor Ref ? [0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("1_Int", "Refblock: Unknown [200]", ElementType.etInt32, 0, False, False)
                    ' An 88-byte block, the other listed size, adds one Oversize element.
                    If sSize > 84 Then
                        For ElementIndex = 0 To (sSize - 84) / 4 - 1
                            srcType.DefineElement("Oversize", "RefBlock, Links1, or Links2 OverSize " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 2
                    'MotionPath Object
                    srcType.Name = "MotionPath"
                    srcType.Desc = "MotionPath Object, Section #" & BlockNum
                    ' The MotionPath layout is 132 bytes. It has the 44-byte opening, three Int32s
                    ' and a Single, then twelve Singles for the start, two intermediate and end
                    ' points. Duration, ActionTE, TweenFlag and the 12-byte reference block
                    ' complete it.
                    srcType.DefineElement("Type", "Type 2", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [132]", ElementType.etInt32, 0, False, False)

                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("2_Int", "[0,1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("X Lot", "X positon in Lot View", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y Lot", "Y positon in Lot View", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z Lot", "Z positon in Lot View", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot Lot", "Rotation in Lot View", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("RefBlockCount", "RefBlock Structure count [1,2]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("2_Byte", "[0,1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("2_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("2_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0,1,2,3,4]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements[0,1,2,3,4]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("2_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("2_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("2_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("2_Single", "[0]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("X Start", "X Position Start", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y Start", "Y Position Start", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z Start", "Z Position Start", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("X Pos 1", "X Position 1", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y Pos 1", "Y Position 1", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z Pos 1", "Z Position 1", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("X Pos 2", "X Position 2", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y Pos 2", "Y Position 2", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z Pos 2", "Z Position ", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("X End", "X Position End", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y End", "Y Position End", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z End", "X Position End", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Duration", "Duration ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("ActionTE", "TE: ", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("TweenFlag", "Flag if path is followed ?", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Refblock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "Refblock: Actor Ref ? [-1,0,1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("2_Int", "Refblock: Unknown [200]", ElementType.etInt32, 0, False, False)
                    If sSize > 132 Then
                        For ElementIndex = 0 To (sSize - 132) / 4 - 1
                            srcType.DefineElement("Oversize", "RefBlock, Links1, or Links2 OverSize " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 3
                    'Branch 
                    'determine branch actor count
                    rdr.BaseStream.Seek(64, SeekOrigin.Current)
                    ' The byte at offset 64 from the block start is BranchRefBlockCount in the
                    ' layout below. It is peeked first because the number of trailing weights
                    ' depends on it.
                    Dim intBrCt As Byte = rdr.ReadByte
                    ' Seeking back 65 bytes, the 64 skipped plus the one read, returns to the
                    ' block start so ReadAll begins at the Type field.
                    rdr.BaseStream.Seek(-65, SeekOrigin.Current)

                    srcType.Name = "Branch"
                    srcType.Desc = "Branch Object, Section #" & BlockNum
                    ' The fixed part of a Branch is 76 bytes: 32 for the opening Int32s and
                    ' Singles, then ActorCount, six Int32s, SliderTE, and twelve single bytes
                    ' starting with the peeked count.
                    srcType.DefineElement("Type", "Type 3", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [104,120,128,136...380]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("3_Int", "[0,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("X", "X (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y", "Y (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rotation (unused?)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("ActorCount", "Actors using this branch [1,2,3,4,6]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("3_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("SliderTE", "Index of SliderName [-3,-2,-1,0,1-34...52]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("BranchRefBlockCount", "Count of Branch Refblock Structures [1-10]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("3_Byte", "[0-255]", ElementType.etByte, 0, False, False)
                    ' What is left after the fixed part and one 4-byte weight per counted entry is
                    ' split into 12-byte reference blocks. Example: a 120-byte block with a count
                    ' of 2 gives (120 - 76 - 8) / 12 = 3 reference blocks, then two weights, for
                    ' 76 + 36 + 8 = 120 bytes.
                    For ElementIndex = 0 To (sSize - 76 - (intBrCt * 4)) / 12 - 1
                        srcType.DefineElement("NextElement", "Refblock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                        srcType.DefineElement("Actor", "Refblock: Actor ? [-1,0]", ElementType.etInt32, 0, False, False)
                        srcType.DefineElement("3_Int", "Refblock: [120]", ElementType.etInt32, 0, False, False)
                    Next
                    ' Weights come after all reference blocks, one Single for each unit of the
                    ' count read from offset 64.
                    For ElementIndex = 0 To intBrCt - 1
                        srcType.DefineElement("Weight", "Branch Weight? " & ElementIndex, ElementType.etSingle, 0, False, False)
                    Next
                Case 4
                    srcType.Name = "Type4"
                    srcType.Desc = "Section Type 4, Section #" & BlockNum
                    ' The Type4 layout is 144 bytes and ends in the 12-byte reference block. Each
                    ' element contributes the width of its declared type, whatever its name says.
                    srcType.DefineElement("Type", "Type 4", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [144,148,152]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("4_Int", "[0,2]", ElementType.etInt32, 0, False, False)

                    srcType.DefineElement("X", "X (unused)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y", "Y (unused)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z (unused)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rotation (unused)", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("RefBlockCount?", "Count of Refblock Structures [1]", ElementType.etInt32, 0, False, False) 'possibly Byte, & not block count
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0,1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements [0,1,2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Byte", "[0,1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "[0,1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[-1,0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[1]", ElementType.etInt32, 0, False, False)

                    srcType.DefineElement("4_Int", "[-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "[-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("4_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("4_Single", "Unk", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("4_Int", "[2000]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Single", "[0]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("4_Single", "[0]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("4_Single", "[0]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("4_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("4_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    ' These two are declared as Int16 despite the 4_Int name, so they take 2 bytes
                    ' each and bring the running total from 120 to 124 before the four single
                    ' bytes that follow.
                    srcType.DefineElement("4_Int", "[-1]", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("4_Int", "[-1]", ElementType.etInt16, 0, False, False)
                    '8 bytes arrive here
                    srcType.DefineElement("4_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Byte", "Unk", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("4_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "RefBlock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "RefBlock: Actor ? [-1,0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("4_Int", "RefBlock: [120]", ElementType.etInt32, 0, False, False)

                    ' Anything past 144 bytes becomes Oversize Int32s; a 152-byte block adds two.
                    If sSize > 144 Then
                        For ElementIndex = 0 To (sSize - 144) / 4 - 1
                            srcType.DefineElement("Oversize", "Oversize Int32 " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 5
                    'Prop Object
                    srcType.Name = "Prop"
                    srcType.Desc = "Prop Object, Section #" & BlockNum
                    ' The Prop layout is 64 bytes up to and including the Int32 after the
                    ' rotations. It holds five Int32s, NextElement, Prop, an Int32, two Int16s and
                    ' six Singles.
                    srcType.DefineElement("Type", "Type 5", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [64,80]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("5_Int", "[4]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("5_Int", "Unk", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Prop", "TE: ", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("5_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("LargeDef", "3=short definition, 19=four singles at end [3,19]", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("5_Int16", "[0,1]", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("X", "X Loc", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y", "Y Loc", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z Loc", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("X Rot", "X Rotation", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y Rot", "Y Rotation", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z Rot", "Z Rotation", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("5_Int", "[255]", ElementType.etInt32, 0, False, False)
                    ' An 80-byte Prop carries four extra Singles after the base 64 bytes.
                    If sSize > 64 Then
                        srcType.DefineElement("5_Single", "Unk", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("5_Single", "Unk", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("5_Single", "Unk", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("5_Single", "[0]", ElementType.etSingle, 0, False, False)
                    End If
                    ' Bytes past 80 are defined here as Singles, one per 4 bytes.
                    If sSize > 80 Then
                        For ElementIndex = 0 To (sSize - 80) / 4 - 1
                            srcType.DefineElement("Oversize", "OverSize Int32 " & ElementIndex, ElementType.etSingle, 0, False, False)
                        Next
                    End If
                Case 6
                    'Actor Object
                    Dim intOSCCount, intOSCCond As Byte
                    Dim pos As Long

                    ' Actor blocks take their optional parts from two bytes inside the block
                    ' rather than from sSize. Offset 32 is the Gender byte and offset 35 the
                    ' GenreCount byte of the layout below. The position is saved and restored with
                    ' an absolute seek so ReadAll starts at the Type field.
                    pos = rdr.BaseStream.Position
                    rdr.BaseStream.Seek(32, SeekOrigin.Current)
                    intOSCCount = rdr.ReadByte
                    rdr.BaseStream.Seek(2, SeekOrigin.Current)
                    intOSCCond = rdr.ReadByte
                    rdr.BaseStream.Seek(pos, SeekOrigin.Begin)

                    srcType.Name = "Actor"
                    srcType.Desc = "Actor Object, Section #" & BlockNum
                    ' The fixed Actor layout is 64 bytes: seven Int32s, eight single bytes, six
                    ' Singles and the final Int32 chosen by magic number.
                    srcType.DefineElement("Type", "Type 6", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [72]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("ActorType", "[0=Normal,4=Horse,15=?]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("6_Int", "[0,1,2,255]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Costume", "TE: ", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("6_Byte", "[0-15,23,25,27,29-31,63-64...]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("6_Byte", "1,2 for crew [0,1,2]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("6_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("6_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Gender", "[2=?,3=?,10=?,19=M,22=F,26=M or F]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("6_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Required Role", "[0,1]", ElementType.etByte, 0, False, False) 'Actor is installed as a specific genre extra
                    srcType.DefineElement("GenreCount", "Count of Genres linked to this actor [0-2]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("6_Single", "X ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("6_Single", "Y ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("6_Single", "Z ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("6_Single", "Rot ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("6_Single", "Unk", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("6_Single", "Unk", ElementType.etSingle, 0, False, False)
                    ' Both branches define one Int32 at the same place, so the byte layout is
                    ' identical. Only the last flag differs, and it is set only when the header's
                    ' magic number is 19.
                    If CInt(srcHeader.Item(1).Value) = 19 Then
                        'SquarePegs and Rounded Holes
                        srcType.DefineElement("StuntRisk", "TE: ", ElementType.etInt32, 0, False, True)
                    Else 'base TM
                        srcType.DefineElement("6_Int", "Unk (Stunt Risk in SnE) [255]", ElementType.etInt32, 0, False, False)
                    End If

                    ' A Gender byte above 10 adds four Singles (16 bytes), and each counted genre
                    ' adds one Int32. Example: Gender 2 with a GenreCount of 2 gives 64 + 8 = 72
                    ' bytes, while Gender 22 with the same count gives 88.
                    If intOSCCount > 10 Then
                        srcType.DefineElement("Change_X", "OverSize Costume Change Loc X", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("Change_Y", "OverSize Costume Change Loc Y", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("Change_Z", "OverSize Costume Change Loc Z", ElementType.etSingle, 0, False, False)
                        srcType.DefineElement("Change_R", "OverSize Costume Change Loc Rot", ElementType.etSingle, 0, False, False)
                    End If

                    If intOSCCond > 0 Then
                        For ElementIndex = 0 To intOSCCond - 1
                            srcType.DefineElement("Oversize" & ElementIndex, "TE: Oversize Genre " & ElementIndex, ElementType.etInt32, 0, False, True)
                        Next
                    End If
                Case 7
                    'Camera Object
                    srcType.Name = "Camera"
                    srcType.Desc = "Camera Object, Section #" & BlockNum
                    ' The Camera layout is 116 bytes. It holds Type, Size, ID and five Int32s (32
                    ' bytes), four single bytes, two link counts and five Int32s. Nine Singles for
                    ' location, target, clipping, zoom and rotation, four single bytes and the
                    ' 12-byte reference block follow.
                    srcType.DefineElement("Type", "Type 7", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [116,120,124,148]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("RefBlockCount", "Count of Branch Refblock Structures [1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("7_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("7_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("7_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements [0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Duration", "Ticks ? [-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0-18,20,22,23-25,30,32,34-37,40,42,45,50..]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("DirectionIndex", "BitValue of Direction Sync Index [1,2,4]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Cam X", "Camera Location X", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Cam Y", "Camera Location Y", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Cam Z", "Camera Location Z", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Cam TargX", "Camera Target X", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Cam TargY", "Camera Target Y", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Cam TargZ", "Camera Target Z", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Clipping", "Clip at this depth", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Zoom", "Zoom Amount", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rotation / Sec [0, pi (3.1415926?)]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("MotionFlag", "Flag for Motion ? [0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("StillFlag", "Flag for Still ? [1]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("Transition", "Ticks to Transition [0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("7_Byte", "[0]", ElementType.etByte, 0, False, False)
                    srcType.DefineElement("NextElement", "RefBlock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "RefBlock: Actor ?  [0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("7_Int", "RefBlock: [200]", ElementType.etInt32, 0, False, False)
                    ' The other listed sizes, 120, 124 and 148, add one, two and eight Oversize
                    ' elements.
                    If sSize > 116 Then
                        For ElementIndex = 0 To (sSize - 116) / 4 - 1
                            srcType.DefineElement("Oversize", "RefBlock? OverSize Int32 " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 8
                    'Set Object
                    srcType.Name = "Set"
                    srcType.Desc = "Set Object, Section #" & BlockNum
                    ' The Set layout is 80 bytes: nineteen 4-byte fields, counting the Single,
                    ' plus two Int16s sharing one 4-byte slot.
                    srcType.DefineElement("Type", "Type 8", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [80]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("8_Int", "[7]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Ref to Next Item ID", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[-1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[7]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("8_Int16", "Unk", ElementType.etInt16, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[255]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("8_Single", "2-Int16s?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("8_Int", "[0]", ElementType.etInt32, 0, False, False)

                    ' A Set larger than 80 bytes adds one Oversize Int32 per extra 4 bytes.
                    If sSize > 80 Then
                        For ElementIndex = 0 To (sSize - 80) / 4 - 1
                            srcType.DefineElement("Oversize", "OverSize Int32 " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case 9
                    'FX Item
                    srcType.Name = "FX"
                    srcType.Desc = "FX Object, Section #" & BlockNum
                    ' The FX layout is 124 bytes. It has the 32-byte opening, an Int32 reference
                    ' count and two link counts, seventeen 4-byte fields and the 12-byte reference
                    ' block.
                    srcType.DefineElement("Type", "Type 9", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Size", "Size [124,128]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("ID", "Section ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("9_Int", "[2]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("X", "X", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Y", "Y", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Z", "Z", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Rot", "Rotation", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("RefBlockCount", "Count of Branch Refblock Structures [1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links1Count", "Count of Oversize1 NextElements [0,1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Links2Count", "Count of Oversize2 NextElements [0,1]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Single", "[-1.9 -20.0]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("Duration 1", "Duration ? [0 - 9000]", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("9_Int", "[10,11]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("FX", "TE: ", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("ExpCtlID", "Expression Control ID", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[999999]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Amount", "Amount ?", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Duration 2", "Duration ?", ElementType.etSingle, 0, False, False)
                    srcType.DefineElement("SFX TE", "TE:", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("SFX Mod TE", "TE:", ElementType.etInt32, 0, False, True)
                    srcType.DefineElement("9_Int", "[0-26,28-33,35-38]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("Duration 3", "Duration? [-1,0 - 99999]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "[0]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("NextElement", "Refblock: Ref to Next Item ID", ElementType.etInt32, 0, True, False)
                    srcType.DefineElement("Actor", "Refblock: Actor ? [-1,0,1,2,3]", ElementType.etInt32, 0, False, False)
                    srcType.DefineElement("9_Int", "Refblock: Unknown [120]", ElementType.etInt32, 0, False, False)
                    ' A 128-byte FX block, the other listed size, adds one Oversize element.
                    If sSize > 124 Then
                        For ElementIndex = 0 To (sSize - 124) / 4 - 1
                            srcType.DefineElement("Oversize", "OverSize Int32 " & ElementIndex, ElementType.etInt32, 0, False, False)
                        Next
                    End If
                Case Else
                    Dim i As Int32
                    For i = 0 To sSize / 4 - 1
                        srcType.DefineElement("UnIdentified" & BlockNum, "Section", ElementType.etInt32, 0, False, False)
                    Next
            End Select

            ' ReadAll consumes the block from its start. The next peek lands on the following
            ' block's Type field only when the layout's width equals sSize; a wider or narrower
            ' layout makes that peek read the wrong bytes.
            srcType.ReadAll(ms)
            m_Sections.Add(SecNum, srcType)
            SecNum += 1
            BlockNum += 1
        End While

        If ms.Position < ms.Length Then
            'Didn't make it to the end of file.  Something went wrong in Data Section
            Dim srcUnknown As Section
            srcUnknown = New Section
            srcUnknown.Name = "Unknown"
            srcUnknown.Desc = "Unknown Section, following DataSections.  Probably due to a Definition Error in the last read DataSection!"
            srcUnknown.Type = ElementType.etVaries
            srcUnknown.NoChanges = True
            For ElementIndex = 0 To (ms.Length - ms.Position) / 4 - 1
                srcUnknown.DefineElement("ErrorUnk" & ElementIndex, "Unknown element as Int32", ElementType.etInt32, 0, False, False)
            Next
            srcUnknown.ReadAll(ms)
            m_Sections.Add(SecNum, srcUnknown)
            SecNum += 1
        End If
        ' Reaching this line means the loop consumed the stream up to its end.
        Return True

    End Function

    ''' <summary>
    ''' Checks only the header's magic number. Key 0 must be present: called before any Read, the
    ''' dictionary lookup raises KeyNotFoundException rather than returning False.
    ''' </summary>
    Public Function Verify() As Boolean
        Dim srcHeader As Section = m_Sections.Item(0)

        ' Only 18 and 19 are accepted; Read later uses 19 to choose the Actor StuntRisk layout.
        If CInt(srcHeader.Item(1).Value) = 18 Or CInt(srcHeader.Item(1).Value) = 19 Then
            Return True 'Most-likely a valid Lionhead Studios .flm
        End If
        Return False 'Invalid file
    End Function

    ''' <summary>
    ''' FileMode.Create truncates an existing file before the first section is written. Only
    ''' IOException is caught, so other failures propagate to the caller; the file is closed
    ''' either way.
    ''' </summary>
    Public Function Write(ByVal FileName As String) As Boolean
        'Save current Document to FileName
        Dim wr As BinaryWriter = Nothing
        Dim SectionIndex, FieldIndex As Int32
        Dim fs As FileStream
        Dim sct As Section
        Dim elm As Element
        Try
            fs = New FileStream(FileName, FileMode.Create, FileAccess.Write)
            wr = New BinaryWriter(fs)
            ' Sections are fetched by keys 0 to Count - 1, which works because Read assigns
            ' gapless keys. The output is the elements' values back to back in that order, with no
            ' headers or padding added here.
            For SectionIndex = 0 To m_Sections.Count - 1
                sct = m_Sections.Item(SectionIndex)
                For FieldIndex = 0 To sct.Count - 1
                    elm = sct.Item(FieldIndex)
                    ' Each case writes the value at the width of its declared element type,
                    ' matching the widths the layouts in Read were built from.
                    Select Case elm.Type
                        Case ElementType.etBoolean
                            wr.Write(DirectCast(elm.Value, Boolean))
                        Case ElementType.etByte
                            wr.Write(DirectCast(elm.Value, Byte))
                        Case ElementType.etSByte
                            wr.Write(DirectCast(elm.Value, SByte))
                        Case ElementType.etInt16
                            wr.Write(DirectCast(elm.Value, Short))
                        Case ElementType.etUInt16
                            wr.Write(DirectCast(elm.Value, UInt16))
                        Case ElementType.etInt32
                            ' Int32 values go through CInt, which converts other numeric types.
                            ' The other cases use DirectCast, which accepts only a value already
                            ' of the target type.
                            wr.Write(CInt(elm.Value))
                        Case ElementType.etUInt32
                            wr.Write(DirectCast(elm.Value, UInt32))
                        Case ElementType.etInt64
                            wr.Write(DirectCast(elm.Value, Int64))
                        Case ElementType.etSingle
                            wr.Write(DirectCast(elm.Value, Single))
                        Case ElementType.etText
                            ' BinaryWriter.Write(Char()) writes the characters in the writer's
                            ' encoding, UTF-8 by default, without the length prefix that
                            ' Write(String) would add. Text entries therefore go out as raw
                            ' characters whose lengths RecalcTEO tracks.
                            wr.Write(DirectCast(elm.Value, String).ToCharArray)
                    End Select
                Next
            Next
        Catch ex As IOException
            ' The error is shown in a message box and False is returned. The Finally block still
            ' closes the writer when it exists.
            MsgBox("Cannot open file " & FileName & ":" & ex.ToString)
            Return False
        Finally
            If wr IsNot Nothing Then wr.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Finds the first section named TEOffsets and treats the next key as the text section, which
    ''' matches Read's order whenever text entries exist. Offsets and lengths are counted in
    ''' characters. Without a TEOffsets section, the search runs past the last key and the lookup
    ''' throws KeyNotFoundException.
    ''' </summary>
    Public Sub RecalcTEO()
        'determine if TET's have been altered and recalculate the TEO array for consistency
        '
        Dim sText, sPrevText As String
        Dim sTEOffset As Int32
        Dim sPadded As String
        Dim SectionNum, TEOCount, LastTE, TextLength As Int32
        Dim MainHeader, TEOffsets, TextElements As Section
        SectionNum = 0
        Do Until m_Sections.Item(SectionNum).Name = "TEOffsets"
            SectionNum += 1
        Loop
        TEOffsets = m_Sections.Item(SectionNum)
        TextElements = m_Sections.Item(SectionNum + 1)
        LastTE = TextElements.Count - 1
        ' Offset 0 is kept as read. Each later offset is the previous offset plus the previous
        ' string's length; for example, offset 0 with a first string of four characters gives
        ' offset 4 for the second entry.
        For TEOCount = 1 To LastTE
            sPrevText = CStr(TextElements.Item(TEOCount - 1).Value)
            sTEOffset = CInt(TEOffsets.Item(TEOCount - 1).Value) + sPrevText.Length
            TEOffsets.Item(TEOCount).Value = sTEOffset
        Next
        'Store updated TEO Section
        m_Sections.Item(SectionNum) = TEOffsets

        'remove NULL bytes from last TextEntry
        sText = CStr(TextElements.Item(LastTE).Value)
        ' Stripping nulls from the last entry lets the padding below be rebuilt from the real
        ' text, so repeated calls don't pile up padding.
        sText = Replace(sText, vbNullChar, vbNullString)
        TextElements.Item(LastTE).Value = sText

        'pad out last text entry to multiple of 4 bytes
        TEOCount = 0
        ' Sums every entry's length, with the last entry already stripped. The loop ends with
        ' TEOCount one past LastTE, so TEOCount - 1 below is the last entry.
        Do Until TEOCount > LastTE
            sText = CStr(TextElements.Item(TEOCount).Value)
            TEOCount += 1
            TextLength += sText.Length
        Loop
        sPadded = CStr(TextElements.Item(TEOCount - 1).Value)
        ' Mod binds tighter than subtraction, so the pad count is 4 - (TextLength Mod 4). Example:
        ' entries of 4 and 2 characters give TextLength 6, and 6 Mod 4 = 2, so two nulls are
        ' appended and the last entry becomes 4 characters.
        sPadded = sPadded & New String(vbNullChar, 4 - TextLength Mod 4 Mod 4)
        TextElements.Item(TEOCount - 1).Value = sPadded
        ' The element's Size is set to the padded length so the header total below uses the new
        ' width.
        TextElements.Item(TEOCount - 1).Size = sPadded.Length

        'recalculate the size of the TextElements block
        MainHeader = m_Sections.Item(0)
        ' The header's TextElementSize becomes the last offset plus the last entry's size: offsets
        ' 0 and 4 with a padded last entry of 4 give 8. Read sizes the last string from this
        ' value, so it has to stay in step with the text.
        MainHeader.Item(2).Value = CInt(TEOffsets.Item(LastTE).Value) + TextElements.Item(LastTE).Size

    End Sub


End Class
