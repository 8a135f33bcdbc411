' Decides whether an item is shown, using a layer check and a topic check. Each check is switched
' on or off by a Shared flag set through EstablecerConfiguracion or cleared by PorDefecto. Because
' the flags are Shared, a setting holds for every later call in the process until it is changed.
Imports QuaneRix

Public Class Filtros

    Private Shared _ConfigActivarVisibilidadPorCapa As Boolean = False
    Private Shared _ConfigActivarVisibilidadPorTopic As Boolean = False

    Public Shared Sub EstablecerConfiguracion(ByVal visiblePorCapa As Boolean, ByVal visiblePorTopic As Boolean)

        _ConfigActivarVisibilidadPorCapa = visiblePorCapa
        _ConfigActivarVisibilidadPorTopic = visiblePorTopic

    End Sub

    Public Shared Function VisiblePorCapa(ByVal item As Item) As Boolean
        Return item.Layer <> "0"
    End Function

    Public Shared Function VisiblePorTopic(ByVal item As Item) As Boolean
        Return item.Topic <> "4"
    End Function

    ''' <summary>
    ''' The Boolean result is returned boxed as Object.
    ''' </summary>
    Public Shared Function ElementoVisible(ByVal item As Item) As Object
        Dim visible As Boolean = True
        ' Since visible starts True, only one of these three lines can apply. With both flags on,
        ' an item passes if either check does, so Layer "0" and Topic "5" gives True. With one
        ' flag on, only that check counts, and with none the item is always visible.
        If visible And _ConfigActivarVisibilidadPorCapa And _ConfigActivarVisibilidadPorTopic Then visible = VisiblePorCapa(item) Or VisiblePorTopic(item)
        If visible And _ConfigActivarVisibilidadPorCapa And Not _ConfigActivarVisibilidadPorTopic Then visible = VisiblePorCapa(item)
        If visible And _ConfigActivarVisibilidadPorTopic And Not _ConfigActivarVisibilidadPorCapa Then visible = VisiblePorTopic(item)
        Return visible
    End Function

    Public Shared Sub PorDefecto()
        EstablecerConfiguracion(False, False)
    End Sub

End Class
