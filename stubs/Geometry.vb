' Stand-in for ArcObjects' Geometry library (ESRI.ArcGIS.Geometry), which comes with ArcMap.
' All geometry lies in one plane: projecting only takes on the new spatial reference.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    Public Interface ISpatialReference
    End Interface

    Public Interface IGeometry
        Property SpatialReference() As ISpatialReference
        ReadOnly Property Envelope() As IEnvelope
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        ReadOnly Property LowerLeft() As IPoint
        ReadOnly Property LowerRight() As IPoint
    End Interface

    Public Interface IArea
        ReadOnly Property Centroid() As IPoint
        ReadOnly Property LabelPoint() As IPoint
    End Interface

    Public Interface IPolyline
        Inherits IGeometry
        Property FromPoint() As IPoint
        Property ToPoint() As IPoint
    End Interface

    ''' <summary>What every geometry shares: its spatial reference, projection and copies.</summary>
    Public MustInherit Class Geometry
        Implements IGeometry, IClone

        Public Property SpatialReference() As ISpatialReference Implements IGeometry.SpatialReference

        Public MustOverride ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope

        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            SpatialReference = newReferenceSystem
        End Sub

        ''' <summary>
        ''' MemberwiseClone copies only the top level, so a cloned Polyline shares its FromPoint and
        ''' ToPoint objects with the original, unlike ArcObjects, whose geometry clones are
        ''' independent copies.
        ''' </summary>
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function

        Protected Shared Function Bounds(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) As IEnvelope
            Bounds = New Envelope
            Bounds.PutCoords(XMin, YMin, XMax, YMax)
        End Function
    End Class

    Public Class Point
        Inherits Geometry
        Implements IPoint

        Public Property X() As Double Implements IPoint.X
        Public Property Y() As Double Implements IPoint.Y

        Public Overrides ReadOnly Property Envelope() As IEnvelope
            Get
                Return Bounds(X, Y, X, Y)
            End Get
        End Property
    End Class

    Public Class Envelope
        Inherits Geometry
        Implements IEnvelope, IArea

        Public Property XMin() As Double
        Public Property YMin() As Double
        Public Property XMax() As Double
        Public Property YMax() As Double

        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            Me.XMin = Math.Min(XMin, XMax)
            Me.YMin = Math.Min(YMin, YMax)
            Me.XMax = Math.Max(XMin, XMax)
            Me.YMax = Math.Max(YMin, YMax)
        End Sub

        Public Overrides ReadOnly Property Envelope() As IEnvelope
            Get
                Return CType(Clone(), IEnvelope)
            End Get
        End Property

        Public ReadOnly Property LowerLeft() As IPoint Implements IEnvelope.LowerLeft
            Get
                Return New Point With {.X = XMin, .Y = YMin}
            End Get
        End Property

        Public ReadOnly Property LowerRight() As IPoint Implements IEnvelope.LowerRight
            Get
                Return New Point With {.X = XMax, .Y = YMin}
            End Get
        End Property

        Public ReadOnly Property Centroid() As IPoint Implements IArea.Centroid
            Get
                Return New Point With {.X = (XMin + XMax) / 2, .Y = (YMin + YMax) / 2}
            End Get
        End Property

        ''' <summary>An envelope's label point is its centre.</summary>
        Public ReadOnly Property LabelPoint() As IPoint Implements IArea.LabelPoint
            Get
                Return Centroid
            End Get
        End Property
    End Class

    Public Class Polyline
        Inherits Geometry
        Implements IPolyline

        Public Property FromPoint() As IPoint Implements IPolyline.FromPoint
        Public Property ToPoint() As IPoint Implements IPolyline.ToPoint

        Public Overrides ReadOnly Property Envelope() As IEnvelope
            Get
                Return Bounds(FromPoint.X, FromPoint.Y, ToPoint.X, ToPoint.Y)
            End Get
        End Property
    End Class

End Namespace
