' Stand-in for ArcObjects' esriSystem library (ESRI.ArcGIS.esriSystem), which comes with ArcMap:
' property sets, clones and copies, sets of objects and UIDs.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    Public Interface IPropertySet
        Function GetProperty(ByVal Name As String) As Object
        Sub SetProperty(ByVal Name As String, ByVal Value As Object)
        Sub RemoveProperty(ByVal Name As String)
    End Interface

    ''' <summary>
    ''' Named values. Reading a name that is not there raises. A clone holds clones of the values
    ''' that can be cloned, nested property sets and symbols among them.
    ''' </summary>
    Public Class PropertySet
        Implements IPropertySet, IClone

        Private ReadOnly m_Values As New Dictionary(Of String, Object)

        Public Function GetProperty(ByVal Name As String) As Object Implements IPropertySet.GetProperty
            If Not m_Values.ContainsKey(Name) Then
                Throw New System.Runtime.InteropServices.COMException("The property " & Name & " was not found.")
            End If
            Return m_Values(Name)
        End Function

        Public Sub SetProperty(ByVal Name As String, ByVal Value As Object) Implements IPropertySet.SetProperty
            m_Values(Name) = Value
        End Sub

        Public Sub RemoveProperty(ByVal Name As String) Implements IPropertySet.RemoveProperty
            m_Values.Remove(Name)
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Dim pCopy As New PropertySet
            For Each pValue As KeyValuePair(Of String, Object) In m_Values
                If TypeOf pValue.Value Is IClone Then
                    pCopy.m_Values(pValue.Key) = CType(pValue.Value, IClone).Clone()
                Else
                    pCopy.m_Values(pValue.Key) = pValue.Value
                End If
            Next
            Return pCopy
        End Function
    End Class

    Public Interface IObjectCopy
        Function Copy(ByVal pInObject As Object) As Object
    End Interface

    ''' <summary>A deep copy of an object that can be cloned.</summary>
    Public Class ObjectCopy
        Implements IObjectCopy

        Public Function Copy(ByVal pInObject As Object) As Object Implements IObjectCopy.Copy
            Return CType(pInObject, IClone).Clone()
        End Function
    End Class

    Public Interface ISet
        ReadOnly Property Count() As Integer
        Sub Reset()
        Function [Next]() As Object
    End Interface

    ''' <summary>The objects that the host hands to a property page; Next gives Nothing after the last.</summary>
    Public Class SetClass
        Implements ISet

        Private ReadOnly m_Objects As New List(Of Object)
        Private m_Position As Integer

        Public Sub Add(ByVal unk As Object)
            m_Objects.Add(unk)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISet.Count
            Get
                Return m_Objects.Count
            End Get
        End Property

        Public Sub Reset() Implements ISet.Reset
            m_Position = 0
        End Sub

        Public Function [Next]() As Object Implements ISet.Next
            If m_Position >= m_Objects.Count Then Return Nothing
            m_Position += 1
            Return m_Objects(m_Position - 1)
        End Function
    End Class

    Public Interface IUID
        Property Value() As String
    End Interface

    Public Class UID
        Implements IUID

        Public Property Value() As String Implements IUID.Value
    End Class

End Namespace
