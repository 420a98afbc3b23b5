' Stand-in for the ArcObjects library ESRI.ArcGIS.Display: colours, line symbols (what a renderer gives a line
' layer) and text symbols (what labels are drawn with). Nothing is drawn; the objects hold their settings.
Namespace ESRI.ArcGIS.Display

    Public Interface IColor
        ''' <summary>The colour as &amp;HBBGGRR.</summary>
        Property RGB As Integer
    End Interface

    Public Interface ISymbol
    End Interface

    Public Interface ILineSymbol
        Property Color As IColor
    End Interface

    Public Interface ITextSymbol
        Property Color As IColor
        Property Font As stdole.IFontDisp
        Property Size As Double
    End Interface

    Friend Class RgbColor
        Implements IColor
        Public Property RGB As Integer Implements IColor.RGB
    End Class

    Friend Class SimpleLineSymbol
        Implements ILineSymbol, ISymbol
        Public Property Color As IColor Implements ILineSymbol.Color
    End Class

    Public Class TextSymbol
        Implements ITextSymbol, ISymbol
        Public Property Color As IColor = New RgbColor Implements ITextSymbol.Color
        Public Property Font As stdole.IFontDisp Implements ITextSymbol.Font
        Public Property Size As Double = 8 Implements ITextSymbol.Size
    End Class

End Namespace
