' Stand-in for ArcObjects' Display library (ESRI.ArcGIS.Display), which comes with ArcMap: text
' symbols, colours and display transformations. The renderer is not rebuilt: symbols draw nothing.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports stdole

Namespace ESRI.ArcGIS.Display

    Public Enum esriTextHorizontalAlignment
        esriTHALeft
        esriTHACenter
        esriTHARight
        esriTHAFull
    End Enum

    ''' <summary>
    ''' This stub has only the centre value, and it is numbered 0. In ArcObjects, esriTVACenter is
    ''' 1, after esriTVATop.
    ''' </summary>
    Public Enum esriTextVerticalAlignment
        esriTVACenter
    End Enum

    Public Interface IDisplay
    End Interface

    Public Interface ITransformation
    End Interface

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>From map space (the bounds) to device space (the device frame, in pixels).</summary>
    Public Interface IDisplayTransformation
        Inherits ITransformation
        Property Bounds() As IEnvelope
        Property VisibleBounds() As IEnvelope
        Property DeviceFrame() As tagRECT
        Property Resolution() As Double
    End Interface

    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Public Property Bounds() As IEnvelope Implements IDisplayTransformation.Bounds
        Public Property VisibleBounds() As IEnvelope Implements IDisplayTransformation.VisibleBounds
        Public Property DeviceFrame() As tagRECT Implements IDisplayTransformation.DeviceFrame
        Public Property Resolution() As Double = 96 Implements IDisplayTransformation.Resolution
    End Class

    Public Interface IColor
        Property RGB() As Integer
    End Interface

    Public Class RgbColor
        Implements IColor, IClone

        Public Property RGB() As Integer Implements IColor.RGB

        Public Function Clone() As IClone Implements IClone.Clone
            Return New RgbColor With {.RGB = RGB}
        End Function
    End Class

    Public Interface ISymbol
        Sub SetupDC(ByVal hDC As Integer, ByVal Transformation As ITransformation)
        Sub Draw(ByVal Geometry As IGeometry)
        Sub ResetDC()
    End Interface

    Public Interface IMarkerSymbol
    End Interface

    Public Interface ILineSymbol
    End Interface

    Public Interface ITextSymbol
        Property Font() As IFontDisp
        Property Color() As IColor
        Property Text() As String
        ''' <summary>The font's size, in points.</summary>
        Property Size() As Double
        Property VerticalAlignment() As esriTextVerticalAlignment
        Property HorizontalAlignment() As esriTextHorizontalAlignment
    End Interface

    Public Interface ISimpleTextSymbol
        Inherits ITextSymbol
        Property Angle() As Double
    End Interface

    Public Class TextSymbol
        Implements ISymbol, ISimpleTextSymbol, IClone

        Public Property Font() As IFontDisp = New StdFont Implements ITextSymbol.Font
        Public Property Color() As IColor = New RgbColor Implements ITextSymbol.Color
        Public Property Text() As String = "" Implements ITextSymbol.Text
        Public Property VerticalAlignment() As esriTextVerticalAlignment Implements ITextSymbol.VerticalAlignment
        Public Property HorizontalAlignment() As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
        Public Property Angle() As Double Implements ISimpleTextSymbol.Angle

        Public Property Size() As Double Implements ITextSymbol.Size
            Get
                Return CDbl(Font.Size)
            End Get
            Set(ByVal Value As Double)
                Font.Size = CDec(Value)
            End Set
        End Property

        ''' <summary>A copy with its own font and colour.</summary>
        Public Function Clone() As IClone Implements IClone.Clone
            Dim pCopy As TextSymbol = CType(MemberwiseClone(), TextSymbol)
            pCopy.Font = New StdFont With {.Name = Font.Name, .Size = Font.Size}
            pCopy.Color = CType(CType(Color, IClone).Clone(), IColor)
            Return pCopy
        End Function

        Public Sub SetupDC(ByVal hDC As Integer, ByVal Transformation As ITransformation) Implements ISymbol.SetupDC
        End Sub

        ''' <summary>
        ''' This does nothing even after SetupDC, whereas ArcObjects draws the symbol onto the
        ''' device context that SetupDC prepared.
        ''' </summary>
        Public Sub Draw(ByVal Geometry As IGeometry) Implements ISymbol.Draw
        End Sub

        Public Sub ResetDC() Implements ISymbol.ResetDC
        End Sub
    End Class

End Namespace
