' Stand-in for the host GIS's API: spatial references of ESRI.ArcGIS.Geometry. A spatial reference
' is its well-known text (a shapefile's .prj); its name and kind are read from that text.
Imports System.Text.RegularExpressions

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriSRGeoCSType
        esriSRGeoCS_WGS1984 = 4326
    End Enum

    Public Interface ISpatialReference
        ReadOnly Property Name() As String
        ReadOnly Property HasXYPrecision() As Boolean
        ReadOnly Property HasZPrecision() As Boolean
        ReadOnly Property HasMPrecision() As Boolean
    End Interface

    Public Interface ISpatialReference2
        Inherits ISpatialReference
        ReadOnly Property FactoryCode() As Integer
        Sub SetFalseOriginAndUnits(ByVal falseX As Double, ByVal falseY As Double, ByVal xyUnits As Double)
        Sub SetZDomain(ByVal minZ As Double, ByVal maxZ As Double)
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference2
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference2
    End Interface

    Public Interface IUnknownCoordinateSystem
        Inherits ISpatialReference2
    End Interface

    Public Class SpatialReference
        Implements ISpatialReference2
        ''' <summary>The well-known text, as a shapefile's .prj holds it ("" when unknown).</summary>
        Public Property Wkt() As String = ""
        Public Property FactoryCode() As Integer Implements ISpatialReference2.FactoryCode
        Public Property HasXYPrecision() As Boolean Implements ISpatialReference.HasXYPrecision
        Public Property HasZPrecision() As Boolean Implements ISpatialReference.HasZPrecision
        Public Property HasMPrecision() As Boolean Implements ISpatialReference.HasMPrecision

        Public ReadOnly Property Name() As String Implements ISpatialReference.Name
            Get
                Dim m As Match = Regex.Match(Wkt, "^\s*\w+\[""([^""]*)""")
                Return If(m.Success, m.Groups(1).Value, "Unknown")
            End Get
        End Property

        ''' <summary>
        ''' The false origin and units are ignored in this stub, which only sets the flag;
        ''' ArcObjects stores them as the reference's XY domain and resolution.
        ''' </summary>
        Public Sub SetFalseOriginAndUnits(ByVal falseX As Double, ByVal falseY As Double, ByVal xyUnits As Double) Implements ISpatialReference2.SetFalseOriginAndUnits
            HasXYPrecision = True
        End Sub

        ''' <summary>
        ''' The range is ignored in this stub, which only sets the flag; ArcObjects stores it as the
        ''' Z domain.
        ''' </summary>
        Public Sub SetZDomain(ByVal minZ As Double, ByVal maxZ As Double) Implements ISpatialReference2.SetZDomain
            HasZPrecision = True
        End Sub

        ''' <summary>The spatial reference a .prj text describes.</summary>
        Public Shared Function FromWkt(ByVal wkt As String) As ISpatialReference
            Dim code As Match = Regex.Match(If(wkt, ""), "AUTHORITY\[""EPSG"",\s*""?(\d+)""?\]\]\s*$")
            Dim sr As SpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then
                sr = New UnknownCoordinateSystem
            ElseIf wkt.TrimStart().StartsWith("GEOGCS", StringComparison.OrdinalIgnoreCase) Then
                sr = New GeographicCoordinateSystem
            Else
                sr = New ProjectedCoordinateSystem
            End If
            sr.Wkt = If(wkt, "").Trim()
            If code.Success Then sr.FactoryCode = CInt(code.Groups(1).Value)
            Return sr
        End Function
    End Class

    Public Class GeographicCoordinateSystem
        Inherits SpatialReference
        Implements IGeographicCoordinateSystem
    End Class

    Public Class ProjectedCoordinateSystem
        Inherits SpatialReference
        Implements IProjectedCoordinateSystem
    End Class

    Public Class UnknownCoordinateSystem
        Inherits SpatialReference
        Implements IUnknownCoordinateSystem
    End Class

    Public Class UnknownCoordinateSystemClass
        Inherits UnknownCoordinateSystem
    End Class

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem
    End Interface

    Public Interface ISpatialReferenceEnvironment
        Inherits ISpatialReferenceFactory
    End Interface

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceEnvironment

        ''' <summary>The geographic system of the code; only WGS 1984 (4326) is known here.</summary>
        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            ' Only WGS 1984 is known in this stub and any other code throws, whereas ArcObjects
            ' creates any predefined geographic system from its code.
            If gcsType <> esriSRGeoCSType.esriSRGeoCS_WGS1984 Then Throw New ArgumentException("Unknown geographic coordinate system " & gcsType)
            Return CType(SpatialReference.FromWkt("GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433],AUTHORITY[""EPSG"",4326]]"), IGeographicCoordinateSystem)
        End Function
    End Class

    Public Class SpatialReferenceEnvironmentClass
        Inherits SpatialReferenceEnvironment
    End Class

End Namespace
