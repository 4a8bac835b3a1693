''' <summary>
''' An empty module that declares no members, so it adds no behaviour.
''' </summary>
Module Cat_KHF
End Module
