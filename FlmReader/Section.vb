''' <summary>
''' One numbered part of a scene file: a named list of Elements, kept and read in the order they
''' are defined.
''' </summary>
Public Class Section
    Private m_strName As String
    Private m_strDesc As String
    Private m_Type As Element.ElementType
    Private m_blnNoChanges As Boolean = False
    Private m_intStart As Integer
    Private m_Elements As New List(Of Element)

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property
    Public Property Desc() As String
        Get
            Return m_strDesc
        End Get
        Set(ByVal Value As String)
            m_strDesc = Value
        End Set
    End Property
    Public Property Type() As Element.ElementType
        Get
            Return m_Type
        End Get
        Set(ByVal Value As Element.ElementType)
            m_Type = Value
        End Set
    End Property
    Public Property NoChanges() As Boolean
        Get
            Return m_blnNoChanges
        End Get
        Set(ByVal Value As Boolean)
            m_blnNoChanges = Value
        End Set
    End Property
    Public Property Start() As Integer
        Get
            Return m_intStart
        End Get
        Set(ByVal Value As Integer)
            m_intStart = Value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Elements.Count
        End Get
    End Property
    Public ReadOnly Property Item(ByVal i As Integer) As Element
        Get
            Return m_Elements.Item(i)
        End Get
    End Property
    Public ReadOnly Property ElementItem(ByVal i As Integer) As Element
        Get
            Return Item(i)
        End Get
    End Property

    ''' <summary>
    ''' Appends one element; its ID is its index in this section.
    ''' </summary>
    Public Sub DefineElement(ByVal Name As String, ByVal Desc As String, ByVal Type As Element.ElementType, ByVal Size As Integer, ByVal IsIndexed As Boolean, ByVal LookupTE As Boolean)
        Dim elm As New Element
        elm.ID = m_Elements.Count
        elm.Name = Name
        elm.Desc = Desc
        elm.Type = Type
        elm.Size = Size
        elm.IsIndexed = IsIndexed
        elm.LookupTE = LookupTE
        m_Elements.Add(elm)
    End Sub

    ''' <summary>
    ''' Reads every element in order from the stream's current position.
    ''' </summary>
    Public Sub ReadAll(ByVal ms As IO.MemoryStream)
        For Each elm As Element In m_Elements
            elm.Read(ms)
        Next
    End Sub
End Class
