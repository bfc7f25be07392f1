' Stand-in for the protection tool's decoder, which this project does not hold. ProtectedStreamReader
' calls it for streams whose header marks them encoded; this project writes no working decoder for
' what its code hides, so such streams are refused.
Friend Module StreamDecoder

    Sub Decode(ByVal source As System.IO.Stream, ByVal destination As System.IO.Stream)
        Throw New NotSupportedException("Encoded protected streams need the protection tool's decoder, which is not part of msplugin.")
    End Sub

End Module
