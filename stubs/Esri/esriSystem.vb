' Stand-in for the GIS engine (ESRI.ArcGIS.esriSystem): units, rectangles, UIDs, object copy and
' cancel trackers, written from the calls made in src/print/*.vb.
Imports System.Collections.Generic
Imports System.Drawing

Namespace ESRI.ArcGIS.esriSystem

    Public Enum esriUnits
        esriUnknownUnits = 0
        esriInches = 1
        esriPoints = 2
        esriFeet = 3
        esriYards = 4
        esriMiles = 5
        esriNauticalMiles = 6
        esriMillimeters = 7
        esriCentimeters = 8
        esriMeters = 9
        esriKilometers = 10
        esriDecimalDegrees = 11
        esriDecimeters = 12
    End Enum

    ''' <summary>A device rectangle in pixels.</summary>
    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>Names a kind of object, e.g. "esriCarto.Legend".</summary>
    Public Class UID
        Private m_Value As Object
        Public Property Value() As Object
            Get
                Return m_Value
            End Get
            Set(ByVal value As Object)
                m_Value = value
            End Set
        End Property
    End Class

    Public Interface ITrackCancel
        Sub Cancel()
        Function [Continue]() As Boolean
        Sub Reset()
    End Interface

    ''' <summary>Objects of this stand-in that can be copied by ObjectCopy.</summary>
    Friend Interface ICopyable
        Function CopyObject() As Object
        Sub OverwriteFrom(ByVal source As Object)
    End Interface

    Public Interface IObjectCopy
        Function Copy(ByVal pInObject As Object) As Object
        Sub Overwrite(ByVal pInObject As Object, ByRef pOverwriteObject As Object)
    End Interface

    ''' <summary>Copies maps (layers, extent, scales, clip) and overwrites one map with another.</summary>
    Public Class ObjectCopy
        Implements IObjectCopy

        Public Function Copy(ByVal pInObject As Object) As Object Implements IObjectCopy.Copy
            Dim c As ICopyable = TryCast(pInObject, ICopyable)
            If c Is Nothing Then Throw New NotSupportedException("ObjectCopy: object cannot be copied")
            Return c.CopyObject()
        End Function

        Public Sub Overwrite(ByVal pInObject As Object, ByRef pOverwriteObject As Object) Implements IObjectCopy.Overwrite
            Dim target As ICopyable = TryCast(pOverwriteObject, ICopyable)
            If target Is Nothing OrElse pInObject Is Nothing OrElse Not pInObject.GetType() Is pOverwriteObject.GetType() Then
                Throw New NotSupportedException("ObjectCopy: objects are not of the same kind")
            End If
            target.OverwriteFrom(pInObject)
        End Sub
    End Class

    ''' <summary>Unit conversions shared by the page and the map.</summary>
    Friend Module UnitConvert
        ''' <summary>Inches in one unit.</summary>
        Public Function InchesPerUnit(ByVal u As esriUnits) As Double
            Select Case u
                Case esriUnits.esriInches : Return 1
                Case esriUnits.esriPoints : Return 1 / 72
                Case esriUnits.esriFeet : Return 12
                Case esriUnits.esriYards : Return 36
                Case esriUnits.esriMiles : Return 63360
                Case esriUnits.esriNauticalMiles : Return 1852 / 0.0254
                Case esriUnits.esriMillimeters : Return 1 / 25.4
                Case esriUnits.esriCentimeters : Return 1 / 2.54
                Case esriUnits.esriMeters : Return 1 / 0.0254
                Case esriUnits.esriKilometers : Return 1000 / 0.0254
                Case esriUnits.esriDecimeters : Return 0.1 / 0.0254
                Case Else : Return 1 / 0.0254 ' unknown and degrees are taken as metres
            End Select
        End Function

        Public Function MetersPerUnit(ByVal u As esriUnits) As Double
            Return InchesPerUnit(u) * 0.0254
        End Function

        Public Function UnitName(ByVal u As esriUnits) As String
            Return [Enum].GetName(GetType(esriUnits), u)
        End Function
    End Module

    ''' <summary>
    ''' Stands in for device context handles: an exporter registers its drawing surface and hands out
    ''' the number, IActiveView.Output draws on the surface that number names.
    ''' </summary>
    Friend Module DeviceContexts
        Private ReadOnly m_Surfaces As New Dictionary(Of Integer, Graphics)
        Private m_Next As Integer = 1000

        Public Function Register(ByVal g As Graphics) As Integer
            SyncLock m_Surfaces
                m_Next += 4
                m_Surfaces(m_Next) = g
                Return m_Next
            End SyncLock
        End Function

        Public Function [Get](ByVal hDC As Integer) As Graphics
            SyncLock m_Surfaces
                Dim g As Graphics = Nothing
                If Not m_Surfaces.TryGetValue(hDC, g) Then Throw New ArgumentException("Unknown device context " & hDC)
                Return g
            End SyncLock
        End Function

        Public Sub Release(ByVal hDC As Integer)
            SyncLock m_Surfaces
                m_Surfaces.Remove(hDC)
            End SyncLock
        End Sub
    End Module

End Namespace
