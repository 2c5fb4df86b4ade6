''' <summary>
''' Holds one field of a binary record: its type, name, size, positions and the value decoded from a
''' memory stream. Read picks a BinaryReader call from Type, records where in the stream the value
''' began, and stores the decoded value with its byte width. For text, Read instead uses the Size
''' set beforehand as the byte count. Edits through the Value property set a dirty flag, while Read
''' writes the field directly, so loading a value does not mark it dirty.
''' </summary>
Public Class Element
    Private m_intID As Integer
    Private m_strName As String
    Private m_strDesc As String
    Private m_intSize As Integer
    Private m_Offset As Integer
    Private m_RawOffset As Integer
    Private m_Type As ElementType
    Private m_blnIsDirty As Boolean = False
    Private m_IsIndexed As Boolean = False
    Private m_LookupTE As Boolean = False
    ''' <summary>
    ''' Boxed decoded value whose runtime type follows the branch taken in Read, for example Int16
    ''' for etInt16 and String for etText.
    ''' </summary>
    Private m_Value As Object
    ''' <summary>
    ''' Each member but etVaries has a matching branch in Read; for etVaries Read changes neither
    ''' the value nor the size.
    ''' </summary>
    Enum ElementType
        etBoolean
        etByte
        etSByte
        etInt16
        etUInt16
        etInt32
        etUInt32
        etInt64
        etSingle
        etText
        etVaries
    End Enum
    Public Property ID() As Integer
        Get
            Return m_intID
        End Get
        Set(ByVal Value As Integer)
            m_intID = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' those two is skipped.
            If Not Value = m_strName Then
                m_strName = Value
            End If
        End Set
    End Property
    Public Property Desc() As String
        Get
            Return m_strDesc
        End Get
        Set(ByVal Value As String)
            If Not Value = m_strDesc Then
                m_strDesc = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' For etText this must be set before Read, since it is the byte count to decode; for the other
    ''' types Read overwrites it with the fixed width.
    ''' </summary>
    Public Property Size() As Integer
        Get
            Return m_intSize
        End Get
        Set(ByVal Value As Integer)
            If Not Value = m_intSize Then
                m_intSize = Value
            End If
        End Set
    End Property

    Public Property Offset() As Integer
        Get
            Return m_Offset
        End Get
        Set(ByVal Value As Integer)
            If Not Value = m_Offset Then
                m_Offset = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read sets this to the stream position just before decoding, unlike Offset, which Read never
    ''' touches.
    ''' </summary>
    Public Property RawOffset() As Integer
        Get
            RawOffset = m_RawOffset
        End Get
        Set(ByVal Value As Integer)
            If Not Value = m_RawOffset Then
                m_RawOffset = Value
            End If
        End Set
    End Property
    Public Property IsIndexed() As Boolean
        Get
            Return m_IsIndexed
        End Get
        Set(ByVal Value As Boolean)
            m_IsIndexed = Value
        End Set
    End Property
    Public Property LookupTE() As Boolean
        Get
            Return m_LookupTE
        End Get
        Set(ByVal Value As Boolean)
            m_LookupTE = Value
        End Set
    End Property
    Public Property Type() As ElementType
        Get
            Return m_Type
        End Get
        Set(ByVal Value As ElementType)
            If Not Value = m_Type Then
                m_Type = Value
            End If
        End Set
    End Property
    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Object)
            ' Only a changed value marks the element dirty; assigning an equal value leaves the
            ' flag as it was. Object.Equals also tells an unset value and a value of another type
            ' from the new one.
            If Not Object.Equals(Value, m_Value) Then
                m_Value = Value
                m_blnIsDirty = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads at the stream's current position and advances it, so elements read in turn consume
    ''' consecutive bytes. The reader is not disposed, since disposing it would close ms for the
    ''' elements read after this one. Returns True in every case.
    ''' </summary>
    Public Function Read(ByRef ms As IO.MemoryStream) As Boolean
        Dim br As New IO.BinaryReader(ms)
        ' Example: with the stream at position 10 and type etInt32, RawOffset becomes 10, four
        ' little-endian bytes are read, the position moves to 14 and Size becomes 4.
        Select Case m_Type
            Case ElementType.etBoolean
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadBoolean
                m_intSize = 1
            Case ElementType.etByte
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadByte
                m_intSize = 1
            Case ElementType.etSByte
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadSByte
                m_intSize = 1
            Case ElementType.etInt16
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadInt16
                m_intSize = 2
            Case ElementType.etUInt16
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadUInt16
                m_intSize = 2
            Case ElementType.etInt32
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadInt32
                m_intSize = 4
            Case ElementType.etUInt32
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadUInt32
                m_intSize = 4
            Case ElementType.etInt64
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadInt64
                m_intSize = 8
            Case ElementType.etSingle
                m_RawOffset = br.BaseStream.Position
                m_Value = br.ReadSingle
                m_intSize = 4
            Case ElementType.etText
                ' ReadBytes returns fewer bytes at the end of the stream instead of throwing, and
                ' Size keeps the requested count rather than the count actually read. A Size of 0
                ' yields an empty string.
                Dim encoding As Text.Encoding = Text.Encoding.UTF8
                m_RawOffset = br.BaseStream.Position
                m_Value = encoding.GetString(br.ReadBytes(m_intSize))
        End Select
        Return True
    End Function
End Class
