''' <summary>
''' Declares an empty class with no members, so instances carry no data.
''' </summary>
Public Class cGridSysCylindrical

End Class
