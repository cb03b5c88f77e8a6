Module modSNMPWalk

    Public Structure SNMPWalkResult

        Public ReturnOID As String
        Public ReturnType As String
        Public ReturnValue As String

    End Structure

    ''' <summary>
    ''' Walks the subtree under OID with GetNext requests and returns every SNMPWalkResult in it, in order.
    ''' </summary>
    Public Function SNMPWalkStart(ByVal OID As String, ByVal Community As String, ByVal IPAddress As String) As ArrayList

        Dim Results As New ArrayList
        Dim Root As String = OID.TrimStart("."c) & "."
        Dim NextOID As String = OID

        Do
            Dim Result As SNMPWalkResult = GetSNMPResponse(IPAddress, Community, NextOID, True)
            If Result.ReturnOID Is Nothing OrElse Not Result.ReturnOID.StartsWith(Root) OrElse Result.ReturnOID = NextOID Then Exit Do
            Results.Add(Result)
            NextOID = Result.ReturnOID
        Loop

        Return Results

    End Function

End Module
