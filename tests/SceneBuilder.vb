''' <summary>
''' Writes small scene files byte by byte, in the layout that FlmReaderCore.Read parses.
''' </summary>
Public Class SceneBuilder
    Public Magic As Integer = 19
    Public Extras As New List(Of Integer)
    Public Texts As New List(Of String)
    Public Directions As Integer
    Public Sliders As New List(Of Integer())
    Public Blocks As New List(Of Byte())

    ''' <summary>A typed block of Size bytes, zero but for its Type and Size fields.</summary>
    Public Shared Function Block(ByVal type As Integer, ByVal size As Integer) As Byte()
        Dim b(size - 1) As Byte
        PutInt(b, 0, type)
        PutInt(b, 4, size)
        Return b
    End Function

    Public Shared Sub PutInt(ByVal b() As Byte, ByVal offset As Integer, ByVal v As Integer)
        BitConverter.GetBytes(v).CopyTo(b, offset)
    End Sub

    Public Shared Sub PutSingle(ByVal b() As Byte, ByVal offset As Integer, ParamArray v() As Single)
        For i As Integer = 0 To v.Length - 1
            BitConverter.GetBytes(v(i)).CopyTo(b, offset + 4 * i)
        Next
    End Sub

    ''' <summary>
    ''' Magic 19, Extra "Bob", three texts (one holding an FX "v3(" point), a Direction, a Slider,
    ''' and an Animation, Prop, Actor (with a costume-change point), Camera and FX.
    ''' </summary>
    Public Shared Function Sample() As SceneBuilder
        Dim s As New SceneBuilder
        s.Extras.Add(0)
        s.Texts.AddRange({"Bob" & vbNullChar, "pos v3(1000,2000,500)" & vbNullChar, "Speed" & vbNullChar})
        s.Directions = 1
        s.Sliders.Add({0, 2})
        Dim anim = Block(1, 84) : PutSingle(anim, 16, 2, 3, 1, 0.5)
        Dim prop = Block(5, 64) : PutSingle(prop, 36, 4, -1, 0, 0, 0, 0.25)
        Dim actor = Block(6, 80) : actor(32) = 19 : PutSingle(actor, 64, 1, 1, 0, 0)
        Dim cam = Block(7, 116) : PutSingle(cam, 64, 6, 2, 5, 0, 0, 1)
        Dim fx = Block(9, 124) : PutSingle(fx, 16, 3, 3, 0, 0) : PutInt(fx, 92, 1)
        s.Blocks.AddRange({anim, prop, actor, cam, fx})
        Return s
    End Function

    Public Function Bytes() As Byte()
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        Dim textSize As Integer = Texts.Sum(Function(t) t.Length)
        w.Write(60) : w.Write(Magic) : w.Write(textSize) : w.Write(-1) : w.Write(-1)
        w.Write(0.0F) : w.Write(0.0F) : w.Write(1.0F)
        w.Write(-1) : w.Write(-1) : w.Write(-1)
        w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(CByte(Texts.Count)) : w.Write(CByte(Sliders.Count))
        w.Write(CShort(0)) : w.Write(CShort(Blocks.Count))
        w.Write(CByte(Directions)) : w.Write(CByte(6)) : w.Write(CByte(1)) : w.Write(CByte(Extras.Count))
        w.Write(-1)
        Extras.ForEach(Sub(e) w.Write(e))
        Dim offset As Integer = 0
        For Each t In Texts
            w.Write(offset)
            offset += t.Length
        Next
        Texts.ForEach(Sub(t) w.Write(t.ToCharArray))
        For d As Integer = 1 To Directions
            w.Write(0) : w.Write(CShort(d)) : w.Write(CShort(0))
        Next
        For Each positions In Sliders
            w.Write(positions.Length)
            For Each p In positions
                w.Write(p)
            Next
        Next
        Sliders.ForEach(Sub(x) w.Write(-1))
        Blocks.ForEach(Sub(b) w.Write(b))
        Return ms.ToArray
    End Function

    ''' <summary>Writes the scene to a new temporary file and returns its path.</summary>
    Public Function Save() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".flm")
        File.WriteAllBytes(path, Bytes())
        Return path
    End Function
End Class
