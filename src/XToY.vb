''' <summary>
''' Base class of the exporters that read a Firebird database into another form (FirebirdToFirebird,
''' FirebirdToExcel).
''' </summary>
Public MustInherit Class XToY
End Class
