''' <summary>
''' Friend interface exposing a read-only key typed as Object, allowing any key type.
''' </summary>
Friend Interface IBoHasKey
    ReadOnly Property key() As Object
End Interface
