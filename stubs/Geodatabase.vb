' Stand-in for ArcObjects' Geodatabase library (ESRI.ArcGIS.Geodatabase), which comes with ArcMap:
' a feature class held in memory, whose fields and features the host makes.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IRow
        Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface IFeature
        Inherits IRow
        Property Shape() As IGeometry
        ReadOnly Property ShapeCopy() As IGeometry
        ReadOnly Property Extent() As IEnvelope
    End Interface

    Public Interface ITable
        ''' <summary>The field names in order.</summary>
        ReadOnly Property Fields() As String()
        ''' <summary>The index of the named field, or -1.</summary>
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IFeatureClass
        Inherits ITable
        ''' <summary>The features in the order created.</summary>
        ReadOnly Property Features() As IList(Of IFeature)
    End Interface

    Public Class FeatureClass
        Implements IFeatureClass

        Private ReadOnly m_Fields As String()
        Private ReadOnly m_Features As New List(Of IFeature)

        Public Sub New(ByVal ParamArray FieldNames() As String)
            m_Fields = FieldNames
        End Sub

        ''' <summary>
        ''' ArcObjects' ITable.Fields gives an IFields collection; this stub gives back the
        ''' constructor's array of names itself.
        ''' </summary>
        Public ReadOnly Property Fields() As String() Implements ITable.Fields
            Get
                Return m_Fields
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements ITable.FindField
            Return Array.FindIndex(m_Fields, Function(sField) String.Equals(sField, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' ArcObjects' IFeatureClass has no such list and is read through cursors; this stub hands
        ''' out its own list, so changes to it change the class.
        ''' </summary>
        Public ReadOnly Property Features() As IList(Of IFeature) Implements IFeatureClass.Features
            Get
                Return m_Features
            End Get
        End Property

        Public Function CreateFeature() As IFeature
            CreateFeature = New Feature(m_Fields.Length)
            m_Features.Add(CreateFeature)
        End Function

        Private Class Feature
            Implements IFeature

            Private ReadOnly m_Values As Object()

            Public Sub New(ByVal FieldCount As Integer)
                m_Values = New Object(FieldCount - 1) {}
            End Sub

            Public Property Value(ByVal Index As Integer) As Object Implements IRow.Value
                Get
                    Return m_Values(Index)
                End Get
                Set(ByVal Value As Object)
                    m_Values(Index) = Value
                End Set
            End Property

            Public Property Shape() As IGeometry Implements IFeature.Shape

            Public ReadOnly Property ShapeCopy() As IGeometry Implements IFeature.ShapeCopy
                Get
                    Return CType(CType(Shape, IClone).Clone(), IGeometry)
                End Get
            End Property

            Public ReadOnly Property Extent() As IEnvelope Implements IFeature.Extent
                Get
                    Return Shape.Envelope
                End Get
            End Property
        End Class
    End Class

End Namespace
