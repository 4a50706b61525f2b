''' <summary>
''' Reads the data bytes of an embedded sample image: S3 records at the low 24 bits of their
''' address, the address the updater writes them to; Intel HEX data records at their address.
''' </summary>
Module Images

    ''' <summary>The image's lines, as modFile.ReadResource gives them to the updates.</summary>
    Public Function Sample(ByVal type As Integer) As String()
        Dim lines() As String = Nothing
        Assert.True(modFile.ReadResource(type, lines))
        Return lines
    End Function

    Public Function Records(ByVal type As Integer) As Dictionary(Of Long, Byte)
        Dim map As New Dictionary(Of Long, Byte)
        For Each line As String In Sample(type)
            Dim address As Long
            Dim data As String
            If line.StartsWith("S3") Then
                address = CLng("&H" & line.Substring(6, 6))
                data = line.Substring(12, line.Length - 14)
            ElseIf line.StartsWith(":") AndAlso line.Substring(7, 2) = "00" Then
                address = CLng("&H" & line.Substring(3, 4))
                data = line.Substring(9, line.Length - 11)
            Else
                Continue For
            End If
            For i As Integer = 0 To data.Length \ 2 - 1
                map(address + i) = Convert.ToByte(data.Substring(i * 2, 2), 16)
            Next
        Next
        Return map
    End Function

    Public Sub AssertHolds(ByVal memory As DeviceStandIn.Memory, ByVal type As Integer)
        For Each pair In Records(type)
            Assert.Equal(pair.Value, memory.Read(pair.Key, 1)(0))
        Next
    End Sub

End Module
