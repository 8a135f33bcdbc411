Imports System.IO

''' <summary>
''' Valores de configuración y de la escena compartidos por la ventana y los documentos.
''' </summary>
Public Class GlobalesVariables

    Public Shared GIniFile As String = ""
    Public Shared GxmlFromScene As String = ""
    Public Shared GImagenFromScene As String = ""
    Public Shared GImagenLogo As String = ""
    Public Shared GReferenciaScene As String = ""
    Public Shared GSetupFullPath As String = ""
    Public Shared GSupplier As String = ""

    ' Porcentajes
    Public Shared GMargenMuebles As Double
    Public Shared GMargenAccesorios As Double
    Public Shared GMargenElectro As Double
    Public Shared GIVA As Double
    Public Shared GIncrementoVolumen As Double
    Public Shared GInstalacion As Double
    Public Shared GTransporte As Double

    Public Shared GDescuentoMueblesTexto As String = ""
    Public Shared GDescuentoElectroTexto As String = ""
    Public Shared GDescuentoAccesoriosTexto As String = ""
    Public Shared GDescuentoMuebles As Double
    Public Shared GDescuentoElectro As Double
    Public Shared GDescuentoAccesorios As Double

    Public Shared GEquivalenciaMoneda As Double = 1
    Public Shared GModelForDiscount As Boolean

    ''' <summary>
    ''' Carpeta del programa, terminada en separador.
    ''' </summary>
    Public Shared ReadOnly Property ExecutablePath As String
        Get
            Return Path.GetDirectoryName(Application.ExecutablePath) + Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>
    ''' Precio de venta de un mueble: el de compra más el margen de muebles (un porcentaje).
    ''' </summary>
    Public Shared Function PrecioItemMueble(ByVal precioCompra As Double) As Double
        Return precioCompra * (1 + GMargenMuebles / 100)
    End Function

    Public Shared Function PrecioItemAcc(ByVal precioCompra As Double) As Double
        Return precioCompra * (1 + GMargenAccesorios / 100)
    End Function

    Public Shared Function PrecioItemEle(ByVal precioCompra As Double) As Double
        Return precioCompra * (1 + GMargenElectro / 100)
    End Function

    ''' <summary>
    ''' True cuando el modelo está en la lista ModelosDescuento del ini (nombres separados por ";").
    ''' </summary>
    Public Shared Function IsModelForDiscount(ByVal modelName As String) As Boolean
        Dim modelos As String = New Utils.IniFile(GIniFile).Read("ModelosDescuento", "DocPdfMexConfig")
        Return modelos.Split(";"c).Any(Function(m) m.Trim() <> "" AndAlso String.Compare(m.Trim(), modelName, True) = 0)
    End Function

End Class
