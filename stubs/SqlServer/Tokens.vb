' Stand-in for SQL Server: the token stream of one reply (TDS 7.4), in little-endian order.
Public Class Tokens
    Private ReadOnly _data As New MemoryStream()
    Private _lastDone As Long = -1
    Public Failed As Boolean

    Public Shared Function BVarchar(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Public Shared Function UsVarchar(ByVal text As String) As Byte()
        Return BitConverter.GetBytes(CUShort(text.Length)).Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Public Shared Function BVarbyte(ByVal bytes As Byte()) As Byte()
        Return New Byte() {CByte(bytes.Length)}.Concat(bytes).ToArray()
    End Function

    Public Sub Token(ByVal type As Byte, ByVal data As Byte(), Optional ByVal withLength As Boolean = True)
        _data.WriteByte(type)
        If withLength Then _data.Write(BitConverter.GetBytes(CUShort(data.Length)))
        _data.Write(data)
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Token(&HE3, New Byte() {type}.Concat(newValue).Concat(oldValue).ToArray())
    End Sub

    ''' <summary>DONE (FD), DONEPROC (FE) or DONEINPROC (FF) with status, current command and row count.</summary>
    Public Sub Done(ByVal status As Short, ByVal command As Short, ByVal count As Long, ByVal type As Byte)
        _data.WriteByte(type)
        _lastDone = _data.Position
        _data.Write(BitConverter.GetBytes(status))
        _data.Write(BitConverter.GetBytes(command))
        _data.Write(BitConverter.GetBytes(count))
    End Sub

    Public Sub ErrorToken(ByVal message As String)
        Failed = True
        Dim body As New MemoryStream()
        body.Write(BitConverter.GetBytes(50000))
        body.Write({1, 16})
        body.Write(UsVarchar(message))
        body.Write(BVarchar("SqlServer stand-in"))
        body.WriteByte(0)
        body.Write(BitConverter.GetBytes(1))
        Token(&HAA, body.ToArray())
    End Sub

    ''' <summary>Ends a batch: its last DONE loses DONE_MORE.</summary>
    Public Sub FinishBatch()
        If _lastDone < 0 Then Done(0, 0, 0, &HFD)
        Dim buffer As Byte() = _data.GetBuffer()
        buffer(CInt(_lastDone)) = CByte(buffer(CInt(_lastDone)) And &HFE)
    End Sub

    Public Function ToArray() As Byte()
        Return _data.ToArray()
    End Function
End Class
