''' <summary>
''' Friend interface exposing a readable and writable name string to implementers.
''' </summary>
Friend Interface IBoHasName
    Property name() As String
End Interface
