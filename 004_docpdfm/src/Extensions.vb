''' <summary>
''' Joins integer ids into one comma-separated string with no spaces, for example {3, 7, 12} gives
''' "3,7,12", and an empty list gives "".
''' </summary>
Module Extensions

    Function ToListaSeleccionInsituKd(listaIds As List(Of Integer)) As String

        Dim temp As New List(Of String)

        For Each i As Integer In listaIds
            temp.Add(i.ToString)
        Next

        Return String.Join(",", temp.ToArray)

    End Function


End Module
