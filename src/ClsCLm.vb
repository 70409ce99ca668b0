''' <summary>
''' Keeps ColumnTable items in insertion order in an ArrayList and maps each Name, ignoring case, to
''' its list position in a Hashtable, so items can be read or replaced by index or by name.
''' </summary>
Public Class ClsCLm
    Private arLs As ArrayList = New ArrayList()
    Private Hsh As Hashtable = New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    Public Sub Add(value As ColumnTable)
        arLs.Add(value)
        ' Throws if the name is already present in any letter case; the third item added maps to
        ' index 2.
        Hsh.Add(value.Name, arLs.Count - 1)
    End Sub

    Default Public Property Item(ix As Integer) As ColumnTable
        Get
            Return CType(arLs(ix), ColumnTable)
        End Get
        Set(value As ColumnTable)
            arLs(ix) = value
        End Set
    End Property

    Default Public Property Item(clm As String) As ColumnTable
        Get
            Return CType(arLs(CInt(Hsh(clm))), ColumnTable)
        End Get
        Set(value As ColumnTable)
            arLs(CInt(Hsh(clm))) = value
        End Set
    End Property

    Public Readonly Property Count() As Integer
        Get
            Return arLs.Count
        End Get
    End Property

    Public Readonly Property Contains(ItemName As String) As Boolean
        Get
            Return Hsh.Contains(ItemName)
        End Get
    End Property

End Class
