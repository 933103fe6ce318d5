' Deep-copies a serializable object graph by writing it with BinaryFormatter into a memory stream
' and reading it back; Nothing returns Nothing.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Public Module modClone
    Public Function DeepClone(Of T)(ByRef orig As T) As T
        If Object.ReferenceEquals(orig, Nothing) Then Return Nothing
        Dim formatter = New BinaryFormatter()
        Dim stream = New MemoryStream()
        formatter.Serialize(stream, orig)
        stream.Seek(0, SeekOrigin.Begin)
        Return CType(formatter.Deserialize(stream), T)
    End Function
End Module
